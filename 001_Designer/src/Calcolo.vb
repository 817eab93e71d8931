' Fits y ≈ a·sin(w·x) + b·cos(w·x) + c to the first Numero_Punti points of Vettore_Ax/Vettore_Ay
' and shows the result on a panel. For each trial w, the per-point matrices are summed into the
' 3×3 least-squares normal equations, which are solved by Cramer's rule for a, b and c. Each fit
' is scored by Calcola_SQM, its root-mean-square residual. The search first scans w coarsely, then
' Affina_Err_Min rescans around the best w with ever smaller steps. Results go into the shared
' arrays OutPut_1APP (coarse) and OutPut_2APP (refined), which Disegna_Grafico_2APPR lists and
' plots, so CreateControls must have run first.
Imports System.Windows.Forms.DataVisualization.Charting

Public Class Calcolo

    ''' <summary>
    ''' Index 0 to 10000 gives 10001 entries. Only the first Numero_Punti enter the sums and the
    ''' RMS, but the Xmin search and the drawing range scan every entry.
    ''' </summary>
    Public Vettore_Ax(10000) As Single
    Public Vettore_Ay(10000) As Single
    ''' <summary>
    ''' Must stay at most 10001. With 0, every summed matrix is zero, so Solve_Sistema returns
    ''' Nothing for every w0 and no fit is ever stored.
    ''' </summary>
    Public Numero_Punti As Integer = 10

    Dim lstBox As ListBox
    Dim lstBox2 As ListBox
    Dim chartCalcolo As Chart
    Dim btnCalcolo As Button

    ''' <summary>
    ''' Affina_Err_Min stops when a pass lowers the best RMS by no more than Errore_Massimo, or when
    ''' its step Stepper/inc_w0 drops below Div_Max.
    ''' </summary>
    Private Const Errore_Massimo As Double = 0.001, Div_Max As Double = 0.0001

    ''' <summary>
    ''' Slot layout: 0 df/dw value, 1 w0, 2 a, 3 b, 4 c, 5 RMS, 6 xmin. OutPut_2APP also gets 7, the
    ''' final step, and 8, the convergence value.
    ''' </summary>
    Public OutPut_1APP(0 To 9) As Single
    Public OutPut_2APP(0 To 9) As Single

    Dim panelCalcolo As Panel
    Public Sub New(ByVal pan As Panel)
        panelCalcolo = pan

        ' Point i is (5i, 2i), so the ten points used by default run along a straight line from
        ' (0, 0) to (45, 18).
        For i As Integer = 0 To 10000
            Vettore_Ax(i) = 5 * i
        Next

        For i As Integer = 0 To 10000
            Vettore_Ay(i) = 2 * i
        Next
    End Sub

    ''' <summary>
    ''' The list boxes and chart created here are used by the click handler and
    ''' Disegna_Grafico_2APPR, so this must run before either. The second list box sits under the
    ''' first, the chart sits to their right, and the button sits below both boxes.
    ''' </summary>
    Public Sub CreateControls()
        lstBox = New ListBox()
        lstBox.Left = panelCalcolo.Left + 10
        lstBox.Top = panelCalcolo.Top + 10
        lstBox.Width = 200
        lstBox.Height = 300
        panelCalcolo.Controls.Add(lstBox)

        lstBox2 = New ListBox()
        lstBox2.Left = panelCalcolo.Left + 10
        lstBox2.Top = panelCalcolo.Top + 10 + lstBox.Height
        lstBox2.Width = 200
        lstBox2.Height = 300
        panelCalcolo.Controls.Add(lstBox2)


        chartCalcolo = New Chart()
        chartCalcolo.Left = panelCalcolo.Left + 20 + lstBox.Width
        chartCalcolo.Top = panelCalcolo.Top + 10
        chartCalcolo.Width = 400
        chartCalcolo.Height = 400
        ' Disegna_Grafico_2APPR plots the fitted curve as Series(2).
        chartCalcolo.ChartAreas.Add(New ChartArea())
        ' Indexes 0 to 2 give three line series. Only index 2 receives points in this class.
        For i As Integer = 0 To 2
            chartCalcolo.Series.Add(New Series())
            chartCalcolo.Series(i).ChartType = SeriesChartType.Line
        Next
        panelCalcolo.Controls.Add(chartCalcolo)

        btnCalcolo = New Button()
        btnCalcolo.Left = panelCalcolo.Left + lstBox.Width
        btnCalcolo.Top = panelCalcolo.Top + 20 + lstBox.Height + lstBox2.Height
        btnCalcolo.Width = 80
        btnCalcolo.Height = 40
        AddHandler btnCalcolo.Click, AddressOf btnCalcolo_click
        panelCalcolo.Controls.Add(btnCalcolo)
    End Sub

    Private Sub btnCalcolo_click(ByVal sender As Object, ByVal e As EventArgs)
        ' Order matters: Affina_Err_Min fills OutPut_1APP and OutPut_2APP, which the drawing
        ' reads. Drawing first would show the zeros the arrays start with. The button is off
        ' meanwhile, so a click during the refinement does not start it again inside itself.
        btnCalcolo.Enabled = False
        Affina_Err_Min(1)
        Disegna_Grafico_2APPR()
        btnCalcolo.Enabled = True
    End Sub

    '-------------------------------
    '   Calcolo della Determinante
    '-------------------------------

    Private Function Determinante(ByVal Matrice(,) As Single)
        ' Sarrus rule: the three down-right diagonal products minus the three up-right ones.
        ' Example: the identity matrix gives 1 + 0 + 0 − 0 − 0 − 0 = 1.
        Dim Produttoria1 As Single, _
        Produttoria2 As Single, _
        Produttoria3 As Single, _
        Produttoria4 As Single, _
        Produttoria5 As Single, _
        Produttoria6 As Single, _
        SommaProduttorie As Single

        Produttoria1 = Matrice(0, 0) * Matrice(1, 1) * Matrice(2, 2)
        Produttoria2 = Matrice(0, 1) * Matrice(1, 2) * Matrice(2, 0)
        Produttoria3 = Matrice(0, 2) * Matrice(1, 0) * Matrice(2, 1)

        Produttoria4 = Matrice(0, 2) * Matrice(1, 1) * Matrice(2, 0)
        Produttoria5 = Matrice(0, 0) * Matrice(1, 2) * Matrice(2, 1)
        Produttoria6 = Matrice(0, 1) * Matrice(1, 0) * Matrice(2, 2)

        SommaProduttorie = Produttoria1 + Produttoria2 + Produttoria3
        SommaProduttorie = SommaProduttorie - Produttoria4 - Produttoria5 - Produttoria6
        Determinante = SommaProduttorie
    End Function

    '-------------------------
    '   Calcolo del Rango RgA
    '-------------------------

    Private Function Rango(ByVal Matrice(,) As Single)
        ' The result is 3 when the determinant is non-zero. Otherwise it is 2 when the combination
        ' of first-two-row products below is non-zero, else 1. A zero matrix gives 1.
        Dim ProduttoriaA1 As Single, _
        ProduttoriaA2 As Single, _
        ProduttoriaA3 As Single, _
        ProduttoriaA4 As Single, _
        SommaProduttorieMinore As Single

        Rango = 1
        If Determinante(Matrice) <> 0 Then
            Rango = 3
        Else
            ProduttoriaA1 = Matrice(0, 0) * Matrice(1, 1)
            ProduttoriaA2 = Matrice(0, 1) * Matrice(1, 2)

            ProduttoriaA3 = Matrice(0, 2) * Matrice(1, 1)
            ProduttoriaA4 = Matrice(0, 0) * Matrice(1, 2)

            SommaProduttorieMinore = ProduttoriaA1 + ProduttoriaA2
            SommaProduttorieMinore = SommaProduttorieMinore - ProduttoriaA3 - ProduttoriaA4

            If SommaProduttorieMinore <> 0 Then
                Rango = 2
            End If
        End If
    End Function

    '--------------------------------------------
    '   Calcolo Matrice Coefficienti per ogni punto
    '--------------------------------------------
    Private Function Calcolo_Matrice_Coefficienti_x_Punto(ByVal CX As Single, ByVal CY As Single, Optional ByVal w0 As Single = 1) As Object
        ' The entries are the outer product of v = [sin(w0·CX), cos(w0·CX), 1] with itself, so the
        ' matrix is symmetric. Example: CX = 0 gives v = [0, 1, 1] and a zero first row and
        ' column.
        Dim MatriceSp(0 To 2, 0 To 2) As Single

        MatriceSp(0, 0) = (Math.Sin(w0 * CX)) ^ 2
        MatriceSp(0, 1) = Math.Sin(w0 * CX) * Math.Cos(w0 * CX)
        MatriceSp(0, 2) = Math.Sin(w0 * CX)

        MatriceSp(1, 0) = Math.Cos(w0 * CX) * Math.Sin(w0 * CX)
        MatriceSp(1, 1) = (Math.Cos(w0 * CX)) ^ 2
        MatriceSp(1, 2) = Math.Cos(w0 * CX)

        MatriceSp(2, 0) = Math.Sin(w0 * CX)
        MatriceSp(2, 1) = Math.Cos(w0 * CX)
        MatriceSp(2, 2) = 1

        Calcolo_Matrice_Coefficienti_x_Punto = MatriceSp
    End Function

    '----------------------------------------------
    '   Calcolo Matrice Termini Noti per ogni punto
    '----------------------------------------------
    Private Function Calcolo_Matrice_Termini_Noti_x_Punto(ByVal CX As Single, ByVal CY As Single, Optional ByVal w0 As Single = 1) As Object
        ' y times the same vector v, so it gives this point's right-hand side of the normal
        ' equations.
        Dim MatriceSp(0 To 2) As Single

        MatriceSp(0) = CY * Math.Sin(w0 * CX)
        MatriceSp(1) = CY * Math.Cos(w0 * CX)
        MatriceSp(2) = CY

        Calcolo_Matrice_Termini_Noti_x_Punto = MatriceSp
    End Function

    '-----------------------------------------
    '   Calcolo Matrice Incompleta Sommatoria
    '-----------------------------------------
    Private Function Matrice_Incompleta_Sommatoria(ByVal CX() As Single, ByVal CY() As Single, Optional ByVal w0 As Single = 1) As Object
        Dim MAT_INC(0 To 2, 0 To 2) As Single, TEMP As Object
        Dim i As Integer

        ' Summing v·vᵀ over the points yields the normal-equation matrix for the a, b, c that
        ' minimise Σ(a·sin + b·cos + c − y)² at fixed w0. At w0 = 0 every sine is 0, so row 0 is
        ' all zero and the determinant is 0.
        For i = 0 To Numero_Punti - 1
            TEMP = Calcolo_Matrice_Coefficienti_x_Punto(CX(i), CY(i), w0)
            MAT_INC(0, 0) += TEMP(0, 0)
            MAT_INC(0, 1) += TEMP(0, 1)
            MAT_INC(0, 2) += TEMP(0, 2)
            MAT_INC(1, 0) += TEMP(1, 0)
            MAT_INC(1, 1) += TEMP(1, 1)
            MAT_INC(1, 2) += TEMP(1, 2)
            MAT_INC(2, 0) += TEMP(2, 0)
            MAT_INC(2, 1) += TEMP(2, 1)
            MAT_INC(2, 2) += TEMP(2, 2)
        Next i

        Matrice_Incompleta_Sommatoria = MAT_INC
    End Function

    '--------------------------------------------
    '   Calcolo Matrice Termini Noti Sommatoria
    '--------------------------------------------
    Private Function Matrice_Termini_Noti_Sommatoria(ByVal CX() As Single, ByVal CY() As Single, Optional ByVal w0 As Single = 1) As Object
        Dim Mat_TN(0 To 2) As Single, TEMP As Object
        Dim i As Integer

        ' Sums over the same first Numero_Punti points as the matrix, so the two sides of the
        ' system match.
        For i = 0 To Numero_Punti - 1
            TEMP = Calcolo_Matrice_Termini_Noti_x_Punto(CX(i), CY(i), w0)
            Mat_TN(0) += TEMP(0)
            Mat_TN(1) += TEMP(1)
            Mat_TN(2) += TEMP(2)
        Next i

        Matrice_Termini_Noti_Sommatoria = Mat_TN
    End Function

    '----------------------------
    '   Risolvi sistema lineare
    '----------------------------

    Private Function Solve_Sistema(ByVal Matrice_Incompleta(,) As Single, ByVal Vettore_TN() As Single)
        ' Cramer's rule: each unknown is the determinant with its column replaced by Vettore_TN,
        ' divided by Det. The result is {a, b, c}. Only an exactly zero determinant returns
        ' Nothing, for example at w0 = 0; every caller skips a Nothing result.
        Dim Det As Object, _
        IncX As Single = 0, _
        IncY As Single = 0, _
        IncZ As Single = 0, _
        Mat_S(0 To 2, 0 To 2) As Single, _
        Mat_S2(0 To 2, 0 To 2) As Single, _
        Mat_S3(0 To 2, 0 To 2) As Single, _
        Det1 As Object, _
        Det2 As Object, _
        Det3 As Object

        Det = Determinante(Matrice_Incompleta)
        If Det <> 0 Then
            Mat_S(0, 0) = Vettore_TN(0)
            Mat_S(0, 1) = Matrice_Incompleta(0, 1)
            Mat_S(0, 2) = Matrice_Incompleta(0, 2)
            Mat_S(1, 0) = Vettore_TN(1)
            Mat_S(1, 1) = Matrice_Incompleta(1, 1)
            Mat_S(1, 2) = Matrice_Incompleta(1, 2)
            Mat_S(2, 0) = Vettore_TN(2)
            Mat_S(2, 1) = Matrice_Incompleta(2, 1)
            Mat_S(2, 2) = Matrice_Incompleta(2, 2)

            Mat_S2(0, 0) = Matrice_Incompleta(0, 0)
            Mat_S2(0, 1) = Vettore_TN(0)
            Mat_S2(0, 2) = Matrice_Incompleta(0, 2)
            Mat_S2(1, 0) = Matrice_Incompleta(1, 0)
            Mat_S2(1, 1) = Vettore_TN(1)
            Mat_S2(1, 2) = Matrice_Incompleta(1, 2)
            Mat_S2(2, 0) = Matrice_Incompleta(2, 0)
            Mat_S2(2, 1) = Vettore_TN(2)
            Mat_S2(2, 2) = Matrice_Incompleta(2, 2)

            Mat_S3(0, 0) = Matrice_Incompleta(0, 0)
            Mat_S3(0, 1) = Matrice_Incompleta(0, 1)
            Mat_S3(0, 2) = Vettore_TN(0)
            Mat_S3(1, 0) = Matrice_Incompleta(1, 0)
            Mat_S3(1, 1) = Matrice_Incompleta(1, 1)
            Mat_S3(1, 2) = Vettore_TN(1)
            Mat_S3(2, 0) = Matrice_Incompleta(2, 0)
            Mat_S3(2, 1) = Matrice_Incompleta(2, 1)
            Mat_S3(2, 2) = Vettore_TN(2)

            Det1 = Determinante(Mat_S)
            Det2 = Determinante(Mat_S2)
            Det3 = Determinante(Mat_S3)

            IncX = Det1 / Det
            IncY = Det2 / Det
            IncZ = Det3 / Det

            Solve_Sistema = {IncX, IncY, IncZ}

        Else
            Solve_Sistema = Nothing
        End If
    End Function

    ''' <summary>
    ''' Builds and solves the system for one w0, returning {a, b, c} or Nothing. Callers pass a
    ''' Double w0, which is narrowed to Single here.
    ''' </summary>
    Private Function Risolvi_Sistema_Lineare(ByVal w0 As Single)
        Dim Matr_Incompleta(,) As Single, _
        Matr_TN() As Single, _
        Output() As Single, _
        w As Single

        '---------INSERIMENTO W0 -----------
        w = w0
        '----------------------------------

        Matr_Incompleta = Matrice_Incompleta_Sommatoria(Vettore_Ax, Vettore_Ay, w)
        Matr_TN = Matrice_Termini_Noti_Sommatoria(Vettore_Ax, Vettore_Ay, w)

        Output = Solve_Sistema(Matr_Incompleta, Matr_TN)
        Return Output
    End Function

    '--------------------------------------------
    '   Calcolo derivata prima sommatoria
    '--------------------------------------------

    Public Function Calcola_Sommatorie_dFdw(ByVal w0 As Single) As Single()
        ' Ten slots are allocated but only 0 to 6 are filled. Over the first Numero_Punti points
        ' they hold the sums of sin·cos, cos², x, cos, x·y·cos, sin and x·y·sin at w0.
        Dim Output(9) As Single, i As Integer

        For i = 0 To Numero_Punti - 1
            Output(0) += Math.Sin(w0 * Vettore_Ax(i)) * Math.Cos(w0 * Vettore_Ax(i))
            Output(1) += (Math.Cos(w0 * Vettore_Ax(i))) ^ 2
            Output(2) += Vettore_Ax(i)
            Output(3) += Math.Cos(w0 * Vettore_Ax(i))
            Output(4) += Vettore_Ax(i) * Vettore_Ay(i) * Math.Cos(w0 * Vettore_Ax(i))
            Output(5) += Math.Sin(w0 * Vettore_Ax(i))
            Output(6) += Vettore_Ax(i) * Vettore_Ay(i) * Math.Sin(w0 * Vettore_Ax(i))
        Next i

        Return Output

    End Function

    Public Function dFdw(ByVal a0 As Single, ByVal b0 As Single, ByVal c0 As Single, ByVal w0 As Single) As Single

        Dim Sx() As Single, Output As Single
        Sx = Calcola_Sommatorie_dFdw(w0)

        ' Rebuilds the sums on every call and combines them with a0, b0, c0 into the single value
        ' stored as df/dw.
        Output = 2 * (((a0 ^ 2 - b0 ^ 2) * Sx(0)) + (2 * a0 * b0 * Sx(1)) - (a0 * b0 * Sx(2)) + (a0 * (c0 * Sx(3) - Sx(4))) - (b0 * (c0 * Sx(5) - Sx(6))))

        Return Output
    End Function

    '---------------------------
    '   Calcola SQM
    '---------------------------

    Public Function Calcola_SQM(ByVal a0 As Single, ByVal b0 As Single, ByVal c0 As Single, ByVal w0 As Single) As Single

        Dim out As Single = 0

        ' Root mean square of the residuals. Example: 10 points each off by 2 give 40, then 40/10
        ' = 4, then √4 = 2. With Numero_Punti = 0, 0/0 is NaN, which never compares less, so
        ' nothing is stored.
        For i As Integer = 0 To Numero_Punti - 1
            out += (a0 * Math.Sin(w0 * Vettore_Ax(i)) + b0 * Math.Cos(w0 * Vettore_Ax(i)) + c0 - Vettore_Ay(i)) ^ 2
        Next

        Calcola_SQM = (out / Numero_Punti) ^ 0.5F

    End Function

    '------------------------
    '   Stepper = inc_w0
    '------------------------
    Public Function dFdw_Err_Min(ByVal Stepper As Single) As Single()

        Dim OutputSub(0 To 6) As Single
        Dim w0 As Double, a0 As Single, b0 As Single, c0 As Single
        Dim dfdw_out As Single, SQM_OUT As Single, Soluzione() As Single

        ' The 1e20 sentinels mean the first w0 that solves always replaces them, because slot 5 is
        ' the one compared.
        OutputSub(0) = 10 ^ 20
        OutputSub(1) = 10 ^ 20
        OutputSub(2) = 10 ^ 20
        OutputSub(3) = 10 ^ 20
        OutputSub(4) = 10 ^ 20
        OutputSub(5) = 10 ^ 20
        OutputSub(6) = 10 ^ 20

        Dim Xmin As Single = 1

        ' Xmin becomes the smallest |x| in [Stepper, 1) across all 10001 entries, else stays 1.
        ' Default data with Stepper = 1 keeps 1, giving the range ±π; an x of 0.25 with Stepper
        ' 0.1 would give ±4π.
        For Each val As Single In Vettore_Ax
            If ((Math.Abs(val) < Xmin) And (Math.Abs(val) >= Stepper)) Then
                Xmin = Math.Abs(val)
            End If
        Next

        ' With Stepper = 1 this visits −3.14159, −2.14159, … up to 2.85841, seven values, and
        ' never lands on exactly 0.
        For w0 = -Math.PI / Xmin To Math.PI / Xmin Step Stepper
            Soluzione = Risolvi_Sistema_Lineare(w0)

            If Not (Soluzione Is Nothing) Then
                a0 = Soluzione(0)
                b0 = Soluzione(1)
                c0 = Soluzione(2)
                dfdw_out = dFdw(a0, b0, c0, w0)
                SQM_OUT = Calcola_SQM(a0, b0, c0, w0)

                ' The strict less-than keeps the earlier, smaller w0 on a tie.
                If (SQM_OUT < OutputSub(5)) Then
                    OutputSub(0) = dfdw_out
                    OutputSub(1) = w0
                    OutputSub(2) = a0
                    OutputSub(3) = b0
                    OutputSub(4) = c0
                    OutputSub(5) = SQM_OUT
                    OutputSub(6) = Xmin
                End If
            End If

        Next

        ' Only slots 0 to 6 exist in OutputSub, so OutPut_1APP slots 7 to 9 are left untouched.
        For i As Integer = 0 To 6
            OutPut_1APP(i) = OutputSub(i)
        Next

        Return OutputSub

    End Function

    '-----------------------------------------------------------
    '   Funzione di Approssimazione con controllo su errore
    '
    '   Help:
    '   Stepper -> incremento iniziale di w0 dopo ricalcolo su
    '   nuovo minimo errore
    '
    '   Errore_Massimo è la Soglia -> Che indica la condizione
    '   massima di Approssimazione.
    '
    '   Div_Max è la Condizione che indica l'incremento minimo
    '   massimo di W0
    '-----------------------------------------------------------


    Public Function Affina_Err_Min(ByVal Stepper As Single) As Single()
        ' Any runtime error below resumes at the next statement, so the method returns to the
        ' click handler rather than throwing, keeping whatever best values were already stored.
        On Error Resume Next

        Const sqm_index As Integer = 5, w0_index As Integer = 1

        Dim w0 As Double, a0 As Single, b0 As Single, c0 As Single
        Dim dfdw_out As Single, SQM_OUT As Single, Soluzione() As Single
        Dim xmin As Single = 1
        Dim inc_w0 As Single, w0_min As Single, xmin_max As Single, w0_max As Single
        Dim Err_min_sub As Single = 0, inc_xmin As Single
        Dim Out_Affinamento(8) As Single

        ' Only slots 0 to 5 get sentinels. Slot 6 is set together with any better fit, and 7 and 8
        ' are written after the loop.
        Out_Affinamento(0) = 10 ^ 20
        Out_Affinamento(1) = 10 ^ 20
        Out_Affinamento(2) = 10 ^ 20
        Out_Affinamento(3) = 10 ^ 20
        Out_Affinamento(4) = 10 ^ 20
        Out_Affinamento(5) = 10 ^ 20

        ' The coarse pass is the same as in dFdw_Err_Min, but xmin is fixed at 1, so the range is
        ' always −π to π.
        For w0 = -Math.PI / xmin To Math.PI / xmin Step Stepper
            Soluzione = Risolvi_Sistema_Lineare(w0)

            If Not (Soluzione Is Nothing) Then
                a0 = Soluzione(0)
                b0 = Soluzione(1)
                c0 = Soluzione(2)
                dfdw_out = dFdw(a0, b0, c0, w0)
                SQM_OUT = Calcola_SQM(a0, b0, c0, w0)

                If (SQM_OUT < Out_Affinamento(5)) Then
                    Out_Affinamento(0) = dfdw_out
                    Out_Affinamento(1) = w0
                    Out_Affinamento(2) = a0
                    Out_Affinamento(3) = b0
                    Out_Affinamento(4) = c0
                    Out_Affinamento(5) = SQM_OUT
                    Out_Affinamento(6) = xmin
                End If
            End If

        Next

        ' The coarse result is published before refinement, so the first list box shows it and the
        ' second shows the refined one.
        For i As Integer = 0 To 6
            OutPut_1APP(i) = Out_Affinamento(i)
        Next

        Dim inc_w0_output As Single, w0_out As Single
        inc_w0_output = Out_Affinamento(5)
        w0_out = Out_Affinamento(1)

        ' inc_w0 is the step divisor, so the steps are Stepper/10, /20, /30…. With Stepper = 1 the
        ' loop ends once the step is below 0.0001, i.e. inc_w0 > 10000, after at most 1000 passes.
        inc_w0 = 10

        ' w0_min is fixed once, but w0_max is recomputed every pass from the current best w0,
        ' taken without its sign so the range never runs backwards. Example: best w0 = 0.86 (or
        ' -0.86), Stepper = 1, xmin = 1 gives a first range of -1.86 to 1.86 in steps of 0.1.
        w0_min = -(Math.Abs(Out_Affinamento(w0_index)) + Stepper) / xmin
        xmin = 1


        Do
            ' Lets the form process messages during the long refinement; the button is off until
            ' it ends.
            Application.DoEvents()

            'Primo For: scansiona il vettore alla ricerca di un minimo
            w0_max = (Math.Abs(Out_Affinamento(w0_index)) + Stepper) / xmin
            inc_xmin = Stepper / inc_w0

            ' Out_Affinamento is never reset, so the best RMS can only fall across passes and the
            ' range follows the latest best w0.
            For w0 = w0_min To w0_max Step inc_xmin
                Soluzione = Risolvi_Sistema_Lineare(w0)
                If Not (Soluzione Is Nothing) Then
                    a0 = Soluzione(0)
                    b0 = Soluzione(1)
                    c0 = Soluzione(2)
                    dfdw_out = dFdw(a0, b0, c0, w0)
                    SQM_OUT = Calcola_SQM(a0, b0, c0, w0)

                    If (SQM_OUT < Out_Affinamento(sqm_index)) Then
                        Out_Affinamento(0) = dfdw_out
                        Out_Affinamento(w0_index) = w0
                        Out_Affinamento(2) = a0
                        Out_Affinamento(3) = b0
                        Out_Affinamento(4) = c0
                        Out_Affinamento(sqm_index) = SQM_OUT
                        Out_Affinamento(6) = xmin
                    End If
                End If

            Next

            ' Err_min_sub holds the previous pass's best RMS, starting at 0, so the first pass
            ' continues unless its RMS is ≤ 0.001. Example: 0.5 and then 0.4995 differ by 0.0005,
            ' which stops the loop.
            Err_min_sub = (Math.Abs(Out_Affinamento(sqm_index) - Err_min_sub))
            If (Err_min_sub > Errore_Massimo) Then
                Err_min_sub = Out_Affinamento(sqm_index)
                inc_w0 += 10
            Else
                Exit Do
            End If

        Loop Until ((Stepper / inc_w0) < Div_Max)

        ' After Exit Do, inc_w0 was not raised, so slot 7 is the last step scanned and slot 8 is
        ' the last RMS difference. After the Until exit, slot 7 is the unscanned step below
        ' Div_Max and slot 8 is the best RMS.
        Out_Affinamento(7) = (Stepper / inc_w0)
        Out_Affinamento(8) = Err_min_sub

        ' Slots 0 to 8 are copied, so OutPut_2APP(9) keeps its initial zero.
        For i As Integer = 0 To 8
            OutPut_2APP(i) = Out_Affinamento(i)
        Next

        Return Out_Affinamento

    End Function


    Public Sub Disegna_Grafico_2APPR()

        ' Both lists show a, b, c, df/dw, w0, RMS and xmin in that order; slots 7 and 8 of
        ' OutPut_2APP are not displayed.
        lstBox.Items.Clear()

        lstBox.Items.Add("==OUT:")
        lstBox.Items.Add("    a: " & OutPut_1APP(2))
        lstBox.Items.Add("    b: " & OutPut_1APP(3))
        lstBox.Items.Add("    c: " & OutPut_1APP(4))
        lstBox.Items.Add("df/dw: " & OutPut_1APP(0))
        lstBox.Items.Add("   w0: " & OutPut_1APP(1))
        lstBox.Items.Add("  SQM: " & OutPut_1APP(5))
        lstBox.Items.Add("min_X: " & OutPut_1APP(6))


        lstBox2.Items.Clear()

        lstBox2.Items.Add("==OUT:")
        lstBox2.Items.Add("    a: " & OutPut_2APP(2))
        lstBox2.Items.Add("    b: " & OutPut_2APP(3))
        lstBox2.Items.Add("    c: " & OutPut_2APP(4))
        lstBox2.Items.Add("df/dw: " & OutPut_2APP(0))
        lstBox2.Items.Add("   w0: " & OutPut_2APP(1))
        lstBox2.Items.Add("  SQM: " & OutPut_2APP(5))
        lstBox2.Items.Add("min_X: " & OutPut_2APP(6))

        ' The ±1e10 sentinels are replaced by the first entry. All 10001 entries are scanned, so
        ' the default data gives a range of 0 to 50000.
        Dim x_min As Single, x_max As Single
        x_min = 10 ^ 10
        x_max = -10 ^ 10

        For Each val As Single In Vettore_Ax
            If val < x_min Then
                x_min = val
            End If

            If val > x_max Then
                x_max = val
            End If
        Next

        Dim Y_Test As Double
        ' The step is 1/Numero_Punti, 0.1 with ten points, so the default data adds about 500,001
        ' points.
        For X_Test = x_min To x_max Step 1 / Numero_Punti
            ' Evaluates the refined fit, with a, b, c and w0 taken from OutPut_2APP slots 2, 3, 4
            ' and 1.
            Y_Test = OutPut_2APP(2) * Math.Sin(OutPut_2APP(1) * X_Test) + OutPut_2APP(3) * Math.Cos(OutPut_2APP(1) * X_Test) + OutPut_2APP(4)
            chartCalcolo.Series(2).Points.AddXY(X_Test, Y_Test)
        Next


    End Sub


End Class
