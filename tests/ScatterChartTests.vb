Imports ChartBox

' The plots below are 300 px high with an axis top of 300, so the value v lies on row 320 - v,
' and two days make two slots 100 px wide, centred at x = 100 and 200.
Public Class ScatterChartTests

    <Fact>
    Public Sub BG_ScatterAVGChart_Mode1_DrawsReadingsAveragesTrendsAndLegend()
        Dim chart As New BG_ScatterAVGChart With {.Width = 270, .Height = 410, .MaxyDivInteger = 2, .ShowLegend = True}
        chart.initializeGraphSheet()
        chart.AddPoint("d1", "07:00", 90)
        chart.AddPoint("d1", "12:00", 150)
        chart.AddPoint("d1", "18:00", 170)
        chart.AddPoint("d2", "07:00", 110)
        chart.AddAVGPoint(130)
        chart.AddAVGPoint(110)
        For Each d As String In {"d1", "d2"}
            chart.Add_Avg_Line_Point1(d, "", 280)
            chart.Add_Avg_Line_Point2(d, "", 260)
            chart.Add_Avg_Line_Point3(d, "", 240)
            chart.Add_Avg_Line_Point4(d, "", 220)
        Next
        Assert.True(chart.DrawGraph())
        Dim pic As Bitmap = Picture(chart)

        ' Three readings spread at 25, 50 and 75 px across the first slot.
        Assert.True(Near(pic, 76, 231, Color.Blue))
        Assert.True(Near(pic, 126, 151, Color.Blue))
        Assert.True(Near(pic, 100, 190, Color.Red))
        Assert.True(Near(pic, 200, 210, Color.Red))
        Assert.True(Near(pic, 148, 200, Color.Red))
        Assert.True(Near(pic, 150, 40, Color.Red))
        Assert.True(Near(pic, 150, 60, Color.Green))
        Assert.True(Near(pic, 150, 80, Color.Purple))
        Assert.True(Near(pic, 150, 100, Color.DarkRed))
        ' The legend's reading dot and average square.
        Assert.True(Near(pic, 54, 386, Color.Blue))
        Assert.True(Near(pic, 162, 386, Color.Red))

        ' A trend value of 0 leaves a gap, and the segments after it stay on their own days.
        Dim gap As New BG_ScatterAVGChart With {.Width = 470, .Height = 370, .MaxyDivInteger = 2}
        gap.initializeGraphSheet()
        Dim trend() As Single = {280, 0, 260, 240}
        For d As Integer = 0 To 3
            gap.AddPoint("d" & d, "07:00", 100)
            gap.Add_Avg_Line_Point1("d" & d, "", trend(d))
        Next
        Assert.True(gap.DrawGraph())
        Dim gapPic As Bitmap = Picture(gap)
        Assert.False(Near(gapPic, 148, 50, Color.Red))
        Assert.True(Near(gapPic, 348, 70, Color.Red))
    End Sub

    <Fact>
    Public Sub BG_ScatterAVGChart_Mode2_DrawsMaxMinArrowsToAverages()
        Dim chart As New BG_ScatterAVGChart With {.Width = 270, .Height = 370, .MaxyDivInteger = 2, .Draw_normal_GLU_type = 2}
        chart.initializeGraphSheet()
        chart.AddPoint("d1", "07:00", 150)
        chart.AddPoint("d2", "07:00", 120)
        chart.AddAVGPoint(150)
        chart.AddAVGPoint(120)
        chart.Add_Max_Min_GLU_Point(220, 90)
        chart.Add_Max_Min_GLU_Point(200, 60)
        Assert.True(chart.DrawGraph())
        Dim pic As Bitmap = Picture(chart)

        ' Day 1 is drawn on x = 96: the arrow at 220 with its barbs, the one at 90, the lines to
        ' the average at 150.
        Assert.True(Near(pic, 96, 102, Color.Red))
        Assert.True(Near(pic, 101, 100, Color.Red))
        Assert.True(Near(pic, 91, 100, Color.Red))
        Assert.True(Near(pic, 96, 130, Color.Red))
        Assert.True(Near(pic, 96, 232, Color.Green))
        Assert.True(Near(pic, 96, 200, Color.Green))
        Assert.True(Near(pic, 94, 170, Color.Blue))
        ' The values: 220 above its arrow, 90 beside its own, the average 150 right of its square.
        Assert.NotEqual(0, Count(pic, 84, 84, 26, 12, Color.Black))
        Assert.NotEqual(0, Count(pic, 84, 230, 26, 12, Color.Black))
        Assert.NotEqual(0, Count(pic, 104, 162, 26, 12, Color.Blue))
    End Sub

    <Fact>
    Public Sub BP_ScatterAVGChart_Mode1_DrawsReadingsAveragesAndLegend()
        Dim chart As New BP_ScatterAVGChart With {.Width = 270, .Height = 430, .ShowLegend = True}
        chart.initializeGraphSheet()
        chart.AddPoint("d1", "08:00", 120, 80)
        chart.AddPoint("d1", "20:00", 140, 90)
        chart.AddPoint("d2", "08:00", 130, 85)
        chart.AddPoint("d2", "20:00", 150, 95)
        chart.AddAVGPoint(130, 85)
        chart.AddAVGPoint(140, 90)
        Assert.True(chart.DrawGraph())
        Dim pic As Bitmap = Picture(chart)

        ' The first reading of day 1, a third into the slot: systolic dot and diastolic triangle.
        Assert.True(Near(pic, 84, 201, Color.Blue))
        Assert.True(Near(pic, 83, 241, Color.Green))
        ' The averages and the lines joining them.
        Assert.True(Near(pic, 100, 190, Color.Red))
        Assert.True(Near(pic, 148, 185, Color.Red))
        Assert.True(Near(pic, 100, 235, Color.DarkBlue))
        Assert.True(Near(pic, 148, 232, Color.DarkBlue))
        ' The legend: systolic dot, diastolic triangle, and the two average symbols.
        Assert.True(Near(pic, 54, 386, Color.Blue))
        Assert.True(Near(pic, 54, 410, Color.Green))
        Assert.True(Near(pic, 210, 386, Color.Red))
        Assert.True(Near(pic, 211, 409, Color.Indigo))

        ' An average above the axis top is drawn there as a square, and its tip keeps its value.
        Dim high As New BP_ScatterAVGChart With {.Width = 270, .Height = 370}
        high.initializeGraphSheet()
        high.AddPoint("d1", "08:00", 120, 80)
        high.AddPoint("d2", "08:00", 130, 85)
        high.AddAVGPoint(130, 85)
        high.AddAVGPoint(320, 90)
        Assert.True(high.DrawGraph())
        Assert.True(Near(Picture(high), 196, 16, Color.Red))
        Assert.Equal("320", Hover(high, 200, 20))
    End Sub

    <Fact>
    Public Sub BP_ScatterAVGChart_Mode2_DrawsBloodPressureWhiskers()
        Dim chart As New BP_ScatterAVGChart With {.Width = 270, .Height = 370, .Draw_normal_AVG_type = 2}
        chart.initializeGraphSheet()
        chart.AddPoint("d1", "08:00", 130, 80)
        chart.AddPoint("d2", "08:00", 135, 85)
        chart.AddAVGPoint(130, 80)
        chart.AddAVGPoint(135, 85)
        chart.Add_Max_Min_SYS_Point(160, 100)
        chart.Add_Max_Min_SYS_Point(165, 105)
        chart.Add_Max_Min_DIA_Point(100, 60)
        chart.Add_Max_Min_DIA_Point(105, 65)
        Assert.True(chart.DrawGraph())
        Dim pic As Bitmap = Picture(chart)

        ' Day 1: systolic on x = 86, diastolic on x = 106.
        Assert.True(Near(pic, 86, 162, Color.Red))
        Assert.True(Near(pic, 86, 175, Color.Red))
        Assert.True(Near(pic, 86, 205, Color.Green))
        Assert.True(Near(pic, 86, 192, Color.Blue))
        Assert.True(Near(pic, 106, 222, Color.Red))
        Assert.True(Near(pic, 106, 230, Color.Red))
        Assert.True(Near(pic, 106, 250, Color.Green))
        Assert.True(Near(pic, 106, 242, Color.Blue))
    End Sub

    <Fact>
    Public Sub BP_ScatterAVGChart_Mode3_DrawsHeartRateReadingsAndAverages()
        Dim chart As New BP_ScatterAVGChart With {.Width = 270, .Height = 370, .Draw_normal_AVG_type = 3}
        chart.initializeGraphSheet()
        chart.AddPoint("d1", "08:00", 130, 80)
        chart.AddPoint("d2", "08:00", 135, 85)
        chart.AddPoint_HeartBeat("d1", "08:00", 70)
        chart.AddPoint_HeartBeat("d1", "20:00", 80)
        chart.AddPoint_HeartBeat("d2", "08:00", 95)
        chart.Add_HeartBeatPoint_AVG_Point(75)
        chart.Add_HeartBeatPoint_AVG_Point(95)
        Assert.True(chart.DrawGraph())
        Dim pic As Bitmap = Picture(chart)

        Assert.True(Near(pic, 84, 251, Color.LightSeaGreen))
        Assert.True(Near(pic, 100, 245, Color.DarkBlue))
        Assert.True(Near(pic, 148, 235, Color.DarkBlue))
        ' Blood-pressure readings are not drawn in this mode.
        Assert.Equal(0, Count(pic, 51, 21, 218, 200, Color.Blue))

        ' With heart-rate readings alone, their days make the columns.
        Dim alone As New BP_ScatterAVGChart With {.Width = 270, .Height = 370, .Draw_normal_AVG_type = 3}
        alone.initializeGraphSheet()
        alone.AddPoint_HeartBeat("d1", "08:00", 70)
        alone.AddPoint_HeartBeat("d2", "08:00", 95)
        alone.Add_HeartBeatPoint_AVG_Point(70)
        alone.Add_HeartBeatPoint_AVG_Point(95)
        Assert.True(alone.DrawGraph())
        Assert.True(Near(Picture(alone), 100, 250, Color.LightSeaGreen))
    End Sub

    <Fact>
    Public Sub BP_ScatterAVGChart_Mode4_DrawsHeartRateWhiskers()
        Dim chart As New BP_ScatterAVGChart With {.Width = 270, .Height = 370, .Draw_normal_AVG_type = 4}
        chart.initializeGraphSheet()
        chart.AddPoint("d1", "08:00", 130, 80)
        chart.AddPoint("d2", "08:00", 135, 85)
        chart.Add_HeartBeatPoint_AVG_Point(75)
        chart.Add_HeartBeatPoint_AVG_Point(80)
        chart.Add_HeartBeatPoint_Max_Point(95)
        chart.Add_HeartBeatPoint_Max_Point(100)
        chart.Add_HeartBeatPoint_Min_Point(60)
        chart.Add_HeartBeatPoint_Min_Point(65)
        Assert.True(chart.DrawGraph())
        Dim pic As Bitmap = Picture(chart)

        Assert.True(Near(pic, 96, 227, Color.Red))
        Assert.True(Near(pic, 96, 235, Color.Red))
        Assert.True(Near(pic, 96, 255, Color.Green))
        Assert.True(Near(pic, 96, 247, Color.Blue))
    End Sub

End Class
