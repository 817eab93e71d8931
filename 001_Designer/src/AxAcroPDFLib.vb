' Holds a control's placement and state as plain stored values. Each property reads and writes its
' own backing field, with no validation, events or drawing, so setting a value changes nothing on
' screen.
Imports System.Drawing
Imports System.Windows.Forms


''' <summary>
''' Location, Left and Top are kept in separate fields, as are Width and Height. Setting Location
''' leaves Left and Top as they were, and the reverse is also true. Dock likewise moves or resizes
''' nothing.
''' </summary>
Friend Class AxAcroPDFLib

    Public Property Location As Point
        Get
            Return _Location
        End Get
        Set(ByVal value As Point)
            _Location = value
        End Set
    End Property
    Dim _Location As Point

    Public Property Enabled As Boolean
        Get
            Return _Enabled
        End Get
        Set(ByVal value As Boolean)
            _Enabled = value
        End Set
    End Property
    Dim _Enabled As Boolean

    Public Property Visible As Boolean
        Get
            Return _Visible
        End Get
        Set(ByVal value As Boolean)
            _Visible = value
        End Set
    End Property
    Dim _Visible As Boolean

    Public Property Dock As DockStyle
        Get
            Return _Dock
        End Get
        Set(ByVal value As DockStyle)
            _Dock = value
        End Set
    End Property
    Dim _Dock As DockStyle

    Public Property Left As Integer
        Get
            Return _Left
        End Get
        Set(ByVal value As Integer)
            _Left = value
        End Set
    End Property
    Dim _Left As Integer

    Public Property Top As Integer
        Get
            Return _Top
        End Get
        Set(ByVal value As Integer)
            _Top = value
        End Set
    End Property
    Dim _Top As Integer

    Public Property Width As Integer
        Get
            Return _Width
        End Get
        Set(ByVal value As Integer)
            _Width = value
        End Set
    End Property
    Dim _Width As Integer

    Public Property Height As Integer
        Get
            Return _Height
        End Get
        Set(ByVal value As Integer)
            _Height = value
        End Set
    End Property
    Dim _Height As Integer

End Class
