Namespace My.Resources
    ''' <summary>
    ''' The project's resources. The logo's pixel table is missing art: a blank table.
    ''' </summary>
    Friend Class Resource1
        Friend Shared ReadOnly Property logo() As String
            Get
                Return ""
            End Get
        End Property
    End Class
End Namespace
