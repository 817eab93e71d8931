' Builds two spinners and an OpenTK GLControl inside a given panel and redraws the control
' whenever a spinner changes. The required order is the constructor, CreateControls, then Init
' with a bitmap. A spinner change invalidates the control; its Paint handler calls draw, but only
' once Init has stored a bitmap. draw clears the frame, rotates the projection matrix by the two
' spinner angles, fills two squares in two viewports, then uploads the bitmap as a texture, shows
' it on a quad, deletes the texture and swaps buffers. DrawCube is a separate fixed-function scene
' driven by the rotation, line-flag and offset fields, and draw does not call it.
Imports System
Imports System.Drawing

Imports OpenTK.Graphics
Imports OpenTK.Graphics.OpenGL
Imports System.Windows.Forms
Imports System.Drawing.Imaging
Imports OpenTK

Namespace design3d
Public Class Obj3D

    ''' <summary>
    ''' Created in CreateControls; draw and the spinner handlers reference it, so they fail before
    ''' that call.
    ''' </summary>
    Private openGl As OpenTK.GLControl
    Private NumericUpDown1, NumericUpDown2 As NumericUpDown
    Private PanParent As Panel
    Private bitmap As System.Drawing.Bitmap

    ''' <summary>
    ''' Cube rotation angles in degrees, read and advanced only by DrawCube.
    ''' </summary>
    Private rotX As Double = 0
    Private rotY As Double = 0
    Private rotZ As Double = 0

    Private rotLx As Double = 0
    Private rotLy As Double = 0
    Private rotLz As Double = 0

    ''' <summary>
    ''' When False, DrawCube skips the axes and all six faces and only clears and rotates.
    ''' </summary>
    Private lines As Boolean = True
    Private rotation As Boolean = False

    Private old_x, old_y, mousePressed As Integer

    'X,Y,Z --> Valori da cui trasla la barra. ( ora è al centro )
    Private X As Double = 0
    Private Y As Double = 0
    Private Z As Double = 0

    ''' <summary>
    ''' Only stores the panel. CreateControls must run before Init, draw or any paint, because draw
    ''' reads both spinners and the handlers invalidate openGl.
    ''' </summary>
    Public Sub New(_PanParent As Panel)
        PanParent = _PanParent

    End Sub

    ''' <summary>
    ''' Places each child at the panel's Left and Top, which are the panel's own coordinates in its
    ''' parent; for a panel at (0,0) the children start in its top-left corner.
    ''' </summary>
    Public Sub CreateControls()

        NumericUpDown1 = New NumericUpDown()
        NumericUpDown1.Left = PanParent.Left
        NumericUpDown1.Top = PanParent.Top
        NumericUpDown1.Width = 100
        ' The first spinner's value is used as a rotation in degrees about Z, from -50 to 300.
        NumericUpDown1.Minimum = -50
        NumericUpDown1.Maximum = 300
        AddHandler NumericUpDown1.ValueChanged, AddressOf Me.NumericUpDown1_ValueChanged
        PanParent.Controls.Add(NumericUpDown1)

        ' This spinner keeps the NumericUpDown defaults of 0 to 100; its value is the rotation in
        ' degrees about Y.
        NumericUpDown2 = New NumericUpDown()
        NumericUpDown2.Left = PanParent.Left
        NumericUpDown2.Top = NumericUpDown1.Bottom + 2
        NumericUpDown2.Width = 100
        AddHandler NumericUpDown2.ValueChanged, AddressOf NumericUpDown2_ValueChanged
        PanParent.Controls.Add(NumericUpDown2)

        openGl = New GLControl()
        openGl.Left = PanParent.Left
        ' Stacked 2 pixels below the second spinner; width and height copy the panel's size.
        openGl.Top = NumericUpDown2.Bottom + 2
        openGl.Width = PanParent.Width
        openGl.Height = PanParent.Height
        openGl.BackColor = Color.White
        openGl.Visible = True

        AddHandler openGl.Paint, AddressOf GlControl_Paint
        AddHandler openGl.Load, AddressOf GlControl_Load
        PanParent.Controls.Add(openGl)
    End Sub

    ''' <summary>
    ''' Draws at once; from then on Paint redraws too, because bitmap is no longer Nothing.
    ''' </summary>
    Public Sub Init(bmp As System.Drawing.Bitmap)
        bitmap = bmp
        draw()

    End Sub


    Private Sub GlControl_Load(ByVal sender As Object, ByVal e As EventArgs)
        ' draw sets its own clear colour on every frame, so this red is replaced before anything
        ' is shown.
        GL.ClearColor(Color.Red)
    End Sub

    ''' <summary>
    ''' Until Init runs, bitmap is Nothing and paints draw nothing.
    ''' </summary>
    Private Sub GlControl_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        If bitmap IsNot Nothing Then
            draw()
        End If
    End Sub

    ''' <summary>
    ''' Invalidate raises Paint, which calls draw, and draw reads the new spinner value.
    ''' </summary>
    Private Sub NumericUpDown1_ValueChanged(sender As Object, e As EventArgs)
        openGl.Invalidate()
    End Sub
    Private Sub NumericUpDown2_ValueChanged(sender As Object, e As EventArgs)
        openGl.Invalidate()
    End Sub

    ''' <summary>
    ''' Everything here goes onto the projection matrix after LoadIdentity, so each call starts
    ''' fresh and the rotations do not build up from frame to frame. Only the colour buffer is
    ''' cleared and no depth test is used, so later primitives simply paint over earlier ones.
    ''' </summary>
    Public Sub draw()

        Dim proj As OpenTK.Matrix4 = Matrix4.CreatePerspectiveFieldOfView(1.04F, 4 / 3F, 1.0F, 10000.0F)
        Dim model As OpenTK.Matrix4 = Matrix4.LookAt(100.0F, 20.0F, 0.0F, 0.0F, 0.0F, 0.0F, 0.0F, 1.0F, 0.0F)
        OpenTK.Graphics.OpenGL.GL.MatrixMode(MatrixMode.Projection)
        GL.ClearColor(Color.Beige)
        GL.Clear(ClearBufferMask.ColorBufferBit)
        GL.LoadIdentity()

        ' Turns by the first spinner's angle about Z, then by the second's about Y; at 90 on the
        ' second spinner the squares lie edge-on and shrink to a line.
        GL.Rotate(Convert.ToSingle(NumericUpDown1.Value), 0.0F, 0.0F, 1.0F)
        GL.Rotate(Convert.ToSingle(NumericUpDown2.Value), 0.0F, 1.0F, 0.0F)


        ' The -1..1 square fills this whole 800x800 area when both angles are 0.
        GL.Viewport(0, 0, 800, 800)
        GL.Begin(BeginMode.Polygon)
        GL.Color3(Color.Tomato)
        GL.Vertex2(1, -1)
        GL.Vertex2(-1, -1)
        GL.Vertex2(-1, 1)
        GL.Vertex2(1, 1)
        GL.[End]()
        GL.Flush()


        ' GL viewport origins are bottom-left, so the yellow square fills a 150-pixel box 100
        ' pixels right of and 200 pixels up from that corner.
        GL.Viewport(100, 200, 150, 150)
        GL.Begin(BeginMode.Polygon)
        GL.Color3(Color.Yellow)
        GL.Vertex2(1, -1)
        GL.Vertex2(-1, -1)
        GL.Vertex2(-1, 1)
        GL.Vertex2(1, 1)
        GL.[End]()
        GL.Flush()

        ' Each call uploads the bitmap again under a newly generated texture id, deleted once
        ' drawn.
        If bitmap IsNot Nothing Then
            ' DrawImage runs while the 150x150 viewport is still set, so its 800x600 ortho screen
            ' is squeezed into that box: the 256-pixel quad comes out about 48 pixels wide and 64
            ' tall at the box's top-left.
            Dim texture As Integer = LoadTexture(bitmap)
            DrawImage(texture)
            GL.DeleteTexture(texture)
        End If
        ' The control is double-buffered: what was drawn shows once the buffers are swapped.
        openGl.SwapBuffers()

    End Sub



    ''' <summary>
    ''' Leaves the new texture bound to Texture2D and returns its id; the caller is responsible for
    ''' deleting it.
    ''' </summary>
    Public Function LoadTexture(ByVal bitmap As System.Drawing.Bitmap) As Integer

        GL.Hint(HintTarget.PerspectiveCorrectionHint, HintMode.Nicest)
        Dim id As Integer
        GL.GenTextures(1, id)
        GL.BindTexture(TextureTarget.Texture2D, id)

        ' Locks the whole bitmap read-only; Scan0 points at the top row, each pixel stored blue,
        ' green, red, then a fourth byte.
        Dim bmp_data As BitmapData = bitmap.LockBits( _
            New Rectangle(0, 0, bitmap.Width, bitmap.Height), _
            ImageLockMode.ReadOnly, _
            System.Drawing.Imaging.PixelFormat.Format32bppRgb)

        ' The Bgra source order matches the byte order given by the lock, and the first row
        ' uploaded, the top of the image, becomes texture row t = 0.
        GL.TexImage2D(TextureTarget.Texture2D, 0, PixelInternalFormat.Rgba, bmp_data.Width, bmp_data.Height, 0, OpenTK.Graphics.OpenGL.PixelFormat.Bgra, PixelType.UnsignedByte, bmp_data.Scan0)

        bitmap.UnlockBits(bmp_data)

        ' A linear minifying filter matters because the default one needs mipmaps, and only level
        ' 0 is uploaded here; both enums' Linear name the same GL value.
        GL.TexParameter(TextureTarget.Texture2D, TextureParameterName.TextureMinFilter, CInt(TextureMagFilter.Linear))
        GL.TexParameter(TextureTarget.Texture2D, TextureParameterName.TextureMagFilter, CInt(TextureMagFilter.Linear))

        Return id

    End Function

    ''' <summary>
    ''' Clears colour and depth, then rotates about X, Y and Z by the stored angles before moving by
    ''' the X, Y, Z offset along the rotated axes.
    ''' </summary>
    Public Sub DrawCube()

        GL.Clear(ClearBufferMask.ColorBufferBit)
        GL.Clear(ClearBufferMask.DepthBufferBit)

        GL.PushMatrix()
        GL.Rotate(rotX, 1.0, 0.0, 0.0)
        GL.Rotate(rotY, 0.0, 1.0, 0.0)
        GL.Rotate(rotZ, 0.0, 0.0, 1.0)


        ' The angles advance after the rotation is applied, so each increase shows on the next
        ' call: five calls with rotation on raise every angle by 1.0 degree.
        If rotation = True Then
            rotX += 0.2F
            rotY += 0.2F
            rotZ += 0.2F
        End If

        GL.Translate(X, Y, Z)

        ' Positive half-axes 10 units long are drawn solid, the negative halves stippled, and then
        ' a cube with sides 6 centred on the origin.
        If lines = True Then
            GL.Begin(BeginMode.Lines)

            GL.Color3(0.0F, 1.0F, 0.0F)
            GL.Vertex3(0.0F, 0.0F, 0.0F)
            GL.Vertex3(10.0F, 0.0F, 0.0F)

            GL.Color3(1.0F, 0.0F, 0.0F)
            GL.Vertex3(0.0F, 0.0F, 0.0F)
            GL.Vertex3(0.0F, 10.0F, 0.0F)

            GL.Color3(0.0F, 0.0F, 1.0F)
            GL.Vertex3(0.0F, 0.0F, 0.0F)
            GL.Vertex3(0.0F, 0.0F, 10.0F)
            GL.[End]()

            GL.Enable(EnableCap.LineStipple)
            ' Stippling is switched off again after the negative halves, so the faces are drawn
            ' with solid edges.
            GL.LineStipple(1, CShort(20))
            GL.Begin(BeginMode.Lines)
            GL.Color3(0.0F, 1.0F, 0.0F)
            GL.Vertex3(-10.0F, 0.0F, 0.0F)
            GL.Vertex3(0.0F, 0.0F, 0.0F)

            GL.Color3(1.0F, 0.0F, 0.0F)
            GL.Vertex3(0.0F, 0.0F, 0.0F)
            GL.Vertex3(0.0F, -10.0F, 0.0F)

            GL.Color3(0.0F, 0.0F, 1.0F)
            GL.Vertex3(0.0F, 0.0F, 0.0F)
            GL.Vertex3(0.0F, 0.0F, -10.0F)
            GL.[End]()

            GL.Disable(EnableCap.LineStipple)

            ' front face
            GL.Begin(BeginMode.Polygon)
            GL.Color3(0.0F, 0.0F, 1.0F)
            GL.Vertex3(3.0F, 3.0F, 3.0F)
            GL.Color3(1.0F, 0.0F, 0.0F)
            GL.Vertex3(3.0F, -3.0F, 3.0F)
            GL.Color3(0.0F, 0.0F, 1.0F)
            GL.Vertex3(-3.0F, -3.0F, 3.0F)
            GL.Color3(1.0F, 0.0F, 0.0F)
            GL.Vertex3(-3.0F, 3.0F, 3.0F)
            GL.[End]()

            ' back face
            GL.Begin(BeginMode.Polygon)
            GL.Color3(0.5F, 0.0F, 0.0F)
            GL.Vertex3(3.0F, 3.0F, -3.0F)
            GL.Color3(0.0F, 0.0F, 1.0F)
            GL.Vertex3(3.0F, -3.0F, -3.0F)
            GL.Color3(0.5F, 0.0F, 0.0F)
            GL.Vertex3(-3.0F, -3.0F, -3.0F)
            GL.Color3(0.0F, 0.0F, 1.0F)
            GL.Vertex3(-3.0F, 3.0F, -3.0F)
            GL.[End]()

            ' left face
            GL.Begin(BeginMode.Polygon)
            GL.Color3(0.0F, 1.0F, 0.0F)
            GL.Vertex3(3.0F, 3.0F, 3.0F)
            GL.Color3(0.0F, 0.0F, 1.0F)
            GL.Vertex3(3.0F, 3.0F, -3.0F)
            GL.Color3(0.0F, 1.0F, 0.0F)
            GL.Vertex3(3.0F, -3.0F, -3.0F)
            GL.Color3(0.0F, 0.0F, 1.0F)
            GL.Vertex3(3.0F, -3.0F, 3.0F)
            GL.[End]()

            ' right face
            GL.Begin(BeginMode.Polygon)
            GL.Color3(0.0F, 0.0F, 1.0F)
            GL.Vertex3(-3.0F, 3.0F, 3.0F)
            GL.Color3(0.0F, 1.0F, 0.0F)
            GL.Vertex3(-3.0F, -3.0F, 3.0F)
            GL.Color3(0.0F, 0.0F, 1.0F)
            GL.Vertex3(-3.0F, -3.0F, -3.0F)
            GL.Color3(0.0F, 1.0F, 0.0F)
            GL.Vertex3(-3.0F, 3.0F, -3.0F)
            GL.[End]()

            ' top face
            GL.Begin(BeginMode.Polygon)
            GL.Color3(0.0F, 0.0F, 1.0F)
            GL.Vertex3(3.0F, 3.0F, 3.0F)
            GL.Color3(1.0F, 1.0F, 0.0F)
            GL.Vertex3(3.0F, 3.0F, -3.0F)
            GL.Color3(0.0F, 0.0F, 1.0F)
            GL.Vertex3(-3.0F, 3.0F, -3.0F)
            GL.Color3(1.0F, 1.0F, 0.0F)
            GL.Vertex3(-3.0F, 3.0F, 3.0F)
            GL.[End]()

            ' bottom face
            GL.Begin(BeginMode.Polygon)
            GL.Color3(1.0F, 1.0F, 0.0F)
            GL.Vertex3(3.0F, -3.0F, 3.0F)
            GL.Color3(0.0F, 0.0F, 1.0F)
            GL.Vertex3(3.0F, -3.0F, -3.0F)
            GL.Color3(1.0F, 1.0F, 0.0F)
            GL.Vertex3(-3.0F, -3.0F, -3.0F)
            GL.Color3(0.0F, 0.0F, 1.0F)
            GL.Vertex3(-3.0F, -3.0F, 3.0F)
            GL.[End]()

            ' Sets the current colour for later drawing, after the last face has been drawn.
            GL.Color3(1.0F, 0.5F, 0.5F)
            GL.PopMatrix()

        End If
    End Sub


    ''' <summary>
    ''' Saves both matrices, draws in an 800x600 screen space with y pointing down, then restores
    ''' both and leaves Modelview selected, so draw's rotated projection is unchanged afterwards.
    ''' </summary>
    Public Sub DrawImage(image As Integer)

        OpenTK.Graphics.OpenGL.GL.MatrixMode(MatrixMode.Projection)                                       ' Select The Projection Matrix
        OpenTK.Graphics.OpenGL.GL.PushMatrix()                                                            ' Store The Projection Matrix
        OpenTK.Graphics.OpenGL.GL.LoadIdentity()
        OpenTK.Graphics.OpenGL.GL.Ortho(0, 800, 600, 0, -1, 1)                                        ' Set Up An Ortho Screen
        OpenTK.Graphics.OpenGL.GL.MatrixMode(MatrixMode.Modelview)                                        ' Select The Modelview Matrix
        OpenTK.Graphics.OpenGL.GL.PushMatrix()                                                            ' Store The Modelview Matri
        OpenTK.Graphics.OpenGL.GL.LoadIdentity()                                                          ' Reset The Modelview Matr
        OpenTK.Graphics.OpenGL.GL.Disable(EnableCap.Lighting)
        OpenTK.Graphics.OpenGL.GL.Enable(EnableCap.Texture2D)
        ' With the default modulate texture mode this colour multiplies the texels, so only the
        ' image's red channel remains visible.
        OpenTK.Graphics.OpenGL.GL.Color4(1, 0, 0, 1)
        OpenTK.Graphics.OpenGL.GL.BindTexture(TextureTarget.Texture2D, image)
        OpenTK.Graphics.OpenGL.GL.Begin(BeginMode.Quads)
        ' Texture (0,0) goes on the top-left vertex and y grows downward, so the top row of the
        ' image appears at the top of the 256x256 quad.
        OpenTK.Graphics.OpenGL.GL.TexCoord2(0, 0)
        OpenTK.Graphics.OpenGL.GL.Vertex3(0, 0, 0)
        OpenTK.Graphics.OpenGL.GL.TexCoord2(1, 0)
        OpenTK.Graphics.OpenGL.GL.Vertex3(256, 0, 0)
        OpenTK.Graphics.OpenGL.GL.TexCoord2(1, 1)
        OpenTK.Graphics.OpenGL.GL.Vertex3(256, 256, 0)
        OpenTK.Graphics.OpenGL.GL.TexCoord2(0, 1)
        OpenTK.Graphics.OpenGL.GL.Vertex3(0, 256, 0)
        OpenTK.Graphics.OpenGL.GL.[End]()
        OpenTK.Graphics.OpenGL.GL.Disable(EnableCap.Texture2D)
        OpenTK.Graphics.OpenGL.GL.PopMatrix()                                                             ' Restore The Old Modelview
        OpenTK.Graphics.OpenGL.GL.MatrixMode(MatrixMode.Projection)                                       ' Select The Projection Matrix
        OpenTK.Graphics.OpenGL.GL.PopMatrix()                                                             ' Restore The Old Projecti
        OpenTK.Graphics.OpenGL.GL.MatrixMode(MatrixMode.Modelview)

    End Sub


End Class
End Namespace
