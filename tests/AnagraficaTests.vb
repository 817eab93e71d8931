Imports System.Reflection
Imports Designer

''' <summary>
''' Tab Anagrafica through its own boxes, grid and buttons, on a database made for the test.
''' </summary>
Public Class AnagraficaTests
    Private form As New Form With {.Width = 1000, .Height = 600}
    Private panel As New Panel With {.Width = 900, .Height = 500}
    ''' <summary>
    ''' Anagrafica builds its controls on this panel only when CreateControls runs in the
    ''' constructor, after its database connection has been pointed at the test copy.
    ''' </summary>
    Private anag As New Anagrafica(panel)
    Private grid As DataGridView
    Private boxes As List(Of TextBox)

    ''' <summary>
    ''' Looks up an instance field, public or not, on the object's runtime type; a private field
    ''' declared only on a base type is not found, and the chained GetValue calls then fail on
    ''' Nothing.
    ''' </summary>
    Private Shared Function Field(ByVal owner As Object, ByVal name As String) As FieldInfo
        Return owner.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance)
    End Function

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test starts from a fresh copy of the
    ''' database holding exactly the three people added at the end of this constructor.
    ''' </summary>
    Public Sub New()
        Home()
        ' Overwrite is True, so the copy left by an earlier test is replaced rather than making
        ' File.Copy throw.
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "anagrafica-test.mdb")
        IO.File.Copy(IO.Path.Combine(CurDir(), "Database", "designer.mdb"), file, True)
        ' DBConnect opens the database beside Designer.exe when that is the program running;
        ' here its connection is opened on the test's copy.
        Dim db As Object = Field(anag, "connectDb").GetValue(anag)
        Dim conn As Object = Field(db, "Conn").GetValue(db)
        ' The connection string is set before Open is invoked, so the connection opens on the
        ' temporary copy and not on designer.mdb.
        Field(conn, "ConnectionString").SetValue(conn, "Provider=Microsoft.Jet.OleDb.4.0;Data Source=" & file & ";Persist Security Info=False;")
        conn.GetType().GetMethod("Open").Invoke(conn, Nothing)
        ' The wrapper is marked open by hand because its connection was opened here by reflection
        ' and not through its own code.
        Field(db, "isOpen").SetValue(db, True)
        anag.CreateControls()
        form.Controls.Add(panel)
        Shown(form)
        ' Single throws unless the panel holds exactly one grid.
        grid = All(Of DataGridView)(panel).Single()
        ' Only boxes placed directly on the panel are kept; their order must be first name,
        ' surname, birth date, address, because each person array is written into boxes 0 to 3 in
        ' that order.
        boxes = All(Of TextBox)(panel).Where(Function(t) t.Parent Is panel).ToList()
        For Each person As String() In {New String() {"Mario", "Rossi", "01/02/1990", "Via Roma 1"}, _
                                         New String() {"Anna", "Bianchi", "03/04/1985", "Via Po 2"}, _
                                         New String() {"Luca", "Verdi", "05/06/1970", "Via Dante 3"}}
            For i As Integer = 0 To 3
                boxes(i).Text = person(i)
            Next
            ' Each person is added only after all four boxes are filled, so the rows appear in the
            ' order Mario, Anna, Luca.
            Press("Aggiungi")
        Next
    End Sub

    ''' <summary>
    ''' Single fails if no button, or more than one, has the caption; Pump runs afterwards so the
    ''' click's work is done before anything is asserted.
    ''' </summary>
    Private Sub Press(ByVal caption As String)
        Click(All(Of Button)(panel).Single(Function(b) b.Text = caption))
        Pump()
    End Sub

    ''' <summary>
    ''' Skips the grid's new-row placeholder and joins each row's cell values with "|", giving for
    ''' example "Mario|Rossi|01/02/1990|Via Roma 1"; a cell holding Nothing adds an empty piece.
    ''' </summary>
    Private Function Rows() As List(Of String)
        Return grid.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value))).ToList()
    End Function

    <Fact>
    Public Sub AggiungiAddsThePersonToTheGrid()
        Assert.Equal({"Mario|Rossi|01/02/1990|Via Roma 1", "Anna|Bianchi|03/04/1985|Via Po 2", "Luca|Verdi|05/06/1970|Via Dante 3"}, Rows())
    End Sub

    <Fact>
    Public Sub SelectingARowFillsTheBoxes()
        ' Cell (0, 1) is column 0 of the second row, Anna's.
        grid.CurrentCell = grid(0, 1)
        Assert.Equal({"Anna", "Bianchi", "03/04/1985", "Via Po 2"}, boxes.Select(Function(t) t.Text))
        ' Rows.Count includes the new-row placeholder, so the last index is that empty row, and
        ' selecting it must clear all four boxes.
        grid.CurrentCell = grid(0, grid.Rows.Count - 1)
        Assert.Equal({"", "", "", ""}, boxes.Select(Function(t) t.Text))
    End Sub

    <Fact>
    Public Sub ModificaWritesTheBoxesIntoTheSelectedRow()
        grid.CurrentCell = grid(0, 1)
        ' Only the address changes; the other three boxes keep Anna's values from the selection.
        boxes(3).Text = "Via Garibaldi 9"
        Press("Modifica")
        Assert.Equal({"Mario|Rossi|01/02/1990|Via Roma 1", "Anna|Bianchi|03/04/1985|Via Garibaldi 9", "Luca|Verdi|05/06/1970|Via Dante 3"}, Rows())
    End Sub

    <Fact>
    Public Sub CancellaDeletesTheSelectedRow()
        ' Row 0 is Mario, so after the delete the other two rows move up in their original order.
        grid.CurrentCell = grid(0, 0)
        Press("Cancella")
        Assert.Equal({"Anna|Bianchi|03/04/1985|Via Po 2", "Luca|Verdi|05/06/1970|Via Dante 3"}, Rows())
    End Sub
End Class
