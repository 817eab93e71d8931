''' <summary>
''' The property grid of the side menu's option panels and of an object's popup. Without an
''' object a change is saved to the settings file and the window takes it; with one, the change
''' is written into the object, which replaces its namesake in the drawing.
''' </summary>
Public Class PPropertyGrid
    Inherits PropertyGrid

    ' Missing art: blank pixel tables (no "x,y,r,g,b;" entry), each a distinct value because
    ' SliderDesigner tells the sliders apart by their table.
    Public Const iconBrightness As String = "brightness"
    Public Const iconContrast As String = "contrast"
    Public Const iconGamma As String = "gamma"
    Public Const iconPenSize As String = "penSize"
    Public Const iconCharSize As String = "charSize"
    Public Const iconDCube As String = "dCube"

    Private objDesigner As Designer
    Private panMenu As Panel
    Private settings As ISettings
    Private xmlFile As String
    Private ptObj As ptObject

    Public Sub New(ByVal _designer As Designer, ByVal _panMenu As Panel, ByVal _settings As ISettings, ByVal _xmlFile As String)
        objDesigner = _designer
        panMenu = _panMenu
        settings = _settings
        xmlFile = _xmlFile
        ToolbarVisible = False
        HelpVisible = False
    End Sub

    Public Sub setPtObject(ByVal pt As ptObject)
        ptObj = pt
        settings.Load(pt)
    End Sub

    ''' <summary>
    ''' The object as the drawing holds it now, sliders' changes included.
    ''' </summary>
    Public Function getPtObj() As ptObject
        For Each pt As ptObject In objDesigner.lstDrawObject
            If pt.name = ptObj.name Then Return pt
        Next
        Return ptObj
    End Function

    Public Sub Create(ByVal parent As Control)
        SelectedObject = settings
        Width = panMenu.Width
        Height = panMenu.Height
        panMenu.Controls.Add(Me)
        If ptObj.name IsNot Nothing Then
            If ptObj.draw = Tipo_Object.Image Then
                AddSlider(iconBrightness, 204, 0, 2)
                AddSlider(iconContrast, 244, 0, 2)
                AddSlider(iconGamma, 284, 0, 2)
            ElseIf ptObj.draw = Tipo_Object.labelText Then
                AddSlider(iconCharSize, 324, 1, 100)
            Else
                AddSlider(iconPenSize, 324, 1, 100)
                If ptObj.draw = Tipo_Object.cube Then AddSlider(iconDCube, 352, 1, 100)
            End If
        End If
        parent.Controls.Add(panMenu)
        panMenu.BringToFront()
    End Sub

    Private Sub AddSlider(ByVal icon As String, ByVal top As Integer, ByVal min As Single, ByVal max As Single)
        Dim slider As New SliderDesigner(icon, ptObj, panMenu.Width - 4, 28, Color.Black, Color.White)
        Dim pan As Panel = slider.CreateSlide(objDesigner, 0, top, min, max)
        panMenu.Controls.Add(pan)
        pan.BringToFront()
    End Sub

    Private Sub ValueChanged(ByVal s As Object, ByVal e As PropertyValueChangedEventArgs) Handles Me.PropertyValueChanged
        If ptObj.name Is Nothing Then
            settings.SalvaSetting(xmlFile)
            CType(FindForm(), Principal).UpdateColors()
        Else
            settings.SalvaSetting(ptObj)
            For Each pt As ptObject In objDesigner.lstDrawObject
                If pt.name = ptObj.name Then
                    objDesigner.lstDrawObject.Remove(pt)
                    Exit For
                End If
            Next
            objDesigner.lstDrawObject.Add(ptObj)
            objDesigner.lstSelDrawObject.Clear()
            objDesigner.lstSelDrawObject.Add(ptObj)
        End If
        objDesigner.Draw()
    End Sub
End Class
