' Builds and drives the main window of a drawing application. On load it reads the application and
' design settings, then creates tab buttons with their panels, a column of collapsible menu
' buttons with panels, and a row of toolbar buttons whose positions in the caption string equal
' the mode constants declared here. A toolbar click sets nMode and calls into the Designer, which
' also receives every mouse, key, paint and scroll event from the Design surface. A tab click
' swaps the Design surface for another section's panel, and the print tab is reloaded from the
' drawing's bitmap. UpdateColors, ReOrder and draw re-apply settings and highlights, and all three
' do nothing until loading has set bActivated.
Imports OpenTK
Imports OpenTK.Graphics
Imports OpenTK.Graphics.OpenGL

Imports System.IO
Imports System.Drawing
Imports System.Runtime.InteropServices



Public Class Principal
    Private appLogo As Logo

    ''' <summary>
    ''' Six menu buttons, one per section of strMenu; panMenu holds the panel at the same index that
    ''' opens below each button.
    ''' </summary>
    Private btnMenu(5) As Button
    Private panMenu(5) As Panel
    ''' <summary>
    ''' Only indexes 0 and 1 are filled, with grids bound to the application settings and the design
    ''' settings.
    ''' </summary>
    Private propertyMenu(3) As PPropertyGrid
    Private propertyGridButtonSave(3) As Panel
    Private propertyGridButtonCancel(3) As Panel
    Private toolTipText As New Label
    ''' <summary>
    ''' Index of the menu panel last opened or closed by btnMenu_click.
    ''' </summary>
    Private menuSel As Integer = 0  'Default select first
    Private fileNotFound As Boolean
    ''' <summary>
    ''' Height in pixels of every menu and toolbar button; the menu layout stacks buttons at this
    ''' height plus a 10 pixel gap.
    ''' </summary>
    Private Const HEIGHT_BUTTON As Integer = 30
    Private Const PLEFT As Integer = 40
    Public Shared HEIGHT_PROP As Integer
    Public Shared WIDTH_PROP As Integer = 250
    ''' <summary>
    ''' File names handed, with the matching settings objects, to Settings and to the two property
    ''' grids.
    ''' </summary>
    Public Shared xmlAppSetting As String = "AppSetting.xml"
    Public Shared xmlDesignSetting As String = "DesignSetting.xml"
    ''' <summary>
    ''' Stays False until Principal_Load has built every control; ReOrder, draw and UpdateColors
    ''' return at once while it is False.
    ''' </summary>
    Private bActivated As Boolean = False
    '**********************************************

    Public strMenu As String = "Opzioni Menu|Opzioni disegno| Grafici | Icons | Help |Assistenza "
    ''' <summary>
    ''' Toolbar captions split on "|". The position of each caption becomes its button's TabIndex,
    ''' so the order must match the constants CLEAR through EXIT_APP: 21 captions, indexes 0 to 20.
    ''' </summary>
    Public caption As String = "Clear|Linea| Linea con freccia | Linea doppia freccia |Penna | Rettangolo| Cubo | Ellipse|Curve| Bullone |Riempi|Seleziona|Copia|Incolla|Cancella|Image|Text|Grid|Zoom - |Zoom +| Esci"
    ''' <summary>
    ''' Five tab captions; tab 0 shows the Design surface and tabs 1 to 4 each get their own panel.
    ''' </summary>
    Public strTabs As String = "Disegno|Stampa|Calcoli|Geolocalizzazione|Anagrafica"
    ''' <summary>
    ''' Holds the tab captions first, then the toolbar captions once the menu loop has finished;
    ''' ReOrder later iterates the toolbar captions.
    ''' </summary>
    Public arrCaption(2) As String  'Used In property of Principal Class ONLY
    Public arrpCaption(2) As String  'Used In property of Principal Class ONLY
    Public tabsPanel(5) As Panel
    Public tabsButton(5) As CTab
    ''' <summary>
    ''' Upper bound CANCEL - 1 gives 22 slots, one more than the 21 toolbar captions, so the last
    ''' slot stays Nothing; Length 22 still enters the button width formula.
    ''' </summary>
    Public arrButton(CANCEL - 1) As CDButton
    Public dmenu As Menu
    Private btn As CDButton
    Public _appSettings As New AppSettings()
    Public _designSettings As New DesignSettings()
    Public _objSettings As New ObjSetting()
    Public imageBitmap As Bitmap
    Public objSetting As Settings
    ''' <summary>
    ''' Current tool: one of the constants below or NONE, taken from the clicked toolbar button's
    ''' TabIndex.
    ''' </summary>
    Public nMode As Integer
    Public bCopy As Boolean
    Public bIncolla As Boolean
    ''' <summary>
    ''' Each mode constant equals the index of its caption in caption, and so the TabIndex of its
    ''' toolbar button. OK and CANCEL lie past the last caption.
    ''' </summary>
    Public Const CLEAR As Integer = 0
    Public Const LINE As Integer = 1
    Public Const LINEARROW As Integer = 2
    Public Const LINEARROWSE As Integer = 3
    Public Const PEN As Integer = 4
    Public Const RECTANGLE As Integer = 5
    Public Const CUBO As Integer = 6
    Public Const ELLIPSE As Integer = 7
    Public Const CURVE As Integer = 8
    Public Const BULLONE As Integer = 9
    Public Const FILL As Integer = 10
    Public Const SELECTION As Integer = 11
    Public Const COPY As Integer = 12
    Public Const PASTE As Integer = 13
    Public Const DELETE As Integer = 14
    Public Const IIMAGE As Integer = 15
    Public Const LABEL As Integer = 16
    Public Const GRID As Integer = 17
    Public Const ZOOM_M As Integer = 18
    Public Const ZOOM_P As Integer = 19
    Public Const EXIT_APP As Integer = 20
    Public Const OK As Integer = 21
    Public Const CANCEL As Integer = 22
    ''' <summary>
    ''' Mode with no tool active; it is set after a cancelled image choice and when text editing
    ''' ends on leaving Design.
    ''' </summary>
    Public Const NONE As Integer = -1
    Public objDesigner As Designer
    Public libraryImage As Library
    Public hhelp As Help
    Private libraryLed As Panel
    Private librarySwitch As Panel
    Private libraryIcons As Library
    Private panelToolBarDesign As Panel
    ''' <summary>
    ''' The hover handlers skip any button painted with exactly this back and fore color pair.
    ''' </summary>
    Private bkColorSel As Color = Color.Red
    Private foreColorSel As Color = Color.Black
    ''' <summary>
    ''' Loaded from the relative path bucket.cur, which resolves against the process's current
    ''' directory when the form is constructed.
    ''' </summary>
    Private cursorFill As Cursor = New Cursor("bucket.cur")
    ''' <summary>
    ''' Flipped by each click on the GRID toolbar button, and each flip is followed by a redraw.
    ''' </summary>
    Public bGrid As Boolean = False
    Public anag As Anagrafica
    Public calcolo As Calcolo
    Public geo As Geolocal
    Public stmPdf As pdfDesign.StampaPdf
    Public oGl As design3d.Obj3D
    Public HscrollX As Int32
    Public VscrollY As Int32

    Public Const SOLID_STYLE As String = "______________________"
    Public Const DASH_STYLE As String = "----------------------"
    Public Const DOT_STYLE As String = "......................"
    Public Const DASDOT_STYLE As String = "-.-.-.-.-.-.-.-.-.-.-."


    ''' <summary>
    ''' Four edge flags. IsInResize reports True if any of them is set, and ResetResize clears all
    ''' four.
    ''' </summary>
    Public nResizeLeft As Boolean = False
    Public nResizeRight As Boolean = False
    Public nResizeUp As Boolean = False
    Public nResizeDown As Boolean = False

    Public colorResizeCursor As Color = Color.Black
    Public colorMenuCursor As Color = Color.Black

    ''' <summary>
    ''' Order matters here. The settings load before the Designer and Settings objects are built and
    ''' before any control reads their colors and font, and objDesigner must exist before the
    ''' property grids and the menu that receive it.
    ''' </summary>
    Private Sub Principal_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '*******************************************  
        _appSettings = New AppSettings()
        _appSettings.Load()
        _designSettings = New DesignSettings()
        _designSettings.Load()
        objDesigner = New Designer(Me)
        '***********************************************************************
        objSetting = New Settings(_appSettings, _
                                  xmlAppSetting, _
                                  _designSettings, _
                                  xmlDesignSetting)

        Properties.BackColor = ToolBar.BackColor


        '******************************************************
        'CREO I PANNELLI E BUTTON DI TAB PER CARTELLA (DISEGNO, STAMPE, CALCOLI, ANAGRAFICA...)
        arrCaption = strTabs.Split("|")
        Dim i, g As Integer
        For i = 0 To arrCaption.Length - 1
            tabsButton(i) = New CTab
            tabsButton(i).setProperties( _
                arrCaption(i), _
                _designSettings.DesignBackColor, _
                _appSettings.MenuForeColor, _
                _appSettings.ApplicationFont, _
                Len(arrCaption(i)) * 10, 10 * 8)
            tabsButton(i).Name = "Tab" & i
            tabsButton(i).Left = PanelToolBar.Left

            ' Each tab overlaps the previous one by 2 pixels and sits on the bottom edge of
            ' PanelToolBar.
            If i > 0 Then tabsButton(i).Left = tabsButton(i - 1).Left + tabsButton(i - 1).Width - 2
            tabsButton(i).Top = PanelToolBar.Bottom - tabsButton(i).Height
            tabsButton(i).Dock = DockStyle.None
            tabsButton(i).Visible = True
            tabsButton(i).Cursor = Cursors.Hand
            tabsButton(i).BringToFront()
            AddHandler tabsButton(i).Click, AddressOf tabsButton_click
            PanelToolBar.Controls.Add(tabsButton(i))

            'creo pannelli
            If i > 0 Then
                tabsPanel(i) = New Panel
                tabsPanel(i).Left = Design.Left
                tabsPanel(i).Top = Design.Top
                tabsPanel(i).Width = Design.Width
                tabsPanel(i).Height = Design.Height
                tabsPanel(i).Dock = Design.Dock
                tabsButton(i).SetSelected(False)
                ' Each tab panel gets a slightly different gray; for example, tab 3 gets RGB
                ' 227,227,227.
                tabsPanel(i).BackColor = Color.FromArgb(224 + i, 224 + i, 224 + i)
                tabsButton(i).updateTab( _
                  tabsPanel(i).BackColor, _
                  _appSettings.MenuBackColor, _appSettings.ApplicationFont)
                tabsPanel(i).Visible = False
                If i = 4 Then
                    anag = New Anagrafica(tabsPanel(i))
                    anag.CreateControls()
                End If

                If i = 2 Then
                    calcolo = New Calcolo(tabsPanel(i))
                    calcolo.CreateControls()
                End If

                If i = 3 Then
                    geo = New Geolocal(tabsPanel(i))
                    geo.CreateControls()
                End If
                If i = 1 Then
                    stmPdf = New pdfDesign.StampaPdf(tabsPanel(i))
                    stmPdf.CreatePDFControls()
                End If


                If i = 5 Then
                    oGl = New design3d.Obj3D(tabsPanel(i))
                    oGl.CreateControls()
                End If


                Controls.Add(tabsPanel(i))
            End If
        Next
        ' The drawing tab starts selected.
        tabsButton(0).SetSelected(True)
        '******************************************************
        'CREO PANNELLO DELLE SECONDA TOOLBAR

        panelToolBarDesign = New Panel()
        panelToolBarDesign.Left = PanelToolBar.Left
        panelToolBarDesign.Width = PanelToolBar.Width
        ' This second toolbar holds the tool buttons and is shown only while tab 0 is active.
        panelToolBarDesign.Height = 50
        '******************************************************************
        '***************************************************
        'Create All Menu Buttons & Panel
        arrpCaption = strMenu.Split("|")
        g = 0
        ' Each menu button gets a hidden 600 pixel panel directly below it. Panels 0 and 1 get
        ' property grids, and panels 2 onward are added to Properties here and filled later by the
        ' libraries and the help.
        For i = 0 To btnMenu.Length - 1
            btnMenu(i) = New Button
            btnMenu(i).Text = arrpCaption(i)
            btnMenu(i).Width = Properties.Width - 80
            btnMenu(i).Left = 25
            btnMenu(i).Height = HEIGHT_BUTTON
            ' g grows by 10 per button, so button i sits at 10 + 40 * i, e.g. the third button
            ' (i = 2) at 90.
            btnMenu(i).Top = 10 + i * btnMenu(i).Height + g
            g += 10
            btnMenu(i).BackColor = _appSettings.MenuBackColor
            btnMenu(i).ForeColor = _appSettings.MenuForeColor
            btnMenu(i).FlatStyle = FlatStyle.Flat
            btnMenu(i).Cursor = Cursors.Hand
            btnMenu(i).Visible = True
            Properties.Controls.Add(btnMenu(i))

            AddHandler btnMenu(i).Click, _
            AddressOf Me.btnMenu_click

            AddHandler btnMenu(i).MouseHover, _
            AddressOf Me.HandleDynamicButtonMouseHover

            AddHandler btnMenu(i).MouseLeave, _
            AddressOf Me.HandleDynamicButtonMouseLeave

            '******************************************************
            panMenu(i) = New Panel
            panMenu(i).Width = btnMenu(i).Width
            panMenu(i).Top = btnMenu(i).Bottom + 2
            panMenu(i).Left = btnMenu(i).Left
            panMenu(i).Height = 600
            panMenu(i).Visible = False
            panMenu(i).BackColor = Color.White
            panMenu(i).TabIndex = i

            If i = 0 Then
                propertyMenu(i) = New PPropertyGrid(objDesigner, panMenu(i), _appSettings, xmlAppSetting)
                propertyMenu(i).Create(Properties)
            End If

            If i = 1 Then
                propertyMenu(i) = New PPropertyGrid(objDesigner, panMenu(i), _designSettings, xmlDesignSetting)
                propertyMenu(i).Create(Properties)
            End If

            If i > 1 Then Properties.Controls.Add(panMenu(i))
            btnMenu(i).Invalidate()

        Next
        Properties.Invalidate()
        '*************************************
        'Create All Tool Bar Buttons

        arrCaption = caption.Split("|")
        For i = 0 To arrCaption.Length - 1
            arrButton(i) = New CDButton
            arrButton(i).Top = 10

            arrButton(i).Name = "BT" & i
            arrButton(i).Text = arrCaption(i)
            arrButton(i).TabIndex = i
            ' Width divides the form width by arrButton.Length + 3 = 25. A 1250 pixel form gives
            ' 50 pixel buttons, so with the 10 pixel gaps button 1 starts at 70 and button 2 at
            ' 130.
            arrButton(i).Width = CInt(Me.Width / (arrButton.Length + 3))
            arrButton(i).Height = HEIGHT_BUTTON
            arrButton(i).Font = New Font(_appSettings.ApplicationFont.Name, _
                                         _appSettings.ApplicationFont.Size)

            '**********************************************************
            arrButton(i).setProperties(arrCaption(i), _
                               _appSettings.MenuBackColor, _
                               _appSettings.MenuForeColor, 32, 32)
            arrButton(i).Invalidate()

            If i = 0 Then
                arrButton(i).Left = 10
            Else
                arrButton(i).Left = arrButton(i - 1).Left + arrButton(i - 1).Width + 10
            End If

            AddHandler arrButton(i).Click, _
                AddressOf Me.HandleDynamicButtonClick
            panelToolBarDesign.Controls.Add(arrButton(i))

        Next
        PanelToolBar.Controls.Add(panelToolBarDesign)
        '***********************************************************


        'Create Design
        Design.AutoScroll = True
        ' The scroll area is twice Design's size; for example, 800 by 600 gives 1600 by 1200.
        Design.AutoScrollMinSize = New Size(Design.Size.Width * 2, Design.Size.Height * 2)
        '***********************************************************

        'Create Menu
        dmenu = New Menu(_appSettings.MenuBackColor, _
                         _appSettings.MenuForeColor, objDesigner)
        dmenu.CreateMenu(PanelMenu, 0, 0)
        '************************************************************
        ToolBar.Height = 150
        ' ReOrder and draw return at once here because bActivated is still False. UpdateColors
        ' below does run, because the flag is set first.
        ReOrder()
        draw()
        bActivated = True
        Me.WindowState = FormWindowState.Maximized
        libraryImage = New Library()
        ' Panels 2, 3 and 4 are filled from Buttons\grafici, Buttons\icons and Help, with the
        ' folder paths built from the current directory.
        libraryImage.Load(Me, panMenu(2), IO.Path.Combine(CurDir, "Buttons", "grafici"))
        libraryIcons = New Library()
        libraryIcons.Load(Me, panMenu(3), IO.Path.Combine(CurDir, "Buttons", "icons"))
        UpdateColors()
        hhelp = New Help()
        hhelp.Load(Me, panMenu(4))
        ' The logo is docked to the right edge of Properties and is repainted on every form
        ' resize.
        appLogo = New Logo()
        appLogo.Left = 0
        appLogo.Dock = DockStyle.Right
        appLogo.Top = 20
        appLogo.Width = 37
        appLogo.Height = 124
        appLogo.Visible = True
        appLogo.BackColor = _appSettings.ApplicationBackColor
        appLogo.Invalidate()
        Properties.Controls.Add(appLogo)
    End Sub
    ''' <summary>
    ''' Re-lays out the toolbar buttons at Top 10 with the application font, using the current
    ''' form width; it does nothing before loading finishes.
    ''' </summary>
    Private Sub ReOrder()
        If Not bActivated Then Exit Sub
        Dim i As Integer
        For i = 0 To arrCaption.Length - 1
            arrButton(i).Top = 10
            arrButton(i).Font = New Font(_appSettings.ApplicationFont.Name, _appSettings.ApplicationFont.Size)
            arrButton(i).Width = CInt(Me.Width / (arrButton.Length + 3))
            arrButton(i).Height = HEIGHT_BUTTON
            arrButton(i).Left = If(i = 0, 10, arrButton(i - 1).Left + arrButton(i - 1).Width + 10)
        Next
        ' ToolBar is set back to a fixed 150 pixels each time the layout is redone.
        ToolBar.Height = 150
    End Sub

    ''' <summary>
    ''' Works as an accordion. Clicking a menu button opens its panel below it and pushes the later
    ''' buttons down, while clicking the button of an already open panel just closes it. Buttons are
    ''' matched by Text, so the menu captions must be distinct.
    ''' </summary>
    Private Sub btnMenu_click(ByVal sender As Object, ByVal e As EventArgs)
        Dim rclick As Button = CType(sender, Button)
        For Each ctrl In Properties.Controls
            ' Every control in Properties except one named tooltip gets the menu fore color; the
            ' controls are late bound here.
            If ctrl.name <> "tooltip" Then ctrl.foreColor = _appSettings.MenuForeColor
            If TypeOf ctrl Is Button And rclick.Text = ctrl.Text Then
                ' Restores the default stacking (Top 10, 50, 90, ...) and records the index of the
                ' clicked button before any panel is shown.
                Dim j As Integer = 0
                For i As Integer = 0 To btnMenu.Length - 1
                    btnMenu(i).Height = HEIGHT_BUTTON
                    btnMenu(i).Top = 10 + i * btnMenu(i).Height + j
                    j += 10
                    If btnMenu(i).Text = rclick.Text Then menuSel = i
                Next
                ' A second click on the same button only hides its panel and leaves the buttons in
                ' their default stacking.
                If panMenu(menuSel).Visible Then
                    panMenu(menuSel).Visible = False
                    Exit Sub
                End If
                For i As Integer = 0 To btnMenu.Length - 1
                    panMenu(i).Visible = False
                Next
                panMenu(menuSel).Visible = True
                panMenu(menuSel).Top = rclick.Bottom + 2
                ' Example: opening panel 2 puts it at 122 (button bottom 120 + 2) with its bottom
                ' at 722, so button 3 moves to 723 and button 4 to 763.
                For i As Integer = menuSel + 1 To btnMenu.Length - 1
                    ' The first button after the open panel sits 1 pixel below it; the rest keep
                    ' 10 pixels from the previous button.
                    If i = menuSel + 1 Then
                        btnMenu(i).Top = panMenu(menuSel).Bottom + 1
                    Else

                        btnMenu(i).Top = btnMenu(i - 1).Bottom + 10
                    End If
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' True while any edge of a drawn object is being resized.
    ''' </summary>
    Public Function IsInResize() As Boolean
        Return nResizeLeft Or nResizeRight Or nResizeDown Or nResizeUp
    End Function
    ''' <summary>
    ''' Also restores the default cursor; the tool click handler calls this for every tool except
    ''' COPY and DELETE.
    ''' </summary>
    Public Sub ResetResize()
        Me.Cursor = Cursors.Default
        nResizeLeft = False
        nResizeRight = False
        nResizeDown = False
        nResizeUp = False
    End Sub
    ''' <summary>
    ''' Hovering swaps a menu button's colors to show it inverted, and leaving restores them; both
    ''' skip buttons in the selected color pair.
    ''' </summary>
    Private Sub HandleDynamicButtonMouseHover(ByVal sender As Object, _
                                              ByVal e As EventArgs)
        Dim btnSender As Button = CType(sender, Button)
        If btnSender.ForeColor = foreColorSel And btnSender.BackColor = bkColorSel Then Exit Sub
        btnSender.BackColor = _appSettings.MenuForeColor
        btnSender.ForeColor = _appSettings.MenuBackColor
    End Sub

    Private Sub HandleDynamicButtonMouseLeave(ByVal sender As Object, _
                                              ByVal e As EventArgs)
        Dim btnSender As Button = CType(sender, Button)
        If btnSender.ForeColor = foreColorSel And btnSender.BackColor = bkColorSel Then Exit Sub
        btnSender.BackColor = _appSettings.MenuBackColor
        btnSender.ForeColor = _appSettings.MenuForeColor
    End Sub
    ''' <summary>
    ''' Hides Design and every section panel and clears the highlight on all tabs, then shows the
    ''' clicked one. A Name of Tab0 (parsed from the fourth character on) means the Design surface
    ''' and its toolbar; any other tab shows the panel at the tab's TabIndex.
    ''' </summary>
    Private Sub tabsButton_click(ByVal sender As Object, ByVal e As EventArgs)

        Dim rclick As CTab = CType(sender, CTab)
        Design.Visible = False
        tabsButton(0).SetSelected(False)
        ' Covers tabs 1 to 4; tab 0 is handled by the lines above.
        For i As Integer = 1 To tabsPanel.Length - 2
            tabsPanel(i).Visible = False
            tabsButton(i).SetSelected(False)
            tabsButton(i).updateTab(Design.BackColor, _
                                    _appSettings.MenuBackColor, _
                                    _appSettings.ApplicationFont)
        Next
        rclick.SetSelected(True)
        panelToolBarDesign.Visible = False
        If CInt(Mid(rclick.Name, 4)) = 0 Then
            Design.Visible = True
            panelToolBarDesign.Visible = True
            tabsButton(rclick.TabIndex).updateTab(Design.BackColor, _
                                                  _appSettings.MenuBackColor, _
                                                  _appSettings.ApplicationFont)

            Design.BringToFront()
        Else
            tabsPanel(rclick.TabIndex).Visible = True
            tabsButton(rclick.TabIndex).updateTab(Design.BackColor, _
                                                  _appSettings.MenuBackColor, _
                                                  _appSettings.ApplicationFont)
        End If
        ' Opening the print tab while objects exist deselects them all and redraws, then clears
        ' the browser view with about:blank before loading the drawing's bitmap into the PDF
        ' section.
        If rclick.TabIndex = 1 AndAlso objDesigner.lstDrawObject.Count > 0 Then
            objDesigner.deselectAll()
            objDesigner.Draw()
            stmPdf.acrobat.Navigate("about:blank")
            stmPdf.Load(objDesigner.getBitmap())
        End If
        If rclick.TabIndex = 5 AndAlso objDesigner.lstSelDrawObject.Count > 0 Then

            oGl.Init(objDesigner.lstSelDrawObject.Item(0).bitmap)
        End If
    End Sub

    ''' <summary>
    ''' Highlights only the SELECTION toolbar button, matching buttons by TabIndex.
    ''' </summary>
    Public Sub setButtonSelectionSelected()
        For Each ctrl In panelToolBarDesign.Controls
            If TypeOf ctrl Is CDButton Then
                If ctrl.TabIndex = SELECTION Then
                    ctrl.setSelected(True)
                Else
                    ctrl.setSelected(False)
                End If
            End If
        Next
    End Sub
    Private Sub HandleDynamicButtonClick(ByVal sender As System.Object, ByVal e As EventArgs)
        Me.Cursor = Cursors.Arrow
        ' Clears the highlight of every tool button before the clicked one is handled.
        For Each ctrl In panelToolBarDesign.Controls
            If TypeOf ctrl Is CDButton Then ctrl.setSelected(False)
        Next
        Dim rclick As CDButton = CType(sender, CDButton)

        For Each ctrl In panelToolBarDesign.Controls
            If TypeOf ctrl Is CDButton Then
                ctrl.setSelected(False)

                If rclick.TabIndex = ctrl.TabIndex Then

                    ' The zoom buttons act immediately and return, so nMode, the selection and any
                    ' curve in progress are left as they were.
                    If ctrl.TabIndex = ZOOM_M Then
                        objDesigner.ZoomM()
                        Exit Sub
                    End If
                    If ctrl.TabIndex = ZOOM_P Then
                        objDesigner.ZoomP()
                        Exit Sub
                    End If
                End If
            End If
        Next

        If TypeOf rclick Is CDButton Then
            ' Any curve still being drawn is finished before the tool changes.
            objDesigner.FinalizeCurveDraw()
            rclick.SetSelected(True)
            ' COPY and DELETE act on the current selection, so only they keep it; every other tool
            ' clears the selection and any resize in progress.
            If Not rclick.TabIndex = COPY And Not rclick.TabIndex = DELETE Then
                objDesigner.deselectAll()
                ResetResize()
            End If
            ' nMode takes the button's TabIndex, which equals the matching constant.
            nMode = rclick.TabIndex
            Select Case rclick.TabIndex
                ' These tools stay highlighted and need no immediate action.
                Case FILL, Principal.BULLONE, Principal.SELECTION, Principal.LABEL, Principal.ZOOM_M, Principal.ZOOM_P
                ' CLEAR, DELETE and PASTE act once and drop their highlight, while COPY stays
                ' highlighted.
                Case CLEAR
                    rclick.SetSelected(False)
                    objDesigner.Update()
                Case DELETE
                    rclick.SetSelected(False)
                    objDesigner.Draw()
                Case COPY
                    objDesigner.CopySelectedObject()
                Case PASTE
                    objDesigner.PasteCopiedObject()
                    rclick.SetSelected(False)
                ' A cancelled dialog sets nMode to NONE. A picture that loads stays in imageBitmap
                ' while nMode remains IIMAGE.
                Case IIMAGE
                    Dim openFileDialog1 As New OpenFileDialog
                    openFileDialog1.Title = "Open File Dialog" ' Title of the Dialog
                    openFileDialog1.InitialDirectory = "c:"
                    openFileDialog1.Filter = "Jpeg files (*.jpg)|*.jpg|All files (*.*)|*.*"
                    openFileDialog1.FilterIndex = 2
                    openFileDialog1.RestoreDirectory = True
                    If openFileDialog1.ShowDialog() = DialogResult.OK Then
                        Dim selectedFilePath = openFileDialog1.FileName
                        ' A file that is not a picture is treated as a cancelled choice.
                        Try
                            imageBitmap = New System.Drawing.Bitmap(selectedFilePath)
                            objDesigner.Update()
                        Catch ex As ArgumentException
                            nMode = NONE
                        End Try
                    Else
                        nMode = NONE
                    End If
                    rclick.SetSelected(False)

                ' The button stays highlighted only while the grid is on.
                Case GRID
                    bGrid = Not bGrid
                    If Not bGrid Then
                        rclick.SetSelected(False)
                    End If
                    objDesigner.Draw()

                ' Starts a new curve with an empty point list.
                Case CURVE
                    objDesigner.lstCurveDrawObject.Clear()
                    objDesigner.bFinalizeDrawCurve = False
                ' Close runs the form's closing events, then End stops the process.
                Case EXIT_APP
                    Me.Close()
                    End
            End Select

        End If
    End Sub
    ''' <summary>
    ''' Brings colors and fonts in line with the settings. Each group is compared first and
    ''' rewritten only when it differs. On Error Resume Next makes any failing statement be skipped,
    ''' so the rest of the method still runs.
    ''' </summary>
    Public Sub UpdateColors()
        On Error Resume Next
        If Not bActivated Or Me.WindowState = FormWindowState.Minimized Then
            Exit Sub
        End If
        ' tabsButton(2)._backColor records the last menu back color applied, so a change in the
        ' settings triggers the tab repaint.
        If Design.BackColor <> _designSettings.DesignBackColor Or _
           Design.ForeColor <> _designSettings.DesignForeColor Or _
           tabsButton(2)._backColor <> _appSettings.MenuBackColor Then

            Design.BackColor = _designSettings.DesignBackColor
            Design.ForeColor = _designSettings.DesignForeColor
            For i As Integer = 0 To tabsButton.Length - 2
                tabsButton(i).updateTab(Design.BackColor, _
                                       _appSettings.MenuBackColor, _
                                       _appSettings.ApplicationFont)
            Next
            ' Tab 1 is then repainted with the fixed gray RGB 224,224,224.
            tabsButton(1).updateTab(Color.FromArgb(224, 224, 224), _
                                       _appSettings.MenuBackColor, _
                                       _appSettings.ApplicationFont)
            tabsButton(2)._backColor = _appSettings.MenuBackColor
        End If
        If PanelToolBar.BackColor <> _appSettings.ApplicationBackColor Or _
            PanelToolBar.ForeColor <> _appSettings.ApplicationForeColor Or _
            Properties.BackColor <> _appSettings.ApplicationBackColor Or _
            Properties.ForeColor <> _appSettings.ApplicationForeColor Then
            PanelToolBar.BackColor = _appSettings.ApplicationBackColor
            PanelToolBar.ForeColor = _appSettings.ApplicationForeColor
            Properties.BackColor = _appSettings.ApplicationBackColor
            Properties.ForeColor = _appSettings.ApplicationForeColor
        End If


        ' A change of font name or size lays the toolbar out again with the new font.
        If arrButton(0) IsNot Nothing Then  'Sono create tutte le Button di toolbar
            If arrButton(0).Font.Name <> _appSettings.ApplicationFont.Name Or _
                arrButton(0).Font.Size <> _appSettings.ApplicationFont.Size Then
                ReOrder()
                draw()
            End If

            ' A menu color change recolors the icons of every tool button.
            If arrButton(0).BackColor <> _appSettings.MenuBackColor Or _
            arrButton(0).ForeColor <> _appSettings.MenuForeColor Then
                For Each ctrl In panelToolBarDesign.Controls
                    If TypeOf ctrl Is CDButton Then
                        ctrl.updateIconsColor(_appSettings.MenuBackColor, _
                                              _appSettings.MenuForeColor)
                    End If
                Next
            End If

        End If

        dmenu.UpdateColors(_appSettings.MenuBackColor, _
                           _appSettings.MenuForeColor)

        ' The text editor is hidden unless the LABEL tool is active. While it is shown, its colors
        ' follow the design colors and the form's back color is set to match.
        If nMode <> LABEL Then
            objDesigner.editText.Visible = False
        Else
            If objDesigner.editText.Visible Then
                If objDesigner.editText.ForeColor <> _designSettings.DesignForeColor Or _
                         objDesigner.editText.BackColor <> _designSettings.DesignBackColor Or _
                            Me.BackColor <> objDesigner.editText.BackColor Then
                    objDesigner.editText.ForeColor = _designSettings.DesignForeColor
                    objDesigner.editText.BackColor = _designSettings.DesignBackColor
                    Me.BackColor = objDesigner.editText.BackColor
                End If
                draw()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the highlight of every control directly in ToolBar and then highlights the toolbar
    ''' button again only when the mode is LABEL. Every other mode leaves nothing highlighted, and
    ''' NONE takes the Case Else exit.
    ''' </summary>
    Public Sub draw()
        Dim ctrl As Object
        If Not bActivated Then Exit Sub
        For Each ctrl In ToolBar.Controls
            ctrl.SetSelected(False)
        Next
        Select Case nMode
            Case CLEAR, LINE, LINEARROW, LINEARROWSE, PEN, RECTANGLE, Principal.CUBO
            Case ELLIPSE, CURVE, BULLONE, FILL, SELECTION, COPY, PASTE, DELETE
            Case IIMAGE
            Case LABEL
                arrButton(nMode).SetSelected(True)
            Case Else
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' Every Design event handler returns while objDesigner is Nothing, that is, before
    ''' Principal_Load has created it.
    ''' </summary>
    Private Sub Design_MouseDown(ByVal sender As Object, _
                                 ByVal e As System.Windows.Forms.MouseEventArgs) _
                                 Handles Design.MouseDown
        If objDesigner Is Nothing Then Exit Sub
        ' Any open drop-down menu is closed before the click reaches the Designer.
        dmenu.MenuLeave()
        objDesigner.MouseDown(sender, e)

        ' Design takes focus so its key handlers receive keys, unless the text editor is open, in
        ' which case typing still reaches the editor.
        If Not objDesigner.editText.Visible Then
            Design.Select()
        End If

    End Sub

    Private Sub Design_MouseMove(ByVal sender As Object, _
                                 ByVal e As System.Windows.Forms.MouseEventArgs) _
                                 Handles Design.MouseMove
        If objDesigner Is Nothing Then Exit Sub
        objDesigner.MouseMove(sender, e)
    End Sub

    Private Sub Design_MouseUp(ByVal sender As Object, _
                               ByVal e As System.Windows.Forms.MouseEventArgs) _
                               Handles Design.MouseUp
        If objDesigner Is Nothing Then Exit Sub
        objDesigner.MouseUp(sender, e)
    End Sub
    Private Sub Design_KeyDown(ByVal sender As Object, _
                           ByVal e As System.Windows.Forms.KeyEventArgs) _
                           Handles Design.KeyDown
        If objDesigner Is Nothing Then Exit Sub
        objDesigner.KeyDown(sender, e)


        ' Each key press is followed by a full redraw.
        objDesigner.Draw()
    End Sub

    Private Sub Design_KeyUp(ByVal sender As Object, _
                       ByVal e As System.Windows.Forms.KeyEventArgs) _
                       Handles Design.KeyUp
        If objDesigner Is Nothing Then Exit Sub
        objDesigner.KeyUp(sender, e)
    End Sub

    Private Sub Properties_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Properties.MouseEnter
        Properties.Cursor = Cursors.Arrow
    End Sub

    Private Sub PanelToolBar_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PanelToolBar.MouseEnter
        PanelToolBar.Cursor = Cursors.Arrow
    End Sub



    Private Sub Design_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Design.Paint
        If objDesigner Is Nothing Then Exit Sub
        ' The whole drawing is redrawn by the Designer on every paint.
        objDesigner.Draw()

    End Sub

    Private Sub Design_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Design.Leave
        If objDesigner Is Nothing Then Exit Sub
        ' Leaving Design while the text editor is open closes the editor and drops the LABEL mode.
        If objDesigner.editText.Visible Then
            objDesigner.editText.Visible = False
            nMode = NONE
        End If
    End Sub

    Private Sub Design_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles Design.Scroll
        If objDesigner Is Nothing Then Exit Sub
        ' Each scroll redraws the drawing.
        objDesigner.Draw()
    End Sub

    Private Sub Design_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Design.MouseDoubleClick
        If objDesigner Is Nothing Then Exit Sub
        ' A double click clears the selection and redraws.
        objDesigner.deselectAll()
        objDesigner.Draw()
    End Sub

    Private Sub Design_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles Design.PreviewKeyDown

    End Sub

    Private Sub Properties_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Properties.Paint


    End Sub

    Private Sub Properties_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles Properties.MouseHover

    End Sub

    Private Sub GlControl1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub PanelMenu_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PanelMenu.Paint

    End Sub

    Private Sub PanelToolBar_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PanelToolBar.Paint

    End Sub

    Private Sub ToolBar_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles ToolBar.Paint

    End Sub

    Private Sub Principal_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        If Not appLogo Is Nothing Then appLogo.Invalidate()
    End Sub

    Private Sub Design_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Design.MouseLeave

    End Sub

    Private Sub Design_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Design.MouseEnter

    End Sub

    ''' <summary>
    ''' Hands this form to the design settings each time the window is activated.
    ''' </summary>
    Private Sub Principal_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        _designSettings.setPrincipal(Me)
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
 
End Class
