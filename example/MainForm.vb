''' <summary>
''' The library's example host: one form with the four charts, each filled with a week of
''' readings once the form is shown.
''' </summary>
Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' The four chart controls live as long as the form; the constructor places them and OnShown
    ''' configures, fills and draws them.
    ''' </summary>
    Private ReadOnly bgRange As New BG_RangeAVGChart
    Private ReadOnly bpRange As New BP_RangeAVGChart
    Private ReadOnly bgScatter As New BG_ScatterAVGChart
    Private ReadOnly bpScatter As New BP_ScatterAVGChart
    ''' <summary>
    ''' The loop in OnShown runs over days.Length and uses d as the row of glucose and pressure, so
    ''' both tables need at least as many rows as there are labels here.
    ''' </summary>
    Private ReadOnly days() As String = {"12/01", "12/02", "12/03", "12/04", "12/05", "12/06", "12/07"}

    Public Shared Sub Main()
        Application.Run(New MainForm)
    End Sub

    Public Sub New()
        Text = "ChartBox example"
        ClientSize = New Size(1100, 700)
        ' The four 550 by 350 bounds tile the 1100 by 700 client area as a two-by-two grid.
        bgRange.SetBounds(0, 0, 550, 350)
        bpRange.SetBounds(550, 0, 550, 350)
        bgScatter.SetBounds(0, 350, 550, 350)
        bpScatter.SetBounds(550, 350, 550, 350)
        Controls.AddRange(New Control() {bgRange, bpRange, bgScatter, bpScatter})
    End Sub

    ''' <summary>
    ''' The charts are filled here rather than in the constructor. Each chart follows the same
    ''' order: set its properties, initialize it, add every day, then call DrawGraph.
    ''' </summary>
    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        ' Blood glucose: four readings a day, in mg/dL.
        Dim glucose(,) As Single = {{92, 145, 110, 160}, {88, 132, 121, 175}, {101, 150, 98, 140},
                                    {95, 188, 130, 122}, {84, 126, 117, 149}, {99, 170, 105, 133}, {90, 141, 112, 158}}
        ' Blood pressure: systolic and diastolic, morning and evening, in mmHg.
        Dim pressure(,) As Single = {{128, 84, 136, 88}, {122, 80, 141, 92}, {131, 86, 127, 83}, {118, 76, 138, 90},
                                     {125, 82, 133, 87}, {142, 94, 129, 85}, {120, 78, 134, 89}}

        bgRange.ShowTitle = True : bgRange.Title = "Blood glucose, daily range"
        bgRange.UTarget = 140 : bgRange.FTarget = 70
        bgRange.IfFixMaxY = False
        ' The range charts are prepared with initializeChart and the scatter charts with
        ' initializeGraphSheet. The tests check that DrawGraph returns False on a chart that was
        ' never initialized.
        bgRange.initializeChart()

        bpRange.ShowTitle = True : bpRange.Title = "Blood pressure, daily range"
        bpRange.Sys_UTarget = 140 : bpRange.Sys_LTarget = 90 : bpRange.Dia_UTarget = 100 : bpRange.Dia_LTarget = 60
        bpRange.MaxyDivInteger = 1.5
        bpRange.initializeChart()

        bgScatter.ShowTitle = True : bgScatter.Title = "Blood glucose readings"
        bgScatter.ShowLegend = True : bgScatter.BGLegend = "Reading" : bgScatter.BGAVGLegend = "Daily average"
        bgScatter.UTarget = 140 : bgScatter.FTarget = 70
        bgScatter.MaxyDivInteger = 2
        bgScatter.initializeGraphSheet()

        bpScatter.ShowTitle = True : bpScatter.Title = "Blood pressure readings"
        bpScatter.ShowLegend = True
        bpScatter.SysLegend = "Systolic" : bpScatter.DiaLegend = "Diastolic"
        bpScatter.SysAVGLegend = "Systolic average" : bpScatter.DiaAVGLegend = "Diastolic average"
        bpScatter.Sys_UTarget = 140 : bpScatter.Sys_LTarget = 90 : bpScatter.Dia_UTarget = 100 : bpScatter.Dia_LTarget = 60
        bpScatter.IfFixMaxY = False
        bpScatter.initializeGraphSheet()

        For d As Integer = 0 To days.Length - 1
            ' Row d is reduced with LINQ. For the first row {92, 145, 110, 160} the bar goes from
            ' 92 to 160 with average 126.75.
            Dim bg() As Single = {glucose(d, 0), glucose(d, 1), glucose(d, 2), glucose(d, 3)}
            bgRange.AddPoint(days(d), bg.Max, bg.Min, bg.Average)
            For r As Integer = 0 To bg.Length - 1
                ' The four readings are labelled 07:00, 11:00, 15:00 and 19:00.
                bgScatter.AddPoint(days(d), (7 + r * 4) & ":00", bg(r))
            Next
            bgScatter.AddAVGPoint(bg.Average)

            ' Columns 0 and 2 are the systolic pair and columns 1 and 3 the diastolic pair. For
            ' the first row this gives systolic 128 to 136 (average 132) and diastolic 84 to 88
            ' (average 86).
            Dim sys() As Single = {pressure(d, 0), pressure(d, 2)}
            Dim dia() As Single = {pressure(d, 1), pressure(d, 3)}
            bpRange.AddPoint(days(d), sys.Max, sys.Min, sys.Average, dia.Max, dia.Min, dia.Average)
            bpScatter.AddPoint(days(d), "08:00", sys(0), dia(0))
            bpScatter.AddPoint(days(d), "20:00", sys(1), dia(1))
            bpScatter.AddAVGPoint(sys.Average, dia.Average)
        Next

        ' Drawing waits until all seven days are added to every chart.
        bgRange.DrawGraph()
        bpRange.DrawGraph()
        bgScatter.DrawGraph()
        bpScatter.DrawGraph()
    End Sub
End Class
