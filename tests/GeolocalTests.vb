Imports Designer

''' <summary>
''' Tab Geolocalizzazione: "Rileva" reads the position from TestGPS.jpg's GPS tags.
''' </summary>
Public Class GeolocalTests
    <Fact>
    Public Sub RilevaShowsThePhotosPositionWithSouthAndWestNegative()
        Home()
        Dim panel As New Panel With {.Width = 800, .Height = 600}
        Dim geo As New Geolocal(panel)
        geo.CreateControls()
        Dim boxes As List(Of TextBox) = All(Of TextBox)(panel)
        Dim original As String = IO.Path.Combine(CurDir(), "TestGPS.jpg")
        Dim kept As Byte() = IO.File.ReadAllBytes(original)
        ' Finally puts the original bytes of TestGPS.jpg back even when an assertion fails.
        Try
            IO.File.Copy(IO.Path.Combine(CurDir(), "data", "NorthEast.jpg"), original, True)
            Click(All(Of Button)(panel).Single(Function(b) b.Text = "Rileva"))
            ' Box 0 shows latitude and box 1 longitude; the north-east photo gives 45.5 and 9.25.
            Assert.Equal({45.5F, 9.25F}, {CSng(boxes(0).Text), CSng(boxes(1).Text)})
            IO.File.Copy(IO.Path.Combine(CurDir(), "data", "SouthWest.jpg"), original, True)
            Click(All(Of Button)(panel).Single(Function(b) b.Text = "Rileva"))
            ' South latitudes and west longitudes must come out negative.
            Assert.Equal({-33.75F, -70.5F}, {CSng(boxes(0).Text), CSng(boxes(1).Text)})
        Finally
            IO.File.WriteAllBytes(original, kept)
        End Try
    End Sub
End Class
