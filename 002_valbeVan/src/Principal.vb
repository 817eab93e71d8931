''' <summary>
''' Builds and runs the main drawing window. On load it reads the application and design settings,
''' then creates the page tabs, the fold-out side menu with its property grids and libraries, and
''' the row of tool buttons, where each button's position in caption matches a mode constant. A tool
''' click stores that constant in nMode and runs any one-shot action. Mouse, key, paint and scroll
''' events on DrawPan are forwarded to the ValbeVan object, which does the drawing. UpdateColors
''' reapplies the settings after they change, and ReOrder and draw only act once bActivated is set
''' at the end of loading.
''' </summary>
Public Class Principal

    ''' <summary>
    ''' Receives every canvas event once it exists. It is created in Principal_Load, so each DrawPan
    ''' handler checks it for Nothing before forwarding.
    ''' </summary>
    Public objValbeVan As ValbeVan
    Public libraryImage As Library
    Public hhelp As Help
    Private logo As Logo
    ''' <summary>
    ''' The six side-menu buttons and their fold-out panels share indexes 0 to 5, one for each entry
    ''' of strMenu.
    ''' </summary>
    Private btnMenu(5) As Button
    Private panMenu(5) As Panel
    ''' <summary>
    ''' Only slots 0 and 1 are filled, holding the grids for application settings and design
    ''' settings.
    ''' </summary>
    Private propertyMenu(3) As PPropertyGrid
    Private propertyGridButtonSave(3) As Panel
    Private propertyGridButtonCancel(3) As Panel
    Private toolTipText As New Label()
    Private libraryLed As Panel
    Private librarySwitch As Panel
    ''' <summary>
    ''' Index of the side-menu button last clicked. btnMenu_click uses it to choose which panel to
    ''' show and which buttons to push down.
    ''' </summary>
    Private menuSel As Integer = 0
    Private fileNotFound As Boolean
    Private Const PLEFT = 40
    Public Shared HEIGHT_PROP As Integer
    Public Shared WIDTH_PROP As Integer = 250
    ''' <summary>
    ''' Set at the end of Principal_Load. Until then ReOrder, draw and UpdateColors return without
    ''' doing anything.
    ''' </summary>
    Private bActivated As Boolean = False
    Public bCopy As Boolean
    Public bPaste As Boolean
    ''' <summary>
    ''' The names Designer's canvas code reads for DrawPan and bPaste.
    ''' </summary>
    Friend ReadOnly Property Design() As Panel
        Get
            Return DrawPan
        End Get
    End Property
    Public Property bIncolla() As Boolean
        Get
            Return bPaste
        End Get
        Set(ByVal value As Boolean)
            bPaste = value
        End Set
    End Property
    ''' <summary>
    ''' First holds the tab captions, then is overwritten with the tool captions. ReOrder loops over
    ''' it and so relies on the tool captions being the ones stored.
    ''' </summary>
    Public arrCaption(2) As String
    Public arrpCaption(2) As String
    Public Shared xmlAppSetting As String = "AppSetting.xml"
    Public Shared xmlDesignSetting As String = "DesignSetting.xml"
    Public _appSettings As New AppSettings()
    Public _designSettings As New DesignSettings()
    Public _objSettings As New ObjSetting()
    Public objSetting As Settings
    Private libraryIcons As Library
    Private Const HEIGHT_BUTTON As Integer = 30
    Public strMenu As String = "Option Menu|Option draw| Grafics | Icons | Help |Support "
    Public caption As String = "Clear|Line| Line with arrow | Line double arrow |Pen | Rectangle| Cube | Eclipse|curves| bolt |Fill|Select|Copy|Paste|Cancel|Image|Text|Grid|Zoom - |Zoom +| Exit"

    Public strTabs As String = "Draw|Print|Tab 1|Tab 2| Tab 3"

    Public tabsPanel(5) As Panel
    Public tabsButton(5) As CTab
    ''' <summary>
    ''' Has 22 slots for the 21 tool captions. Index and TabIndex equal the mode constant, so slot
    ''' 21 stays Nothing.
    ''' </summary>
    Public arrButton(CANCEL - 1) As CDButton
    Public dmenu As Menu
    Private btn As CDButton
    Private panelToolBarDesign As Panel
    Public imageBitmap As Bitmap
    ''' <summary>
    ''' Holds the active tool as one of the constants below, or NONE once an image load is abandoned
    ''' or text editing ends.
    ''' </summary>
    Public nMode As Integer
    ''' <summary>
    ''' These values double as indexes into caption and arrButton. For example, the caption "Cancel"
    ''' sits at index 14 and so carries DELETE.
    ''' </summary>
    Public Const CLEAR = 0
    Public Const LINE = 1
    Public Const LINEARROW = 2
    Public Const LINEARROWSE = 3
    Public Const PEN = 4
    Public Const RECTANGLE = 5
    Public Const CUBE = 6
    Public Const ELLIPSE = 7
    Public Const CURVE = 8
    Public Const BOLT = 9
    Public Const FILL = 10
    Public Const SELECTION = 11
    Public Const COPY = 12
    Public Const PASTE = 13
    Public Const DELETE = 14
    Public Const IIMAGE = 15
    Public Const LABEL = 16
    Public Const GRID = 17
    Public Const ZOOM_M = 18
    Public Const ZOOM_P = 19
    Public Const EXIT_APP = 20
    Public Const OK = 21
    Public Const CANCEL = 22
    Public Const NONE = -1
    ''' <summary>
    ''' A button showing this fore/back pair counts as selected, and the hover handlers leave its
    ''' colors alone.
    ''' </summary>
    Private bkColorSel As Color = Color.Red
    Private foreColorSel As Color = Color.Black
    ''' <summary>
    ''' Loaded from a file path relative to the current directory when the form is constructed.
    ''' </summary>
    Private cursorFill As New Cursor("bucket.cur")
    Public bGrid As Boolean = False


    ' PDF print
    Public stmPdf As pdfDraw.PrintPdf
    Public HscrollX As Integer
    Public VscrollY As Integer


    ' style
    Public Const SOLID_STYLE = "______________________"
    Public Const DASH_STYLE = "----------------------"
    Public Const DOT_STYLE = "......................"
    Public Const DASDOT_STYLE = "-.-.-.-.-.-.-.-.-.-.-."

    ' resize
    Public nResizeLeft As Boolean = False
    Public nResizeRight As Boolean = False
    Public nResizeUp As Boolean = False
    Public nResizeDown As Boolean = False
    Public colorResizeCursor As Color = Color.Black
    Public colorMenuCursor As Color = Color.Black

    Private Sub Principal_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        _appSettings = New AppSettings()
        _appSettings.Load()
        _designSettings = New DesignSettings()
        _designSettings.Load()
        ' ValbeVan gets this form before the settings object is built, and the two settings
        ' objects are loaded first.
        objValbeVan = New ValbeVan(Me)
        objSetting = New Settings(_appSettings, xmlAppSetting, _designSettings, xmlDesignSetting)
        PropertiesPan.BackColor = ToolBar.BackColor
        ' Five tab captions give tabs 0 to 4. Tab 0 reuses DrawPan, and each later tab gets its
        ' own panel.
        arrCaption = strTabs.Split(CChar("|"))
        For i As Integer = 0 To arrCaption.Length - 1
            tabsButton(i) = New CTab()
            ' Tab width is ten pixels per caption character, so "Draw" is 40 wide and "Tab 1" is
            ' 50.
            tabsButton(i).setProperties(arrCaption(i), _designSettings.DesignBackColor, _appSettings.MenuForeColor, _appSettings.ApplicationFont, Len(arrCaption(i)) * 10, 80)
            tabsButton(i).Name = "Tab" & i
            tabsButton(i).Left = ToolBarPan.Left
            If (i > 0) Then
                ' Each tab overlaps the previous one by two pixels, and all of them sit on the
                ' bottom edge of ToolBarPan.
                tabsButton(i).Left = tabsButton(i - 1).Left + tabsButton(i - 1).Width - 2
            End If
            tabsButton(i).Top = ToolBarPan.Bottom - tabsButton(i).Height
            tabsButton(i).Dock = DockStyle.None
            tabsButton(i).Visible = True
            tabsButton(i).Cursor = Cursors.Hand
            tabsButton(i).BringToFront()
            AddHandler tabsButton(i).Click, AddressOf tabsButton_click
            ToolBarPan.Controls.Add(tabsButton(i))

            If (i > 0) Then
                tabsPanel(i) = New Panel()
                tabsPanel(i).Left = DrawPan.Left
                tabsPanel(i).Top = DrawPan.Top
                tabsPanel(i).Width = DrawPan.Width
                tabsPanel(i).Height = DrawPan.Height
                tabsPanel(i).Dock = DrawPan.Dock

                tabsButton(i).SetSelected(False)

                ' Each hidden page gets a slightly different gray, from 225 for tab 1 up to 228
                ' for tab 4.
                tabsPanel(i).BackColor = Color.FromArgb(224 + i, 224 + i, 224 + i)
                tabsButton(i).updateTab(tabsPanel(i).BackColor, _appSettings.MenuBackColor, _appSettings.ApplicationFont)
                tabsPanel(i).Visible = False
                If (i = 1) Then
                    ' Only the first extra page hosts the PDF print controls, and tabsButton_click
                    ' fills it when tab 1 is opened.
                    stmPdf = New pdfDraw.PrintPdf(tabsPanel(i))
                    stmPdf.CreatePDFControls()
                End If
                Me.Controls.Add(tabsPanel(i))
            End If
        Next
        tabsButton(0).SetSelected(True)
        panelToolBarDesign = New Panel()
        panelToolBarDesign.Left = ToolBarPan.Left
        panelToolBarDesign.Width = ToolBarPan.Width
        panelToolBarDesign.Height = 50
        'Insert menu
        arrpCaption = strMenu.Split(CChar("|"))
        Dim ytop As Integer
        ytop = 0
        For i As Integer = 0 To btnMenu.Length - 1
            btnMenu(i) = New Button()
            btnMenu(i).Text = arrpCaption(i)
            ' Every menu button is 80 pixels narrower than the properties panel and starts 25
            ' pixels in. Its fold-out panel copies this width and left edge.
            btnMenu(i).Width = PropertiesPan.Width - 80
            btnMenu(i).Left = 25
            btnMenu(i).Height = HEIGHT_BUTTON
            ' The buttons sit at 10, 50, 90 and so on, 40 pixels apart.
            btnMenu(i).Top = 10 + i * btnMenu(i).Height + ytop
            ytop = ytop + 10
            btnMenu(i).BackColor = _appSettings.MenuBackColor
            btnMenu(i).ForeColor = _appSettings.MenuForeColor
            btnMenu(i).FlatStyle = FlatStyle.Flat
            btnMenu(i).Cursor = Cursors.Hand
            btnMenu(i).Visible = True
            PropertiesPan.Controls.Add(btnMenu(i))
            AddHandler btnMenu(i).Click, AddressOf btnMenu_click
            AddHandler Me.btnMenu(i).MouseHover, AddressOf HandleDynamicButtonMouseHover
            AddHandler Me.btnMenu(i).MouseLeave, AddressOf HandleDynamicButtonMouseLeave

            panMenu(i) = New Panel()
            panMenu(i).Width = btnMenu(i).Width
            panMenu(i).Top = btnMenu(i).Bottom + 2
            panMenu(i).Left = btnMenu(i).Left
            panMenu(i).Height = 600
            panMenu(i).Visible = False
            panMenu(i).BackColor = Color.White
            panMenu(i).TabIndex = i
            ' Panels 0 and 1 are handed to property grids built over the two settings files.
            ' Panels 2 and up are added to PropertiesPan directly, to be filled by the libraries
            ' and help below.
            If (i = 0) Then
                propertyMenu(i) = New PPropertyGrid(objValbeVan, panMenu(i), _appSettings, xmlAppSetting)
                propertyMenu(i).Create(PropertiesPan)
            End If
            If (i = 1) Then
                propertyMenu(i) = New PPropertyGrid(objValbeVan, panMenu(i), _designSettings, xmlDesignSetting)
                propertyMenu(i).Create(PropertiesPan)
            End If
            If (i > 1) Then
                PropertiesPan.Controls.Add(panMenu(i))
            End If

            btnMenu(i).Invalidate()
        Next
        PropertiesPan.Invalidate()


        ' Splitting caption gives 21 tools, so button i gets TabIndex i, which equals its mode
        ' constant.
        arrCaption = caption.Split(CChar("|"))
        For i As Integer = 0 To arrCaption.Length - 1
            arrButton(i) = New CDButton
            arrButton(i).Top = 10
            arrButton(i).Name = "BT" & i
            arrButton(i).Text = arrCaption(i)
            arrButton(i).TabIndex = i
            ' The width is the form width divided by 25, the 22 slots plus 3. A 1000-pixel form
            ' gives 40-pixel buttons, each followed by a 10-pixel gap.
            arrButton(i).Width = Me.Width / (arrButton.Length + 3)
            arrButton(i).Height = HEIGHT_BUTTON
            arrButton(i).Font = New Font(_appSettings.ApplicationFont.Name, _appSettings.ApplicationFont.Size)
            arrButton(i).setProperties(arrCaption(i), _appSettings.MenuBackColor, _appSettings.MenuForeColor, 32, 32)

            arrButton(i).Invalidate()
            If (i = 0) Then
                arrButton(i).Left = 10
            Else
                arrButton(i).Left = arrButton(i - 1).Left + arrButton(i - 1).Width + 10
            End If
            AddHandler arrButton(i).Click, AddressOf HandleDynamicButtonClick
            panelToolBarDesign.Controls.Add(arrButton(i))

        Next
        ToolBarPan.Controls.Add(panelToolBarDesign)
        DrawPan.AutoScroll = True
        ' The scrollable area is twice the panel's starting size, so an 800 by 600 canvas scrolls
        ' over 1600 by 1200.
        DrawPan.AutoScrollMinSize = New Size(DrawPan.Size.Width * 2, DrawPan.Size.Height * 2)
        dmenu = New Menu(_appSettings.MenuBackColor, _appSettings.MenuForeColor, objValbeVan)
        dmenu.CreateMenu(MenuPan, 0, 0)
        ToolBar.Height = 150
        ' bActivated is still False here, so ReOrder and draw return without work. The buttons
        ' keep the layout from the loop above.
        ReOrder()
        draw()
        bActivated = True
        Me.WindowState = FormWindowState.Maximized
        libraryImage = New Library()
        ' The graphics folder fills the third menu panel and the icons folder fills the fourth,
        ' both under the current directory.
        libraryImage.Load(Me, panMenu(2), IO.Path.Combine(FileSystem.CurDir, "graphics"))
        libraryIcons = New Library()
        libraryImage.Load(Me, panMenu(3), IO.Path.Combine(FileSystem.CurDir, "icons"))
        ' This is the first call made after activation, so it applies the design and application
        ' colors to the panels, tabs and tool buttons.
        UpdateColors()

        hhelp = New Help()
        hhelp.Load(Me, panMenu(4))

        logo = New Logo()
        logo.Left = 0
        logo.Dock = DockStyle.Right
        logo.Top = 20
        logo.Width = 37
        logo.Height = 124
        logo.Visible = True
        logo.BackColor = _appSettings.ApplicationBackColor
        logo.Invalidate()
        PropertiesPan.Controls.Add(logo)
    End Sub
    ''' <summary>
    ''' Rebuilds the tool-button row with the current application font and form width, using the
    ''' same spacing as Principal_Load. UpdateColors calls it when the font setting has changed.
    ''' </summary>
    Private Sub ReOrder()
        If bActivated Then
            For i = 0 To arrCaption.Length - 1
                ' After a reorder the tool buttons sit at 10, as when they were first created,
                ' with the application font.
                arrButton(i).Top = 10
                arrButton(i).Font = New Font(_appSettings.ApplicationFont.Name, _appSettings.ApplicationFont.Size)
                arrButton(i).Width = Me.Width / (arrButton.Length + 3)
                arrButton(i).Height = HEIGHT_BUTTON
                arrButton(i).Left = If(i = 0, 10, arrButton(i - 1).Left + arrButton(i - 1).Width + 10)
            Next
            ToolBar.Height = 150
        End If

    End Sub

    ''' <summary>
    ''' Works as an accordion. Clicking an open entry closes it. Clicking another entry closes all
    ''' panels, opens the chosen one under its button and moves the later buttons below that panel.
    ''' </summary>
    Private Sub btnMenu_click(sender As Object, e As System.EventArgs)
        Dim btn As Button = sender
        For Each ctrl As Object In PropertiesPan.Controls
            ' Every control except the one named "tooltip" gets the menu fore color back, which
            ' clears any highlight.
            If (ctrl.name <> "tooltip") Then
                ctrl.foreColor = _appSettings.MenuForeColor
            End If

            If ((TypeOf ctrl Is Button) And btn.Text = ctrl.Text) Then
                Dim i As Integer
                i = 0
                ' First returns every button to its collapsed position (10, 50, 90 and so on),
                ' then records which index was clicked.
                For j = 0 To btnMenu.Length - 1
                    btnMenu(j).Height = HEIGHT_BUTTON
                    btnMenu(j).Top = 10 + j * btnMenu(j).Height + i
                    i = i + 10
                    If btnMenu(j).Text = btn.Text Then
                        menuSel = j
                    End If
                Next
                If panMenu(menuSel).Visible Then 'This guy means has been already showed
                    panMenu(menuSel).Visible = False
                    ' The buttons were already put back in place above, so closing the panel needs
                    ' no further layout.
                    Exit Sub
                Else
                    'Hide all panel button, then show the selectios one
                    For j = 0 To btnMenu.Length - 1
                        panMenu(j).Visible = False
                    Next
                    panMenu(menuSel).Visible = True
                    panMenu(menuSel).Top = btn.Bottom + 2
                    'Move down children buttons
                    For j = menuSel + 1 To btnMenu.Length - 1
                        If j = menuSel + 1 Then
                            btnMenu(j).Top = panMenu(menuSel).Bottom + 1
                        Else
                            btnMenu(j).Top = btnMenu(j - 1).Bottom + 10
                        End If
                    Next
                End If
            End If
        Next
    End Sub

    Public Function IsInResize() As Boolean
        Return nResizeLeft Or nResizeRight Or nResizeDown Or nResizeUp
    End Function
    Public Sub ResetResize()
        Me.Cursor = Cursors.Default
        nResizeLeft = False
        nResizeRight = False
        nResizeDown = False
        nResizeUp = False
    End Sub

    ''' <summary>
    ''' Swaps the menu back and fore colors while hovering. MouseLeave swaps them back, so both must
    ''' use the same condition to keep a button from being left inverted.
    ''' </summary>
    Private Sub HandleDynamicButtonMouseHover(ByVal sender As Object, ByVal e As EventArgs)
        Dim btn As Button = CType(sender, Button)
        If Not ((btn.ForeColor = foreColorSel) And (btn.BackColor = bkColorSel)) Then
            btn.BackColor = _appSettings.MenuForeColor
            btn.ForeColor = _appSettings.MenuBackColor
        End If
    End Sub

    Private Sub HandleDynamicButtonMouseLeave(ByVal sender As Object, ByVal e As EventArgs)
        Dim btn As Button = CType(sender, Button)
        If Not ((btn.ForeColor = foreColorSel) And (btn.BackColor = bkColorSel)) Then
            btn.BackColor = _appSettings.MenuBackColor
            btn.ForeColor = _appSettings.MenuForeColor
        End If
    End Sub

    ''' <summary>
    ''' Hides every page and unselects every tab, then shows the page for the clicked tab. Tab 0
    ''' also brings back the drawing toolbar, which is hidden for every other page.
    ''' </summary>
    Private Sub tabsButton_click(sender As Object, e As System.EventArgs)
        Dim ctab As CTab
        ctab = CType(sender, CTab)
        Dim i As Integer

        DrawPan.Visible = False ' hide design first tab
        tabsButton(0).SetSelected(False)
        For i = 1 To tabsPanel.Length - 2
            tabsPanel(i).Visible = False
            tabsButton(i).SetSelected(False)
            tabsButton(i).updateTab(DrawPan.BackColor, _appSettings.MenuBackColor, _appSettings.ApplicationFont)

        Next
        'hide all
        ctab.SetSelected(True)
        panelToolBarDesign.Visible = False

        ' The tab name is "Tab" followed by its index, so Mid from character 4 yields that index.
        If (CInt(Mid(ctab.Name, 4)) = 0) Then 'open first tab
            DrawPan.Visible = True
            panelToolBarDesign.Visible = True
            tabsButton(ctab.TabIndex).updateTab(DrawPan.BackColor, _appSettings.MenuBackColor, _appSettings.ApplicationFont)
            DrawPan.BringToFront()

        Else
            tabsPanel(ctab.TabIndex).Visible = True
            tabsButton(ctab.TabIndex).updateTab(DrawPan.BackColor, _appSettings.MenuBackColor, _appSettings.ApplicationFont)

        End If
        ' When the print page opens, the drawing is unselected and redrawn before getBitmap. This
        ' captures the drawing with nothing selected, and that image is loaded into the viewer
        ' after it is blanked.
        If (ctab.TabIndex = 1) Then
            If objValbeVan.lstDrawObject.Count > 0 Then
                objValbeVan.deselectAll()
                objValbeVan.Draw()
                stmPdf.acrobat.Navigate("about:blank")
                stmPdf.Load(objValbeVan.getBitmap)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Highlights only the Selection tool, matching buttons to modes by their TabIndex.
    ''' </summary>
    Public Sub setButtonSelectionSelected()
        For Each ctrl As Object In panelToolBarDesign.Controls
            If (TypeOf ctrl Is CDButton) Then
                If (ctrl.TabIndex = SELECTION) Then
                    ctrl.setSelected(True)
                Else
                    ctrl.setSelected(False)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Handles every tool button. Zoom tools act at once and return without changing nMode or
    ''' leaving a button highlighted. Every other tool becomes nMode, and the Select Case below runs
    ''' the one-shot actions.
    ''' </summary>
    Private Sub HandleDynamicButtonClick(ByVal sender As Object, ByVal e As EventArgs)

        Me.Cursor = Cursors.Arrow 'reset cursor

        For Each ctrl As Object In panelToolBarDesign.Controls

            If (TypeOf ctrl Is CDButton) Then
                ctrl.setSelected(False)
            End If
        Next
        Dim cbutton As CDButton = CType(sender, CDButton)

        For Each ctrl As Object In panelToolBarDesign.Controls
            If (TypeOf ctrl Is CDButton) Then
                ctrl.setSelected(False)
                If (cbutton.TabIndex = ctrl.TabIndex) Then
                    If ctrl.TabIndex = ZOOM_M Then
                        objValbeVan.ZoomM()
                        Return
                    End If
                    If ctrl.TabIndex = ZOOM_P Then
                        objValbeVan.ZoomP()
                        Return
                    End If
                End If
            End If


        Next

        If TypeOf (sender) Is CDButton Then 'menu
            objValbeVan.FinalizeCurveDraw()
            cbutton.SetSelected(True)

            ' Copy and Delete work on the current selection, so only the other tools clear the
            ' selection and any resize in progress.
            If Not (cbutton.TabIndex = COPY) And Not (cbutton.TabIndex = DELETE) Then
                objValbeVan.deselectAll()
                ResetResize()
            End If
            nMode = cbutton.TabIndex
            Select Case cbutton.TabIndex
                ' One-shot tools such as Clear, Delete and Paste drop their highlight at once.
                ' nMode still keeps their value.
                Case CLEAR
                    cbutton.SetSelected(False)
                    objValbeVan.Update()
                Case DELETE
                    cbutton.SetSelected(False)
                    objValbeVan.Draw()

                Case COPY
                    Me.objValbeVan.CopySelectedObject()
                Case PASTE
                    objValbeVan.PasteCopiedObject()
                    cbutton.SetSelected(False)
                Case IIMAGE
                    Dim nfile As New OpenFileDialog
                    Dim fname As String
                    nfile.Title = "Open File Dialog"
                    nfile.InitialDirectory = "c:"
                    nfile.Filter = "Jpeg files (*.jpg)|*.jpg|All files (*.*)|*.*"
                    ' Filter index 2 preselects "All files", because the filter list counts from
                    ' 1.
                    nfile.FilterIndex = 2
                    nfile.RestoreDirectory = True
                    If nfile.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        fname = nfile.FileName
                        ' A file that is not a picture is treated as a cancelled choice.
                        Try
                            imageBitmap = New Bitmap(fname)
                            objValbeVan.Update()
                        Catch ex As ArgumentException
                            nMode = NONE
                        End Try
                    Else
                        nMode = NONE
                    End If
                    cbutton.SetSelected(False)
                ' The Grid button stays highlighted only while the grid is on.
                Case GRID
                    bGrid = Not bGrid
                    If Not bGrid Then
                        cbutton.SetSelected(False)
                    End If
                    objValbeVan.Draw()
                ' Starting a curve empties the point list and marks the curve as unfinished. Later
                ' clicks then start a new curve, and FinalizeCurveDraw on the next tool click
                ' closes it.
                Case CURVE
                    objValbeVan.lstCurveDrawObject.Clear()

                    objValbeVan.bFinalizeDrawCurve = False
                Case EXIT_APP
                    ' Close alone does not end the program. End then stops the process straight
                    ' away.
                    Close()
                    End
            End Select
        Else ' Tab
            Return
        End If
    End Sub

    ''' <summary>
    ''' Compares each group of controls with the current settings and only updates groups that
    ''' differ. Any statement that fails is skipped, because errors resume at the next line.
    ''' </summary>
    Public Sub UpdateColors()
        On Error Resume Next
        If Not bActivated Or WindowState = FormWindowState.Minimized Then Exit Sub
        ' Tab 2's stored back color records the menu color last applied, so a menu-color change
        ' also triggers this block.
        If ((DrawPan.BackColor <> _designSettings.DesignBackColor) Or (DrawPan.ForeColor <> _designSettings.DesignForeColor) Or tabsButton(2)._backColor <> _appSettings.MenuBackColor) Then
            DrawPan.BackColor = _designSettings.DesignBackColor
            DrawPan.ForeColor = _designSettings.DesignForeColor
            For i = 0 To tabsButton.Length - 2
                tabsButton(i).updateTab(DrawPan.BackColor, _appSettings.MenuBackColor, _appSettings.ApplicationFont)
            Next
            ' The loop gives tab 1 the canvas color, so it is repainted afterwards in a fixed
            ' light gray close to its page.
            tabsButton(1).updateTab(Color.FromArgb(224, 224, 224), _appSettings.MenuBackColor, _appSettings.ApplicationFont)

            tabsButton(2)._backColor = _appSettings.MenuBackColor
        End If
        ' application
        If (ToolBarPan.BackColor <> _appSettings.ApplicationBackColor) Or (ToolBarPan.ForeColor <> _appSettings.ApplicationForeColor) Or
            (PropertiesPan.BackColor <> _appSettings.ApplicationBackColor) Or (PropertiesPan.ForeColor <> _appSettings.ApplicationForeColor) Then
            ToolBarPan.BackColor = _appSettings.ApplicationBackColor

            ToolBarPan.ForeColor = _appSettings.ApplicationForeColor
            PropertiesPan.BackColor = _appSettings.ApplicationBackColor
            PropertiesPan.ForeColor = _appSettings.ApplicationForeColor
        End If
        If (Not arrButton(0) Is Nothing) Then
            ' Only a change of font name or size rebuilds the tool row. A change of style alone is
            ' not detected.
            If (arrButton(0).Font.Name <> _appSettings.ApplicationFont.Name Or arrButton(0).Font.Size <> _appSettings.ApplicationFont.Size) Then
                ReOrder()
                draw()
            End If
            If ((arrButton(0).BackColor <> _appSettings.MenuBackColor) Or (arrButton(0).ForeColor <> _appSettings.MenuForeColor)) Then

                For Each ctrl As Object In panelToolBarDesign.Controls
                    If (TypeOf ctrl Is CDButton) Then
                        ctrl.updateIconsColor(_appSettings.MenuBackColor, _appSettings.MenuForeColor)
                    End If
                Next
            End If
        End If
        ' The drop-down menu is recolored on every call, with no comparison.
        dmenu.UpdateColors(_appSettings.MenuBackColor, _appSettings.MenuForeColor)
        ' The text editor is hidden in every mode except Text. In Text mode it and the form
        ' background follow the design colors.
        If (nMode <> LABEL) Then
            objValbeVan.editText.Visible = False
        Else
            If (objValbeVan.editText.Visible) Then
                If (objValbeVan.editText.ForeColor <> _designSettings.DesignForeColor) Or (objValbeVan.editText.BackColor <> _designSettings.DesignBackColor) Or (Me.BackColor <> objValbeVan.editText.BackColor) Then
                    objValbeVan.editText.ForeColor = _designSettings.DesignForeColor
                    objValbeVan.editText.BackColor = _designSettings.DesignBackColor
                    Me.BackColor = objValbeVan.editText.BackColor
                End If
                draw()
            End If
        End If


    End Sub
    ''' <summary>
    ''' Unselects every ToolBar child, then highlights the Text tool again if it is active. Modes 0
    ''' to 15 match the empty case, and modes from Grid upward match no case.
    ''' </summary>
    Public Sub draw()
        If bActivated Then
            For Each ChildControl In ToolBar.Controls
                ChildControl.SetSelected(False)
            Next
            'Update toolBar selected sign
            Select Case nMode
                Case CLEAR, LINE, LINEARROW, LINEARROWSE, PEN, RECTANGLE, CUBE, ELLIPSE, CURVE, BOLT, FILL, SELECTION, COPY, PASTE, DELETE, IIMAGE
                Case LABEL
                    arrButton(nMode).SetSelected(True)
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Closes any open drop-down first. Focus moves to the canvas so its key handlers receive
    ''' input, except while the text editor is showing, which keeps focus.
    ''' </summary>
    Private Sub Design_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DrawPan.MouseDown
        If (Not objValbeVan Is Nothing) Then
            dmenu.MenuLeave()
            objValbeVan.MouseDown(sender, e)
            If Not objValbeVan.editText.Visible Then
                DrawPan.Select()
            End If
        End If
    End Sub
    Private Sub Design_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DrawPan.MouseMove
        If Not (objValbeVan Is Nothing) Then
            objValbeVan.MouseMove(sender, e)
        End If
    End Sub
    Private Sub Design_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DrawPan.MouseUp
        If Not (objValbeVan Is Nothing) Then
            objValbeVan.MouseUp(sender, e)
        End If
    End Sub
    Private Sub Design_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DrawPan.KeyDown
        If Not (objValbeVan Is Nothing) Then
            ' A key press always triggers a redraw, whatever ValbeVan did with the key.
            objValbeVan.KeyDown(sender, e)
            objValbeVan.Draw()
        End If
    End Sub
    Private Sub Design_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DrawPan.KeyUp
        If Not (objValbeVan Is Nothing) Then
            objValbeVan.KeyUp(sender, e)
        End If
    End Sub
    Private Sub Properties_MouseEnter(sender As Object, e As System.EventArgs) Handles PropertiesPan.MouseEnter
        PropertiesPan.Cursor = Cursors.Arrow
    End Sub
    Private Sub PanelToolBar_MouseEnter(sender As Object, e As System.EventArgs) Handles ToolBarPan.MouseEnter
        ToolBarPan.Cursor = Cursors.Arrow
    End Sub
    ''' <summary>
    ''' Painting and scrolling both redraw the whole drawing through ValbeVan.
    ''' </summary>
    Private Sub Design_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles DrawPan.Paint
        If Not (objValbeVan Is Nothing) Then
            objValbeVan.Draw()
        End If
    End Sub
    Private Sub Design_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DrawPan.Leave
        If Not (objValbeVan Is Nothing) Then
            If (objValbeVan.editText.Visible = True) Then
                objValbeVan.editText.Visible = False
                ' Leaving the canvas ends text editing and clears the mode.
                nMode = NONE
            End If
        End If
    End Sub
    Private Sub Design_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles DrawPan.Scroll
        If Not (objValbeVan Is Nothing) Then
            objValbeVan.Draw()
        End If
    End Sub
    ''' <summary>
    ''' A double-click anywhere on the canvas clears the selection and redraws it.
    ''' </summary>
    Private Sub Design_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DrawPan.MouseDoubleClick
        If Not (objValbeVan Is Nothing) Then
            objValbeVan.deselectAll()
            objValbeVan.Draw()
        End If
    End Sub
    Private Sub Design_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles DrawPan.PreviewKeyDown
    End Sub
    Private Sub Properties_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles PropertiesPan.Paint
    End Sub
    Private Sub Properties_MouseHover(sender As Object, e As System.EventArgs) Handles PropertiesPan.MouseHover
    End Sub
    Private Sub GlControl1_Load(sender As Object, e As System.EventArgs)
    End Sub
    Private Sub PanelMenu_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles MenuPan.Paint
    End Sub
    Private Sub PanelToolBar_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles ToolBarPan.Paint
    End Sub
    Private Sub ToolBar_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles ToolBar.Paint
    End Sub
    ''' <summary>
    ''' The logo is docked right, so it is repainted after each resize.
    ''' </summary>
    Private Sub Principal_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        If Not (logo Is Nothing) Then
            logo.Invalidate()
        End If
    End Sub
    Private Sub Design_MouseLeave(sender As Object, e As System.EventArgs) Handles DrawPan.MouseLeave

    End Sub
    Private Sub Design_MouseEnter(sender As Object, e As System.EventArgs) Handles DrawPan.MouseEnter

    End Sub
    ''' <summary>
    ''' Hands this form to the design settings again on every activation, not just on the first one.
    ''' </summary>
    Private Sub Principal_Activated(sender As System.Object, e As System.EventArgs) Handles MyBase.Activated
        _designSettings.setPrincipal(Me)
    End Sub
    Private Sub Timer1_Tick(sender As Object, e As System.EventArgs)
    End Sub
End Class
