Namespace My
    ''' <summary>
    ''' The start: the drawing window is the main form.
    ''' </summary>
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.valbeVan.Principal
        End Sub
    End Class
End Namespace
