' Two property-grid editors open modal dialogs: clsFileDialog picks a picture file and returns its
' path, and ColorsPanel shows frmColors and returns its _color. Each one edits only when the
' context, its Instance and the provider are all present, and returns the value unchanged
' otherwise. Each reports a Modal edit style under the same context checks. Each editor builds its
' dialog once and reuses it on every edit.
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.ComponentModel
Imports System.IO


Public Class clsFileDialog
    Inherits UITypeEditor
    Private OpenFileDialog As New OpenFileDialog
    Public Overloads Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
        If (context Is Nothing OrElse context.Instance Is Nothing OrElse provider Is Nothing) = False Then
            With OpenFileDialog
                .ShowReadOnly = False
                .Title = "Select file"
                .ValidateNames = True
                .CheckFileExists = True
                ' Only .bmp and .jpg files are listed.
                .Filter = "Pictures (*.bmp;.*jpg) | *.bmp;*.jpg;"
                ' A cancelled dialog keeps the value.
                If .ShowDialog() = DialogResult.OK Then value = .FileName
            End With
        End If
        ' The result is returned as a String, whichever branch ran.
        Return CType(value, String)
    End Function
    Public Overloads Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Dim ret As UITypeEditorEditStyle
        If (context Is Nothing OrElse context.Instance Is Nothing) = False Then
            ret = UITypeEditorEditStyle.Modal
        Else
            ret = MyBase.GetEditStyle(context)
        End If
        Return ret
    End Function
End Class


Public Class ColorsPanel
    Inherits UITypeEditor
    ''' <summary>
    ''' The form is created with the editor and kept, so later edits reuse the same form.
    ''' </summary>
    Dim frm As New frmColors

    Public Overloads Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object

        If (context Is Nothing OrElse context.Instance Is Nothing OrElse provider Is Nothing) = False Then
            With frm
                .StartPosition = FormStartPosition.CenterScreen
                ' Only Conferma closes it with OK; a cancelled dialog keeps the value.
                If .ShowDialog() = DialogResult.OK Then value = ._color
            End With
        End If
        Return CType(value, String)
    End Function

    Public Overloads Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        If (context Is Nothing OrElse context.Instance Is Nothing) = False Then
            Return UITypeEditorEditStyle.Modal
        Else
            Return MyBase.GetEditStyle(context)
        End If
    End Function
End Class
