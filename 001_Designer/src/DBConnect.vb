Imports System.Data
Imports System.Data.OleDb
''' <summary>
''' Wraps one OleDb Jet connection. Every query method silently does nothing, or returns Nothing,
''' until Connect has set isOpen.
''' </summary>
Public Class DBConnect
    Private Conn As New OleDbConnection
    Public Const TABLE_ANAGRAFICA = 0
    Public isOpen As Boolean = False

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Finds "designer.exe" in the lowercased executable path and uses the folder before it.
    ''' Example: "c:\app\designer.exe" gives "c:\app\database\designer.mdb". If the name is absent
    ''' or at index 0, it returns without opening. Errors from Open propagate.
    ''' </summary>
    Public Sub Connect()
        Dim u As String
        Dim appDir As String
        appDir = Application.ExecutablePath
        appDir = appDir.ToLower
        Dim x As Integer = appDir.IndexOf("designer.exe")

        If x > 0 Then
            appDir = appDir.Substring(0, x)
        Else
            Exit Sub
        End If
        u = appDir & "Database\designer.mdb"

        Conn.ConnectionString = "Provider=Microsoft.Jet.OleDb.4.0;Data Source=" & u & ";Persist Security Info=False;"
        Conn.Open()
        isOpen = True

    End Sub

    ''' <summary>
    ''' Only TABLE_ANAGRAFICA maps to a table. maxRec is written into the TOP clause, so 50 gives
    ''' "Select top 50 * from Anagrafica".
    ''' </summary>
    Public Function getDataSet(ByVal nTable As Integer, ByVal maxRec As Single) As DataSet
        If Not isOpen Then
            Return Nothing
        End If

        Dim szTable As String = ""
        Select Case nTable
            Case TABLE_ANAGRAFICA
                szTable = "Anagrafica"
        End Select
        Dim ds As DataSet
        ds = New DataSet
        Dim da As New OleDbDataAdapter("Select top " & maxRec & " * from " & szTable, Conn)
        da.Fill(ds)
        da.Dispose()
        Return ds
    End Function

    Public Sub ExecuteQuery(ByVal queryString As String)
        If Not isOpen Then
            Exit Sub
        End If
        Dim command As OleDbCommand
        command = New OleDbCommand(queryString, Conn)
        command.ExecuteNonQuery()

    End Sub

    ''' <summary>
    ''' Runs a query whose "?" placeholders take values, in order.
    ''' </summary>
    Public Sub ExecuteQuery(ByVal queryString As String, ByVal values() As Object)
        If Not isOpen Then
            Exit Sub
        End If
        Dim command As New OleDbCommand(queryString, Conn)
        ' OleDb binds parameters by position and ignores the "?" name, so values must be in
        ' placeholder order.
        For Each value As Object In values
            command.Parameters.AddWithValue("?", value)
        Next
        command.ExecuteNonQuery()
    End Sub


End Class
