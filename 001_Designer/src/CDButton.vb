' Declares the state of a Panel-derived button: fill and text colours, pens for normal, gray and
' hover outlines, an offscreen bitmap with a Graphics handle, a selection flag, caption text, a
' label used as a tooltip, and icon codes alongside per-icon string fields. Only fields and
' constants appear here; none of them carries behaviour of its own.
Imports System.Drawing.Drawing2D
Imports System.ComponentModel

Partial Public Class CDButton
    Inherits Panel

    Private bitmap As Bitmap
    Private _backColor As Color
    Private _foreColor As Color
    Private _pen As Pen
    ''' <summary>
    ''' Only the gray pen is created with the object; _pen and _penHover stay Nothing until
    ''' assigned.
    ''' </summary>
    Private _penGray As Pen = New Pen(Color.Gray)
    Private _penHover As Pen
    Private bSelected As Boolean
    ''' <summary>
    ''' sText is public and starts as Nothing, so callers set the caption directly.
    ''' </summary>
    Public sText As String
    Private g As Graphics

    ''' <summary>
    ''' A plain Label, not a ToolTip component.
    ''' </summary>
    Private toolTip As Label


    'Icons
    Const ICON_SECHIO As Integer = 0
    Const ICON_TEXT As Integer = 1
    Const ICON_DELETE As Integer = 2
    Const ICON_EXIT As Integer = 3
    Const ICON_IIMAGE As Integer = 4
    Const ICON_CLEAR As Integer = 5
    Const ICON_GRID As Integer = 6
    Const ICON_PASTE As Integer = 7
    Const ICON_COPY As Integer = 8
    Const ICON_SELECTION As Integer = 9
    Const ICON_RUOTA_LEFT As Integer = 10
    Const ICON_RUOTA_RIGHT As Integer = 11
    Const ICON_ZOOM_M As Integer = 12
    Const ICON_ZOOM_P As Integer = 13
    Const ICON_CURVE As Integer = 14
    Const ICON_OK As Integer = 15
    Const ICON_CANCEL As Integer = 16
    Const ICON_ARROW As Integer = 17
    Const ICON_ARROWSE As Integer = 18
    Const ICON_PEN As Integer = 19
    Const ICON_CUBE As Integer = 20

    ' Missing art: the icons' pixel tables are blank.
    Private PaintCurve As String = ""
    Private PaintZoomM As String = ""
    Private PaintZoomP As String = ""
    Private PaintSelection As String = ""
    Private PaintCopy As String = ""
    Private PaintPaste As String = ""
    Private PaintGrid As String = ""
    Private PaintClear As String = ""
    Private PaintImage As String = ""
    Private PaintSechio As String = ""
    Private PaintText As String = ""
    Private PaintDelete As String = ""
    Private PaintExit As String = ""
    Private PaintOK As String = ""
    Private PaintCancel As String = ""
    Private PaintArrow As String = ""
    Private PaintArrowSE As String = ""
    Private PaintPen As String = ""
    Private PaintCube As String = ""


End Class
