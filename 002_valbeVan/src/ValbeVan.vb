''' <summary>
''' valbeVan's canvas: Designer's canvas class under valbeVan's name.
''' </summary>
Public Class ValbeVan
    Inherits Designer

    Public Sub New(ByRef _source As Principal)
        MyBase.New(_source)
    End Sub
End Class
