' Builds rows of captions and text boxes inside a host panel, plus a WebBrowser and a button, and
' on a click fills the first two boxes with GPS coordinates read from a JPEG's EXIF data. The
' constructor only stores the panel. CreateControls must run before any click, because the handler
' writes into the text boxes it creates. GpsToFloat turns one EXIF degrees/minutes/seconds value
' and its reference letter into signed decimal degrees.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Imaging
Imports System.Text

Public Class Geolocal
    Private wbBrowser As WebBrowser
    Private btnRileva As Button
    Private panelGeoloc As Panel
    ''' <summary>
    ''' Captions in row order; their positions after splitting on the pipe are the indexes that the
    ''' constants below name.
    ''' </summary>
    Private labels As String = "Laltitudine|Logitudine|Indirizzo|Nome dispositivo|Sistema|Data foto|Telecamera"

    Dim arrLabels(5) As String
    Dim arrCtrlLabels(5) As Label
    Dim arrCtrlTextBox(5) As TextBox

    ''' <summary>
    ''' Indexes into arrCtrlTextBox, in the same order as the captions.
    ''' </summary>
    Const LATITUDINE As Integer = 0
    Const LONGITUDINE As Integer = 1
    Const INDIRIZZO As Integer = 2
    Const NOME_DISPOSITIVO As Integer = 3
    Const SISTEMA As Integer = 4
    Const DATA_FOTO As Integer = 5
    Const TELECAMERA As Integer = 6

    Public Sub New(ByRef _panel As Object)
        panelGeoloc = CType(_panel, Panel)
    End Sub

    Private Sub CreateTextBox(ByRef txtBox As TextBox, x As Integer, y As Integer)
        txtBox = New TextBox
        txtBox.Left = x
        txtBox.Top = y
        txtBox.Width = 150


    End Sub

    Public Sub CreateControls()

        arrLabels = labels.Split("|")

        ' Stops one short of the split's length, so seven captions give rows 0 to 5 and the last
        ' caption gets no row.
        For i = 0 To arrLabels.Length - 2

            arrCtrlLabels(i) = New Label
            arrCtrlLabels(i).Left = panelGeoloc.Left + 10
            arrCtrlLabels(i).Top = panelGeoloc.Top + 10
            arrCtrlLabels(i).BringToFront()
            arrCtrlLabels(i).Visible = True
            arrCtrlLabels(i).Text = arrLabels(i)

            If i > 0 Then
                ' Each row is pushed down by i times the sum of the previous label's and text
                ' box's heights, less 10; with a 20-high text box, row i sits i*25 below the
                ' first.
                arrCtrlLabels(i).Top = arrCtrlLabels(i).Top + (i) * (arrCtrlLabels(i - 1).Height + arrCtrlTextBox(i - 1).Height - 10)
            End If

            arrCtrlLabels(i).Width = arrLabels(i).Length * 8
            arrCtrlLabels(i).Height = 15

            arrCtrlTextBox(i) = New TextBox
            arrCtrlTextBox(i).Left = arrCtrlLabels(i).Left + 150
            arrCtrlTextBox(i).Top = arrCtrlLabels(i).Top
            arrCtrlTextBox(i).Width = 200
            arrCtrlTextBox(i).Text = ""
            arrCtrlTextBox(i).Visible = True
            arrCtrlTextBox(i).BringToFront()

            panelGeoloc.Controls.Add(arrCtrlLabels(i))
            panelGeoloc.Controls.Add(arrCtrlTextBox(i))

        Next

        wbBrowser = New WebBrowser
        wbBrowser.Top = arrCtrlLabels(0).Top
        wbBrowser.Left = arrCtrlTextBox(0).Left + arrCtrlTextBox(0).Width + 10
        wbBrowser.Width = 200
        wbBrowser.Height = 200
        panelGeoloc.Controls.Add(wbBrowser)

        btnRileva = New Button
        btnRileva.Text = "Rileva"
        btnRileva.Width = 100
        ' Right-aligns the button with the browser and places it 5 below it.
        btnRileva.Left = wbBrowser.Left + wbBrowser.Width - btnRileva.Width
        btnRileva.Top = wbBrowser.Top + wbBrowser.Height + 5
        wbBrowser.Visible = True
        AddHandler btnRileva.Click, AddressOf btnRileva_Click
        panelGeoloc.Controls.Add(btnRileva)

    End Sub



    ''' <summary>
    ''' Each EXIF GPS value holds three unsigned rationals, each an 8-byte numerator/denominator
    ''' pair, for degrees, minutes and seconds; the first byte of propItemRef is the hemisphere
    ''' letter.
    ''' </summary>
    Private Function GpsToFloat(ByVal propItemRef As PropertyItem, propItem As PropertyItem) As Single
        Dim degreesNumerator As UInteger = System.BitConverter.ToUInt32(propItem.Value, 0)
        Dim degreesDenominator As UInteger = System.BitConverter.ToUInt32(propItem.Value, 4)
        Dim degrees As Single = CSng(degreesNumerator) / CSng(degreesDenominator)

        Dim minutesNumerator As UInteger = System.BitConverter.ToUInt32(propItem.Value, 8)
        Dim minutesDenominator As UInteger = System.BitConverter.ToUInt32(propItem.Value, 12)
        Dim minutes As Single = CSng(minutesNumerator) / CSng(minutesDenominator)

        Dim secondsNumerator As UInteger = System.BitConverter.ToUInt32(propItem.Value, 16)
        Dim secondsDenominator As UInteger = System.BitConverter.ToUInt32(propItem.Value, 20)
        Dim seconds As Single = CSng(secondsNumerator) / CSng(secondsDenominator)

        ' For example, 45/1, 30/1 and 36/1 give 45 + 0.5 + 0.01 = 45.51.
        Dim coordinate = degrees + (minutes / 60.0F) + (seconds / 3600.0F)

        Dim gpsRef As String = System.Text.Encoding.ASCII.GetString(New Byte() {propItemRef.Value(0)}) ' N, S, E, or W
        If gpsRef = "S" OrElse gpsRef = "W" Then
            ' South and west give negative values, so 45.51 with S returns -45.51.
            coordinate = 0 - coordinate
        End If

        Return coordinate
    End Function

    Private Sub btnRileva_Click(sender As Object, e As EventArgs)

        Dim srgFoto As String = "TestGPS.jpg"
        ' The path is relative, so it resolves against the process's current directory.
        Dim bmp As New Bitmap(srgFoto)

        ' GPS tags: 1 latitude ref, 2 latitude, 3 longitude ref, 4 longitude.
        arrCtrlTextBox(LATITUDINE).Text = GpsToFloat(bmp.GetPropertyItem(1), bmp.GetPropertyItem(2))
        arrCtrlTextBox(LONGITUDINE).Text = GpsToFloat(bmp.GetPropertyItem(3), bmp.GetPropertyItem(4))
        bmp.Dispose()

    End Sub

End Class
