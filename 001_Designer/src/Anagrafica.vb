' Builds a personal-record editor inside a given panel, with four labelled text boxes, a grid of
' the ANAGRAFICA table, and insert, update and delete buttons. Nothing appears until
' CreateControls runs, which lays out the controls, wires the button and selection handlers, opens
' the connection and loads the grid. Selecting a grid row copies its first four cells into the
' boxes. Each button handler sends SQL built from the boxes and the selected row, then reloads the
' grid; on an error it shows the message and leaves the grid as it was. The nome, cognome,
' dataNascita and indirizzo fields are read and written only through their get and set methods,
' never by the form.
Imports System.Windows.Forms
Imports System.Drawing
Public Class Anagrafica
    Private labels As String = "Nome|Cognome|Data Nascita|Indirizzo"
    ''' <summary>
    ''' Split replaces this array, so its declared six slots do not limit the four labels.
    ''' </summary>
    Private arrLabels(5) As String
    ''' <summary>
    ''' Six slots with four used; the other two stay Nothing, which SelectItem checks for.
    ''' </summary>
    Private arrCtrlLabels(5) As Label
    Private arrCtrlTextBox(5) As TextBox
    Private nome As String 'NOME
    Private cognome As String 'COGNOME
    Private dataNascita As Date 'DATA DI NASCITA
    Private indirizzo As String 'INDIRIZZO
    Private dataGrid As DataGridView
    Private panelAnag As Panel
    Private connectDb As New DBConnect
    Private btnInsert As Button
    Private btnUpdate As Button
    Private btnDelete As Button
    Private groupBtnUpdate As GroupBox

    ''' <summary>
    ''' Only stores the panel; CreateControls adds all the controls to it later.
    ''' </summary>
    Public Sub New(ByRef _panel As Panel)
        Me.panelAnag = _panel
    End Sub

    Public Function getName() As String
        Return nome
    End Function

    Public Sub setName(ByVal value As String)
        nome = value
    End Sub

    Public Function getCognome() As String
        Return cognome
    End Function

    Public Sub setCognome(ByVal value As String)
        cognome = value
    End Sub

    Public Function getDataNascita() As String
        Return dataNascita
    End Function

    ''' <summary>
    ''' The string goes through VB date conversion, so text that is not a date throws
    ''' InvalidCastException here.
    ''' </summary>
    Public Sub setDataNascita(ByVal value As String)
        dataNascita = value
    End Sub

    Public Function getIndirizzo() As String
        Return indirizzo
    End Function

    Public Sub setIndirizzo(ByVal value As String)
        indirizzo = value
    End Sub

    Public Sub CreateControls()
        arrLabels = labels.Split("|")
        For i As Integer = 0 To arrLabels.Length - 1 Step 1
            arrCtrlLabels(i) = New Label
            arrCtrlLabels(i).Left = panelAnag.Left + 10
            arrCtrlLabels(i).Top = panelAnag.Top + 10
            arrCtrlLabels(i).BringToFront()
            arrCtrlLabels(i).Visible = True
            arrCtrlLabels(i).Text = arrLabels(i)
            If i > 0 Then
                ' The previous label was already set to height 15, so each row moves down by i
                ' times (15 + previous text box height - 10); row i sits at panel top + 10 + i *
                ' (text box height + 5).
                arrCtrlLabels(i).Top = arrCtrlLabels(i).Top + (i * (arrCtrlLabels(i - 1).Height + arrCtrlTextBox(i - 1).Height - 10))
            End If
            ' About ten pixels per character; for example, "Data Nascita" has 12 characters and
            ' gets width 120.
            arrCtrlLabels(i).Width = arrLabels(i).Length * 10
            arrCtrlLabels(i).Height = 15
            arrCtrlTextBox(i) = New TextBox
            arrCtrlTextBox(i).Left = arrCtrlLabels(i).Left + 150
            arrCtrlTextBox(i).Top = arrCtrlLabels(i).Top
            arrCtrlTextBox(i).Width = 100
            arrCtrlTextBox(i).Text = ""
            arrCtrlTextBox(i).TabIndex = i
            arrCtrlTextBox(i).Visible = True
            arrCtrlTextBox(i).BringToFront()
            panelAnag.Controls.Add(arrCtrlLabels(i))
            panelAnag.Controls.Add(arrCtrlTextBox(i))
        Next
        dataGrid = New DataGridView
        dataGrid.Left = arrCtrlTextBox(0).Left + arrCtrlTextBox(0).Width + 20
        dataGrid.Top = arrCtrlLabels(0).Top
        ' Leaves room for the box, the label and the margins; with "Nome" at width 40, the grid is
        ' the panel width minus 320.
        dataGrid.Width = panelAnag.Width - (arrCtrlTextBox(0).Width + arrCtrlLabels(0).Width + 180)
        dataGrid.BackgroundColor = Color.White
        dataGrid.Visible = True
        AddHandler dataGrid.SelectionChanged, AddressOf SelectItem
        groupBtnUpdate = New GroupBox
        groupBtnUpdate.Text = "Aggiorna"
        groupBtnUpdate.Height = 50
        groupBtnUpdate.Location = New Point(dataGrid.Left, dataGrid.Bottom + 5)
        btnInsert = New Button
        btnInsert.Text = "Aggiungi"
        btnInsert.Text = "Aggiungi"
        btnInsert.Cursor = Cursors.Hand
        btnInsert.TabIndex = arrLabels.Length
        ' The buttons sit halfway down the 50-high group box, at y 25, side by side with 10 pixels
        ' between them.
        btnInsert.Location = New Point(0, groupBtnUpdate.Height / 2)
        AddHandler btnInsert.Click, AddressOf InsertAnag
        groupBtnUpdate.Controls.Add(btnInsert)
        btnUpdate = New Button
        btnUpdate.Text = "Modifica"
        btnUpdate.Cursor = Cursors.Hand
        btnUpdate.TabIndex = arrLabels.Length + 1
        btnUpdate.Location = New Point(btnInsert.Right + 10, groupBtnUpdate.Height / 2)
        AddHandler btnUpdate.Click, AddressOf UpdateAnag
        groupBtnUpdate.Controls.Add(btnUpdate)
        btnDelete = New Button
        btnDelete.Text = "Cancella"
        btnDelete.TabIndex = arrLabels.Length + 2
        btnDelete.Location = New Point(btnUpdate.Right + 10, groupBtnUpdate.Height / 2)
        btnDelete.Cursor = Cursors.Hand
        AddHandler btnDelete.Click, AddressOf DeleteAnag
        ' Fits three buttons as wide as the update button, plus the gaps.
        groupBtnUpdate.Width = btnUpdate.Width * 3 + 20
        groupBtnUpdate.Controls.Add(btnDelete)
        groupBtnUpdate.BackColor = Color.Transparent
        panelAnag.Controls.Add(groupBtnUpdate)
        ' If the connection does not open, the grid stays empty but the controls are still added.
        connectDb.Connect()
        If connectDb.isOpen Then
            dataGrid.DataSource = connectDb.getDataSet(DBConnect.TABLE_ANAGRAFICA, 1000).Tables(0)
        End If
        panelAnag.Controls.Add(dataGrid)
    End Sub

    Private Sub InsertAnag(ByVal sender As Object, ByVal e As EventArgs)
        Dim queryString As String = ""
        Try
            queryString = "INSERT INTO ANAGRAFICA VALUES ("
            ' Values go by position into the table's column order; doubling quotes keeps an
            ' apostrophe inside the literal, so D'Angelo is sent as 'D''Angelo'.
            queryString = queryString + "'" & Me.arrCtrlTextBox(0).Text.Replace("'", "''") & "',"
            queryString = queryString + "'" & Me.arrCtrlTextBox(1).Text.Replace("'", "''") & "',"
            queryString = queryString + "'" & Me.arrCtrlTextBox(2).Text.Replace("'", "''") & "',"
            queryString = queryString + "'" & Me.arrCtrlTextBox(3).Text.Replace("'", "''") & "')"
            connectDb.ExecuteQuery(queryString)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Exit Sub
        End Try
        dataGrid.DataSource = connectDb.getDataSet(DBConnect.TABLE_ANAGRAFICA, 1000).Tables(0)
    End Sub

    ''' <summary>
    ''' Writes the four boxes into the selected row, found by its values.
    ''' </summary>
    Private Sub UpdateAnag(ByVal sender As Object, ByVal e As EventArgs)
        ' The grid's empty new row has no stored values to match, so nothing is sent for it.
        If dataGrid.CurrentRow Is Nothing OrElse dataGrid.CurrentRow.IsNewRow Then Exit Sub
        Try
            ' The eight values fill the placeholders in order: the four box texts for SET, then
            ' the row's first four cells for WHERE. Every stored row with those same four values
            ' is changed.
            connectDb.ExecuteQuery("UPDATE Anagrafica SET Nome = ?, Cognome = ?, DataNascita = ?, Indirizzo = ? " & _
                                   "WHERE Nome = ? AND Cognome = ? AND DataNascita = ? AND Indirizzo = ?", _
                                   {arrCtrlTextBox(0).Text, arrCtrlTextBox(1).Text, arrCtrlTextBox(2).Text, arrCtrlTextBox(3).Text, _
                                    dataGrid(0, dataGrid.CurrentRow.Index).Value, dataGrid(1, dataGrid.CurrentRow.Index).Value, _
                                    dataGrid(2, dataGrid.CurrentRow.Index).Value, dataGrid(3, dataGrid.CurrentRow.Index).Value})
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Exit Sub
        End Try
        dataGrid.DataSource = connectDb.getDataSet(DBConnect.TABLE_ANAGRAFICA, 1000).Tables(0)
    End Sub

    ''' <summary>
    ''' Deletes the selected row, found by its values.
    ''' </summary>
    Private Sub DeleteAnag(ByVal sender As Object, ByVal e As EventArgs)
        ' Same guard as the update, so that only a stored row can be matched.
        If dataGrid.CurrentRow Is Nothing OrElse dataGrid.CurrentRow.IsNewRow Then Exit Sub
        Try
            ' Every row that shares all four values is deleted, not only the selected one.
            connectDb.ExecuteQuery("DELETE FROM Anagrafica WHERE Nome = ? AND Cognome = ? AND DataNascita = ? AND Indirizzo = ?", _
                                   {dataGrid(0, dataGrid.CurrentRow.Index).Value, dataGrid(1, dataGrid.CurrentRow.Index).Value, _
                                    dataGrid(2, dataGrid.CurrentRow.Index).Value, dataGrid(3, dataGrid.CurrentRow.Index).Value})
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Exit Sub
        End Try
        dataGrid.DataSource = connectDb.getDataSet(DBConnect.TABLE_ANAGRAFICA, 1000).Tables(0)
    End Sub

    Private Sub SelectItem(ByVal sender As Object, ByVal e As EventArgs)
        ' An empty table has no current row; the empty new row's cells give empty boxes.
        If dataGrid.CurrentRow Is Nothing Then Exit Sub
        ' Walks all six slots; the last two were never created, so the Nothing check skips them.
        For i As Integer = 0 To Me.arrCtrlTextBox.Length - 1 Step 1
            If arrCtrlTextBox(i) IsNot Nothing Then
                ' Convert.ToString gives an empty string for a DBNull cell.
                arrCtrlTextBox(i).Text = Convert.ToString(Me.dataGrid(i, dataGrid.CurrentRow.Index).Value)
                If i = 2 And Me.arrCtrlTextBox(i).Text.Trim().Length > 6 Then
                    ' This keeps only the date part, the text before the time, for example
                    ' "01/02/1990 00:00:00" becomes "01/02/1990" and "1/2/1990 0:00:00" "1/2/1990".
                    Me.arrCtrlTextBox(i).Text = Me.arrCtrlTextBox(i).Text.Split(" "c)(0)
                End If
            End If
        Next
    End Sub

End Class
