<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Principal
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Principal))
        Me.ToolBar = New System.Windows.Forms.Panel()
        Me.ToolBarPan = New System.Windows.Forms.Panel()
        Me.MenuPan = New System.Windows.Forms.Panel()
        Me.PropertiesPan = New System.Windows.Forms.Panel()
        Me.DrawPan = New System.Windows.Forms.Panel()
        Me.ToolBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolBar
        '
        Me.ToolBar.Controls.Add(Me.ToolBarPan)
        Me.ToolBar.Controls.Add(Me.MenuPan)
        Me.ToolBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.ToolBar.Location = New System.Drawing.Point(0, 0)
        Me.ToolBar.Margin = New System.Windows.Forms.Padding(4)
        Me.ToolBar.Name = "ToolBar"
        Me.ToolBar.Size = New System.Drawing.Size(1169, 207)
        Me.ToolBar.TabIndex = 0
        '
        'ToolBarPan
        '
        Me.ToolBarPan.Dock = System.Windows.Forms.DockStyle.Top
        Me.ToolBarPan.Location = New System.Drawing.Point(0, 57)
        Me.ToolBarPan.Margin = New System.Windows.Forms.Padding(4)
        Me.ToolBarPan.Name = "ToolBarPan"
        Me.ToolBarPan.Size = New System.Drawing.Size(1169, 150)
        Me.ToolBarPan.TabIndex = 1
        '
        'MenuPan
        '
        Me.MenuPan.Dock = System.Windows.Forms.DockStyle.Top
        Me.MenuPan.Location = New System.Drawing.Point(0, 0)
        Me.MenuPan.Margin = New System.Windows.Forms.Padding(4)
        Me.MenuPan.Name = "MenuPan"
        Me.MenuPan.Size = New System.Drawing.Size(1169, 57)
        Me.MenuPan.TabIndex = 0
        '
        'PropertiesPan
        '
        Me.PropertiesPan.Dock = System.Windows.Forms.DockStyle.Right
        Me.PropertiesPan.Location = New System.Drawing.Point(664, 207)
        Me.PropertiesPan.Margin = New System.Windows.Forms.Padding(4)
        Me.PropertiesPan.Name = "PropertiesPan"
        Me.PropertiesPan.Size = New System.Drawing.Size(505, 420)
        Me.PropertiesPan.TabIndex = 1
        '
        'DrawPan
        '
        Me.DrawPan.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DrawPan.Location = New System.Drawing.Point(0, 207)
        Me.DrawPan.Margin = New System.Windows.Forms.Padding(4)
        Me.DrawPan.Name = "DrawPan"
        Me.DrawPan.Size = New System.Drawing.Size(664, 420)
        Me.DrawPan.TabIndex = 2
        '
        'Principal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(1169, 627)
        Me.Controls.Add(Me.DrawPan)
        Me.Controls.Add(Me.PropertiesPan)
        Me.Controls.Add(Me.ToolBar)
        Me.DoubleBuffered = True
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "Principal"
        Me.Text = "valbeVan"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ToolBar.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolBar As System.Windows.Forms.Panel
    Friend WithEvents ToolBarPan As System.Windows.Forms.Panel
    Friend WithEvents MenuPan As System.Windows.Forms.Panel
    Friend WithEvents PropertiesPan As System.Windows.Forms.Panel
    Friend WithEvents DrawPan As System.Windows.Forms.Panel
    Friend WithEvents AxAcroPDF1 As AcroPDFLib.AcroPDF

End Class
