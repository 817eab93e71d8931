<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Principal
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Principal))
        Me.ToolBar = New System.Windows.Forms.Panel()
        Me.PanelToolBar = New System.Windows.Forms.Panel()
        Me.PanelMenu = New System.Windows.Forms.Panel()
        Me.Properties = New System.Windows.Forms.Panel()
        Me.Design = New System.Windows.Forms.Panel()
        Me.ToolBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolBar
        '
        Me.ToolBar.Controls.Add(Me.PanelToolBar)
        Me.ToolBar.Controls.Add(Me.PanelMenu)
        Me.ToolBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.ToolBar.Location = New System.Drawing.Point(0, 0)
        Me.ToolBar.Name = "ToolBar"
        Me.ToolBar.Size = New System.Drawing.Size(907, 168)
        Me.ToolBar.TabIndex = 0
        '
        'PanelToolBar
        '
        Me.PanelToolBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelToolBar.Location = New System.Drawing.Point(0, 46)
        Me.PanelToolBar.Name = "PanelToolBar"
        Me.PanelToolBar.Size = New System.Drawing.Size(907, 122)
        Me.PanelToolBar.TabIndex = 1
        '
        'PanelMenu
        '
        Me.PanelMenu.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelMenu.Location = New System.Drawing.Point(0, 0)
        Me.PanelMenu.Name = "PanelMenu"
        Me.PanelMenu.Size = New System.Drawing.Size(907, 46)
        Me.PanelMenu.TabIndex = 0
        '
        'Properties
        '
        Me.Properties.Dock = System.Windows.Forms.DockStyle.Right
        Me.Properties.Location = New System.Drawing.Point(528, 168)
        Me.Properties.Name = "Properties"
        Me.Properties.Size = New System.Drawing.Size(379, 312)
        Me.Properties.TabIndex = 1
        '
        'Design
        '
        Me.Design.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Design.Location = New System.Drawing.Point(0, 168)
        Me.Design.Name = "Design"
        Me.Design.Size = New System.Drawing.Size(528, 312)
        Me.Design.TabIndex = 2
        '
        'Principal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(907, 480)
        Me.Controls.Add(Me.Design)
        Me.Controls.Add(Me.Properties)
        Me.Controls.Add(Me.ToolBar)
        Me.DoubleBuffered = True
        Me.Name = "Principal"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ToolBar.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolBar As System.Windows.Forms.Panel
    Friend WithEvents PanelToolBar As System.Windows.Forms.Panel
    Friend WithEvents PanelMenu As System.Windows.Forms.Panel
    Friend WithEvents Properties As System.Windows.Forms.Panel
    Friend WithEvents Design As System.Windows.Forms.Panel
    Friend WithEvents AxAcroPDF1 As AcroPDFLib.AcroPDF

End Class
