' Builds a menu bar of three caption labels on a given panel, each with a hidden drop-down panel
' of item labels placed on the form two parents up. Hovering a caption swaps its colours and shows
' only its own drop-down. Clicking an item hides all drop-downs and calls New, Apri or Save on the
' ValbeVan designer. CreateMenu must run before MenuLeave, UpdateColors or getBottomMenu, because
' those use the labels and panels it creates.
Imports System.Drawing
Imports System.Windows.Forms

Public Class Menu

    Public pPanel As Panel
    ''' <summary>
    ''' The arrays have four slots, but every loop stops at Length - 2, so only indexes 0 to 2 are
    ''' used.
    ''' </summary>
    Private mLabel(3), mmLabel(3) As Label
    Private mPanel(3) As Panel
    Private captionMenu As String = "File|View|Options"
    ''' <summary>
    ''' '&amp;' separates the three drop-downs and '|' the items within one; empty items are
    ''' skipped, so the third drop-down gets a single item.
    ''' </summary>
    Private itemsMenu As String = "New  Ctrl+N|Apri  Ctrl+A|" & _
                                  "Save  Ctrl+S&" & _
                                   "Toolbar  Ctrl+T|" & _
                                  "Property  CTrl+P|" & _
                                  "Window  Ctrl+W&" & _
                                  "Save property||"
    Private Const HEIGHT_ITEM As Integer = 30
    Private Const WIDTH_ITEM As Integer = 100
    Private backColor, foreColor As Color
    Private mCloseWin As PictureBox
    Private tPanel As Panel
    Private designer As ValbeVan

    Public Sub New(ByVal bkColor As Color, ByVal frColor As Color, ByVal _designer As ValbeVan)
        backColor = bkColor
        foreColor = frColor
        designer = _designer
    End Sub

    Public Sub CreateMenu(ByVal pPanel As Panel, ByVal left As Integer, ByVal top As Integer)
        pPanel.Left = left
        pPanel.Top = top
        pPanel.Height = HEIGHT_ITEM

        Dim captions() As String
        ReDim captions(4)
        tPanel = pPanel
        ' crea menù generale
        captions = captionMenu.Split("|")

        For i As Integer = 0 To mLabel.Length - 2
            mLabel(i) = New Label
            mLabel(i).Text = captions(i)
            mLabel(i).Height = HEIGHT_ITEM
            ' The spacing uses the label's width at creation, before WIDTH_ITEM is applied on the
            ' next lines.
            mLabel(i).Left = 20 + (i * mLabel(i).Width)
            mLabel(i).TextAlign = ContentAlignment.MiddleCenter
            mLabel(i).Width = WIDTH_ITEM
            mLabel(i).Top = 0
            mLabel(i).Visible = True
            mLabel(i).ForeColor = foreColor
            mLabel(i).BackColor = backColor
            mLabel(i).Cursor = Cursors.Hand

            AddHandler mLabel(i).MouseHover, AddressOf mLabelHover
            AddHandler mLabel(i).MouseLeave, AddressOf mLabelLeave
            AddHandler mLabel(i).Click, AddressOf mLabelClick

            pPanel.Controls.Add(mLabel(i))
        Next

        pPanel.BackColor = backColor

        ' crea sotto menu
        Dim sslabel(3), ssLine(3) As String

        sslabel = itemsMenu.Split("&")

        For i As Integer = 0 To mPanel.Length - 2
            mPanel(i) = New Panel
            mPanel(i).Width = 200
            mPanel(i).BackColor = backColor
            mPanel(i).Left = 20 + (i * mLabel(i).Width)
            mPanel(i).Top = pPanel.Bottom
            mPanel(i).Cursor = Cursors.Arrow
            ssLine = sslabel(i).Split("|")

            ' crea lista menù
            For j As Integer = 0 To mLabel.Length - 2
                If ssLine(j).Length > 0 Then
                    mmLabel(j) = New Label
                    ' The leading spaces keep item texts from matching the caption prefixes tested
                    ' in mLabelHover.
                    mmLabel(j).Text = "    " & ssLine(j)
                    mmLabel(j).Top = 10 + (j * (mmLabel(j).Height * 2))
                    mmLabel(j).TextAlign = ContentAlignment.MiddleLeft
                    mmLabel(j).Width = mPanel(i).Width
                    mmLabel(j).Left = 0
                    mmLabel(j).Height = HEIGHT_ITEM
                    mmLabel(j).Visible = True
                    mmLabel(j).ForeColor = foreColor
                    mmLabel(j).BackColor = backColor
                    mmLabel(j).Cursor = Cursors.Hand
                    AddHandler mmLabel(j).MouseHover, AddressOf mLabelHover
                    AddHandler mmLabel(j).MouseLeave, AddressOf mLabelLeave
                    AddHandler mmLabel(j).Click, AddressOf mLabelClick

                    mPanel(i).Controls.Add(mmLabel(j))
                    ' Each item adds HEIGHT_ITEM to the drop-down's height, on top of the panel's
                    ' starting height.
                    mPanel(i).Height = mPanel(i).Height + mmLabel(j).Height

                    mPanel(i).Visible = False
                End If
            Next
            ' The drop-downs go on the form so they can extend below the menu bar; the cast throws
            ' if the panel's grandparent is not a Form.
            CType(pPanel.Parent.Parent, Form).Controls.Add(mPanel(i))
        Next
    End Sub

    Private Sub mLabelLeave(ByVal sender As Object, ByVal e As EventArgs)

        Dim tLabel As Label

        tLabel = CType(sender, Label)
        tLabel.BackColor = backColor
        tLabel.ForeColor = foreColor
    End Sub

    ''' <summary>
    ''' Called before one drop-down is shown, so at most one is open at a time.
    ''' </summary>
    Public Sub MenuLeave()
        For i As Integer = 0 To 2
            mPanel(i).Visible = False
        Next
    End Sub
    Private Sub mLabelHover(ByVal sender As Object, ByVal e As EventArgs)

        Dim tLabel As Label

        tLabel = CType(sender, Label)
        tLabel.BackColor = foreColor
        tLabel.ForeColor = backColor

        ' Captions are matched by their leading characters, so each caption label opens its own
        ' drop-down, while item labels, which start with spaces, match none of these tests.
        If Mid$(tLabel.Text, 1, 4) = "File" Then
            MenuLeave()
            mPanel(0).BringToFront()
            mPanel(0).Visible = True
        End If

        If Mid$(tLabel.Text, 1, 4) = "View" Then
            MenuLeave()
            mPanel(1).BringToFront()
            mPanel(1).Visible = True
        End If

        If Mid$(tLabel.Text, 1, 7) = "Options" Then
            MenuLeave()
            mPanel(2).BringToFront()
            mPanel(2).Visible = True
        End If
    End Sub

    Private Sub mLabelClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim s As String
        Dim tLabel As Label

        tLabel = CType(sender, Label)
        s = Trim(tLabel.Text)

        ' Items that match none of the prefixes below, such as Toolbar, Window or Save property,
        ' only close the drop-downs.
        MenuLeave()

        If Mid$(s, 1, 4) = "Apri" Then
            designer.LoadProject()
        End If

        If Mid$(s, 1, 3) = "New" Then
            designer.Clear()
        End If

        ' The two trailing spaces separate "Save  Ctrl+S" from "Save property".
        If Mid$(s, 1, 6) = "Save  " Then
            designer.SalvaProgetto()
        End If

    End Sub

    Public Sub UpdateColors(ByVal bkColor As Color, ByVal frColor As Color)
        ' Nothing is recoloured unless at least one of the two colours changes.
        If backColor <> bkColor Or foreColor <> frColor Then

            backColor = bkColor
            foreColor = frColor

            For i As Integer = 0 To mLabel.Length - 2
                mLabel(i).ForeColor = foreColor
                mLabel(i).BackColor = backColor
            Next

            tPanel.BackColor = backColor

            ' mmLabel holds only the last drop-down's items, so each drop-down's own are taken.
            For i As Integer = 0 To mPanel.Length - 2
                For Each item As Control In mPanel(i).Controls
                    item.ForeColor = foreColor
                    item.BackColor = backColor
                Next
            Next

            For i As Integer = 0 To mPanel.Length - 2
                mPanel(i).BackColor = backColor
            Next
        End If
    End Sub


    Public Function getBottomMenu() As Integer
        ' The caption labels sit at Top 0 with HEIGHT_ITEM height, so this returns 30.
        Return mLabel(0).Bottom
    End Function

End Class
