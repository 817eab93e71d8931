''' <summary>
''' A dialog for picking an RGB color with three sliders, which returns the choice in _color as a
''' "R;G;B" string. On load it places a preview panel, three stacked sliders and OK/Cancel buttons,
''' all from the form's current size. Each slider gets the "0;0;0" start string and a 0–255 range.
''' OnOk reads the three slider values back into _color and sets DialogResult to OK; OnCancel only
''' closes the form.
''' </summary>
Public Class frmColors

    '#################################
    'VARIABILI
    '#################################

    'valore di ritorno
    Public _color As String

    Dim sliderRed As Slider
    Dim sliderGreen As Slider
    Dim sliderBlue As Slider

    Public panBackColor As New Panel   'mostra il colore del testo/sfondo
    Public btnOK As CDButton
    Public btnCancel As CDButton

    '#################################
    '#################################

    Private Sub frmColors_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim NumScreenX As Integer = Me.Width
        Dim panColWid As Integer = 100
        Dim panColHei As Integer = 70
        Dim panSliderWid As Integer = 255
        Dim panSliderHei As Integer = 50

        'PANDEL COLORE CORRENTE
        panBackColor.Left = (Me.Width - panSliderWid - panColWid) / 3
        panBackColor.Top = (Me.Height - panSliderHei - panColHei) / 3 - 15
        panBackColor.Width = panColWid
        panBackColor.Height = panColHei
        panBackColor.BackColor = Color.Red
        Me.Controls.Add(panBackColor)

        'SLIDER 
        Dim panSlider As Panel
        ' The free width beyond the slider and preview widths is split into thirds: preview first,
        ' then sliders. With Width 600, (600-255-100)/3*2+100 = 263.33, which is stored as 263
        ' because the Double result is converted to Integer.
        Dim NumScreenXSlid As Integer = (Me.Width - panSliderWid - panColWid) / 3 * 2 + panColWid
        ' Unlike the preview's offset, this subtracts three slider heights, so the whole stack of
        ' sliders fits in the vertical space.
        Dim NumScreenYSlid As Integer = (Me.Height - panSliderHei * 3 - panColHei) / 3 - 15
        BackColor = Color.White
        'slider rosso
        _color = "0;0;0"
        sliderRed = New Slider(Slider.iconRed, _color, panSliderWid, panSliderHei, Color.Red, Color.White)
        ' The range 0 to 255 matches one color byte, so getValue can be joined straight into the
        ' "R;G;B" string.
        panSlider = sliderRed.CreateSlide(Me, panSliderWid + 20, panSliderHei, 0, 255)
        panSlider.Location = New Point(NumScreenXSlid, NumScreenYSlid)
        Me.Controls.Add(panSlider)

        'slider verde
        sliderGreen = New Slider(Slider.iconGreen, _color, panSliderWid, panSliderHei, Color.Green, Color.White)
        panSlider = sliderGreen.CreateSlide(Me, panSliderWid + 20, panSliderHei, 0, 255)
        ' Each slider sits one slider height, plus one pixel, below the previous one.
        panSlider.Location = New Point(NumScreenXSlid, panSliderHei + NumScreenYSlid + 1)
        Me.Controls.Add(panSlider)

        'slider blu
        sliderBlue = New Slider(Slider.iconBlue, _color, panSliderWid, panSliderHei, Color.Blue, Color.White)
        panSlider = sliderBlue.CreateSlide(Me, panSliderWid + 20, panSliderHei, 0, 255)
        panSlider.Location = New Point(NumScreenXSlid, 2 * panSliderHei + NumScreenYSlid + 1)
        Me.Controls.Add(panSlider)

        '#################################
        'pulsante OK
        btnOK = New CDButton
        btnOK.TabIndex = Principal.OK
        btnOK.setProperties("Conferma", Color.White, Color.White, 39, 39)
        ' The buttons' top is 50 pixels below the blue slider's top, which is exactly the slider
        ' height, so they start just under it.
        btnOK.Location = New Point((Me.Width - 3 * 26) / 3, 2 * panSliderHei + NumScreenYSlid + 1 + 50)
        AddHandler btnOK.Click, AddressOf OnOk
        Me.Controls.Add(btnOK)

        '#################################
        'pulsante CANCEL
        btnCancel = New CDButton
        btnCancel.TabIndex = Principal.CANCEL
        btnCancel.setProperties("Annulla", Color.White, Color.White, 39, 39)
        btnCancel.Location = New Point((Me.Width - 3 * 26) / 3 * 2 + 39, 2 * panSliderHei + NumScreenYSlid + 1 + 50)
        AddHandler btnCancel.Click, AddressOf OnCancel
        Me.Controls.Add(btnCancel)

    End Sub

    '#################################
    'PULSANTI FUNZIONE
    '#################################
    Private Sub OnOk(ByVal sender As System.Object, ByVal e As System.EventArgs)

        'PER I COLORI CI PENSA IL CHIAMANTE
        _color = sliderRed.getValue() & ";" & sliderGreen.getValue() & ";" & sliderBlue.getValue()
        ' OK tells the editor to take _color; setting it closes the dialog.
        Me.DialogResult = DialogResult.OK

    End Sub

    ''' <summary>
    ''' DialogResult is never set to OK here, so the caller can tell a cancel apart from a
    ''' confirmation.
    ''' </summary>
    Private Sub OnCancel(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

End Class
