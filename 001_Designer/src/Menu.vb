' Builds a bar of three captions inside a given panel and, for each caption, a hidden drop-down
' panel of items that is added to the enclosing form, then drives them with hover, leave and click
' handlers. Hovering a caption hides every drop-down and shows its own. Clicking an item hides
' them all and calls the designer form by matching the item's text. CreateMenu must run before
' MenuLeave, UpdateColors or getBottomMenu, which all read the controls it creates.
Imports System.Windows.Forms
Imports System.Drawing

Public Class Menu


    Public pPanel As Panel
    Dim mLabel(3) As Label 'Main menu
    Dim mmLabel(3) As Label 'Sub menu
    Dim mPanel(3) As Panel 'Sub menu
    Dim captionMenu As String = "File|View|Opzioni"
    ''' <summary>
    ''' Drop-downs are separated by ampersands and their items by pipes; empty items are skipped, so
    ''' the last drop-down shows one item.
    ''' </summary>
    Dim itemsMenu As String = "Nuovo  Ctrl+N|Apri  Ctrl+A|Salva  Ctrl+S&Toolbar  Ctrl+T|Proprietà  CTrl+P|Window  Ctrl+W&Salva proprietà||"
    Private Const HEIGHT_ITEM As Integer = 30
    Private Const WIDTH_ITEM As Integer = 100

    Private backColor As Color
    Private foreColor As Color
    Private mCloseWin As PictureBox
    Private tPanel As Panel
    Private designerForm As Designer


    Public Sub New(ByVal bkColor As Color, ByVal frColor As Color, _designer As Designer)

        backColor = bkColor
        foreColor = frColor
        designerForm = _designer

    End Sub

    Public Sub CreateMenu(pPanel As Panel, left As Integer, top As Integer)

        pPanel.Left = left
        pPanel.Top = top
        pPanel.Height = HEIGHT_ITEM
        Dim strCaption(4) As String
        tPanel = pPanel
        strCaption = captionMenu.Split("|")
        For i = 0 To mLabel.Length - 2
            mLabel(i) = New Label
            mLabel(i).Text = strCaption(i)
            mLabel(i).Height = HEIGHT_ITEM
            ' Width is set only further down, so this reads the new label's default width; with
            ' the default of 100, captions sit at 20, 120 and 220.
            mLabel(i).Left = 20 + i * mLabel(i).Width
            mLabel(i).TextAlign = ContentAlignment.MiddleCenter
            mLabel(i).Width = WIDTH_ITEM
            mLabel(i).Top = 0
            mLabel(i).Visible = True
            mLabel(i).ForeColor = foreColor
            mLabel(i).BackColor = backColor
            mLabel(i).Cursor = Cursors.Hand
            AddHandler mLabel(i).MouseHover, AddressOf mLabelHover
            AddHandler mLabel(i).MouseLeave, AddressOf mLabelLeave
            AddHandler mLabel(i).Click, AddressOf mLabelClick
            pPanel.Controls.Add(mLabel(i))
        Next
        pPanel.BackColor = backColor

        Dim strMainItem(3) As String
        strMainItem = itemsMenu.Split("&")
        Dim strMenuItem(3) As String
        For i = 0 To mPanel.Length - 2

            mPanel(i) = New Panel
            mPanel(i).Width = 200
            mPanel(i).BackColor = backColor
            ' The caption's width is now WIDTH_ITEM, so each drop-down lines up under its caption.
            mPanel(i).Left = 20 + i * mLabel(i).Width
            mPanel(i).Top = pPanel.Bottom
            mPanel(i).Cursor = Cursors.Arrow

            strMenuItem = strMainItem(i).Split("|")
            ' Allows at most three items per drop-down, bounded by the caption array rather than
            ' by the item count.
            For j = 0 To mLabel.Length - 2
                If strMenuItem(j).Length > 0 Then

                    mmLabel(j) = New Label
                    mmLabel(j).Text = "    " & strMenuItem(j)
                    ' Height is still the label default here, so items are spaced twice that
                    ' apart, starting 10 down.
                    mmLabel(j).Top = 10 + j * mmLabel(j).Height * 2
                    mmLabel(j).TextAlign = ContentAlignment.MiddleLeft

                    mmLabel(j).Width = mPanel(i).Width
                    mmLabel(j).Left = 0
                    mmLabel(j).Height = HEIGHT_ITEM
                    mmLabel(j).Visible = True
                    mmLabel(j).ForeColor = foreColor
                    mmLabel(j).BackColor = backColor
                    mmLabel(j).Cursor = Cursors.Hand
                    AddHandler mmLabel(j).MouseHover, AddressOf mLabelHover
                    AddHandler mmLabel(j).MouseLeave, AddressOf mLabelLeave
                    AddHandler mmLabel(j).Click, AddressOf mLabelClick
                    mPanel(i).Controls.Add(mmLabel(j))
                    ' The drop-down grows by HEIGHT_ITEM for each shown item, on top of its
                    ' starting height.
                    mPanel(i).Height += mmLabel(j).Height

                    mPanel(i).Visible = False


                End If
            Next
            ' Requires the bar panel to sit two levels below a Form; there the drop-downs can
            ' overlap controls outside the bar.
            CType(pPanel.Parent.Parent, Form).Controls.Add(mPanel(i))
        Next
    End Sub


    Private Sub mLabelLeave(ByVal sender As Object, ByVal e As EventArgs)

        Dim lbSelected As Label
        lbSelected = CType(sender, Label)
        lbSelected.BackColor = backColor
        lbSelected.ForeColor = foreColor

    End Sub

    Public Sub MenuLeave()

        ' Fixed to the three drop-downs that CreateMenu builds.
        For i = 0 To 2
            mPanel(i).Visible = False
        Next

    End Sub

    Private Sub mLabelHover(ByVal sender As Object, ByVal e As EventArgs)

        Dim lbSelected As Label
        lbSelected = CType(sender, Label)
        lbSelected.BackColor = foreColor
        lbSelected.ForeColor = backColor
        ' Caption text picks the drop-down; item labels start with four spaces, so none of these
        ' tests match them and hovering only inverts their colors.
        If Mid(lbSelected.Text, 1, 4) = "File" Then
            MenuLeave()
            mPanel(0).BringToFront()
            mPanel(0).Visible = True

        End If

        If Mid(lbSelected.Text, 1, 4) = "View" Then
            MenuLeave()
            mPanel(1).BringToFront()
            mPanel(1).Visible = True
        End If
        If Mid(lbSelected.Text, 1, 7) = "Opzioni" Then
            MenuLeave()
            mPanel(2).BringToFront()
            mPanel(2).Visible = True
        End If

    End Sub

    Private Sub mLabelClick(ByVal sender As Object, ByVal e As EventArgs)

        Dim lbSelected As String
        ' Trim drops the leading spaces that item texts carry, so prefixes match from the item
        ' name; top captions match nothing and only close the drop-downs.
        lbSelected = Trim(CType(sender, Label).Text)
        MenuLeave()
        If Mid(lbSelected, 1, 4) = "Apri" Then

            designerForm.LoadProject()

        End If
        If Mid(lbSelected, 1, 5) = "Nuovo" Then

            designerForm.Clear()

        End If
        ' The two spaces keep "Salva proprietà" from matching; only "Salva  Ctrl+S" saves.
        If Mid(lbSelected, 1, 7) = "Salva  " Then

            designerForm.SalvaProgetto()

        End If

    End Sub

    Public Sub UpdateColors(ByVal bkColor As Color, ByVal frColor As Color)

        ' Skips all work when neither color changed.
        If backColor <> bkColor Or foreColor <> frColor Then
            backColor = bkColor
            foreColor = frColor
            For i = 0 To mLabel.Length - 2
                mLabel(i).ForeColor = foreColor
                mLabel(i).BackColor = backColor
            Next

            tPanel.BackColor = backColor

            ' mmLabel holds only the last drop-down's items, so each drop-down's own are taken.
            For i = 0 To mPanel.Length - 2
                For Each item As Control In mPanel(i).Controls
                    item.ForeColor = foreColor
                    item.BackColor = backColor
                Next
            Next

            For i = 0 To mPanel.Length - 2
                mPanel(i).BackColor = backColor
            Next

        End If

    End Sub

    Public Function getBottomMenu() As Integer

        ' The caption is HEIGHT_ITEM high at Top 0, so this returns 30, in the bar panel's
        ' coordinates.
        Return mLabel(0).Bottom

    End Function

End Class
