' Stand-in for Acrobat's AcroPDF control, which can't be had here: the first commit's
' AxAcroPDFLib layout holder, under the name Principal.Designer.vb declares.
Namespace AcroPDFLib
    Friend Class AcroPDF
        Inherits AxAcroPDFLib
    End Class
End Namespace
