' Stand-in for System.Windows.Forms.DataVisualization, not implemented under Mono: a Chart
' control whose series hold the points added to them and are drawn as lines, scaled together
' to the control.
Namespace Global.System.Windows.Forms.DataVisualization.Charting
    Friend Class Chart
        Inherits Control

        ''' <summary>
        ''' ChartAreas are never read here: every series shares one plot that fills the control.
        ''' </summary>
        Public ReadOnly ChartAreas As New List(Of ChartArea)
        Public ReadOnly Series As New SeriesCollection(Me)

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            e.Graphics.Clear(Color.White)
            Dim all As New List(Of PointF)
            For Each s As Series In Series
                all.AddRange(s.Points)
            Next
            If all.Count < 2 Then Exit Sub
            Dim xMin As Single = all.Min(Function(p) p.X), xMax As Single = all.Max(Function(p) p.X)
            Dim yMin As Single = all.Min(Function(p) p.Y), yMax As Single = all.Max(Function(p) p.Y)
            Dim sx As Single = (Width - 20) / Math.Max(xMax - xMin, Single.Epsilon)
            Dim sy As Single = (Height - 20) / Math.Max(yMax - yMin, Single.Epsilon)
            For Each s As Series In Series
                If s.Points.Count < 2 Then Continue For
                Dim pts() As PointF = s.Points.Select(Function(p) New PointF(10 + (p.X - xMin) * sx, Height - 10 - (p.Y - yMin) * sy)).ToArray()
                e.Graphics.DrawLines(New Pen(s.Color), pts)
            Next
        End Sub
    End Class

    Friend Class ChartArea
    End Class

    Friend Enum SeriesChartType
        Line
    End Enum

    ''' <summary>
    ''' The chart's series; a point added to one of them redraws the chart.
    ''' </summary>
    Friend Class SeriesCollection
        Inherits ObjectModel.Collection(Of Series)
        Private chart As Chart

        Public Sub New(ByVal owner As Chart)
            chart = owner
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As Series)
            item.Points.chart = chart
            MyBase.InsertItem(index, item)
        End Sub
    End Class

    Friend Class Series
        Public ReadOnly Points As New DataPointCollection
        ''' <summary>
        ''' ChartType is never read here and every series is drawn as lines, unlike the library,
        ''' which draws each series as its chosen chart type.
        ''' </summary>
        Public ChartType As SeriesChartType
        Public Color As Color = Color.Blue
    End Class

    Friend Class DataPointCollection
        Inherits List(Of PointF)
        Friend chart As Chart

        Public Sub AddXY(ByVal x As Double, ByVal y As Double)
            Add(New PointF(CSng(x), CSng(y)))
            If chart IsNot Nothing Then chart.Invalidate()
        End Sub
    End Class
End Namespace
