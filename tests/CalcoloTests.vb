Imports System.Reflection
Imports Designer

''' <summary>
''' Tab Calcoli: the fit of y = a·sin(w0·x) + b·cos(w0·x) + c and the rules it rests on.
''' </summary>
Public Class CalcoloTests
    Private panel As New Panel With {.Width = 800, .Height = 800}
    ''' <summary>
    ''' xUnit makes a new instance per test, so the point arrays filled by one test do not reach the
    ''' next.
    ''' </summary>
    Private calc As New Calcolo(panel)

    ''' <summary>
    ''' Invokes a non-public instance method of Calcolo by name; a two-dimensional array passed as
    ''' an argument arrives as a single element of args.
    ''' </summary>
    Private Function Call_(ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return GetType(Calcolo).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(calc, args)
    End Function

    <Fact>
    Public Sub TheButtonFitsTheDataListsBothPassesAndPlotsTheCurve()
        ' Writes 10001 points with x = 0, 0.3, 0.6 … 3000 and y = 2·sin(0.5x) + cos(0.5x) + 3, so
        ' the fit should come out near w0 = 0.5, a = 2, b = 1, c = 3.
        For i As Integer = 0 To 10000
            calc.Vettore_Ax(i) = i * 0.3F
            calc.Vettore_Ay(i) = CSng(2 * Math.Sin(0.5 * calc.Vettore_Ax(i)) + Math.Cos(0.5 * calc.Vettore_Ax(i)) + 3)
        Next
        ' The data is filled in before the controls are created and the button is clicked.
        calc.CreateControls()
        Click(All(Of Button)(panel).Single())
        Dim lists As List(Of ListBox) = All(Of ListBox)(panel)
        ' Takes the single item whose trimmed text starts with the key and converts the part
        ' between its first and second colon, e.g. "w0: 0.5" gives 0.5; if two items start with
        ' the same key, Single throws.
        Dim shown As Func(Of ListBox, String, Single) = Function(l, key) CSng(l.Items.Cast(Of String).Single(Function(s) s.Trim.StartsWith(key)).Split(":"c)(1))
        Dim w0 As Single = shown(lists(1), "w0"), a As Single = shown(lists(1), "a"), b As Single = shown(lists(1), "b"), c As Single = shown(lists(1), "c")
        Assert.True(shown(lists(1), "SQM") < 0.05)
        ' The curve built from the displayed values must pass within 0.1 of the first ten points,
        ' so the values cannot be shown rounded too coarsely.
        For i As Integer = 0 To 9
            Dim x As Single = calc.Vettore_Ax(i)
            Assert.InRange(a * Math.Sin(w0 * x) + b * Math.Cos(w0 * x) + c, calc.Vettore_Ay(i) - 0.1, calc.Vettore_Ay(i) + 0.1)
        Next
        ' The first list box must hold eight lines, and its SQM must differ from 1.0E+20.
        Assert.Equal(8, lists(0).Items.Count)
        Assert.NotEqual(1.0E+20F, shown(lists(0), "SQM"))
    End Sub

    <Fact>
    Public Sub DeterminanteIsTheThreeByThreeDeterminant()
        Dim m(,) As Single = {{2, 0, 1}, {1, 3, 2}, {1, 1, 2}}
        ' Expanding along the first row: 2·(3·2 − 2·1) − 0 + 1·(1·1 − 3·1) = 8 − 2 = 6.
        Assert.Equal(6.0F, CSng(Call_("Determinante", m)))
    End Sub

    <Fact>
    Public Sub SolveSistemaSolvesASystemSolvedByHand()
        ' x + y + z = 6, 2y + 5z = -4, 2x + 5y - z = 27 gives x = 5, y = 3, z = -2.
        Dim m(,) As Single = {{1, 1, 1}, {0, 2, 5}, {2, 5, -1}}
        ' The result is compared exactly, so the solution must come out exact in Single arithmetic
        ' for this matrix, whose determinant is −21.
        Dim solution() As Single = CType(Call_("Solve_Sistema", m, New Single() {6, -4, 27}), Single())
        Assert.Equal({5.0F, 3.0F, -2.0F}, solution)
        ' The second row is twice the first, so the determinant is 0 and Solve_Sistema must return
        ' Nothing instead of a solution.
        Assert.Null(Call_("Solve_Sistema", New Single(,) {{1, 2, 3}, {2, 4, 6}, {1, 1, 1}}, New Single() {1, 2, 3}))
    End Sub

    <Fact>
    Public Sub CalcolaSQMIsTheRootMeanSquareOfTheResiduals()
        ' Both points sit at x = 0, where the sine term is 0 and the cosine term is 1; with these
        ' arguments the model gives 3 there, the residuals are −1 and 3, and (1 + 9) / 2 = 5, so
        ' the root is √5, which means the sum is divided by the number of points.
        calc.Numero_Punti = 2
        calc.Vettore_Ax(0) = 0 : calc.Vettore_Ay(0) = 2
        calc.Vettore_Ax(1) = 0 : calc.Vettore_Ay(1) = 6
        Assert.Equal(CSng(Math.Sqrt(5)), calc.Calcola_SQM(0, 0, 3, 1), 4)
    End Sub
End Class
