' Property-grid editor that opens a brush chooser dialog and returns the chosen bitmap value as a
' string.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.Drawing.Design

Public Class BrushPanel
    Inherits UITypeEditor
    ''' <summary>
    ''' One dialog instance is kept and shown again for each edit.
    ''' </summary>
    Private frm As New frmBrushes()
    ''' <summary>
    ''' Without a context, an instance and a provider, the value comes back unchanged, though still
    ''' passed through CStr.
    ''' </summary>
    Public Overloads Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
        If context IsNot Nothing AndAlso context.Instance IsNot Nothing AndAlso provider IsNot Nothing Then
            With frm
                .StartPosition = FormStartPosition.CenterScreen
                ' Only a chosen brush closes it with OK; a closed dialog keeps the value.
                If .ShowDialog() = DialogResult.OK Then value = ._bitmap
            End With
        End If
        Return CStr(value)
    End Function

    ''' <summary>
    ''' Modal style gives the property an ellipsis button that calls EditValue.
    ''' </summary>
    Public Overloads Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        If context IsNot Nothing AndAlso context.Instance IsNot Nothing Then
            Return UITypeEditorEditStyle.Modal
        End If
        Return MyBase.GetEditStyle(context)
    End Function
End Class
