Imports ChartBox

' The plots below are 300 px high with an axis top of 300, so the value v lies on row 320 - v,
' and each day's slot is 100 px wide, centred at x = 100, 200, 300.
Public Class RangeChartTests

    <Fact>
    Public Sub BG_RangeAVGChart_DrawsBarsAveragesAndTargetBand()
        Dim chart As New BG_RangeAVGChart With {.Width = 370, .Height = 370, .MaxyDivInteger = 2, .UTarget = 140, .FTarget = 70}
        chart.initializeChart()
        chart.AddPoint("d1", 200, 100, 150)
        chart.AddPoint("d2", 180, 120, 160)
        chart.AddPoint("d3", 190, 90, 0)
        Assert.True(chart.DrawGraph())
        Dim pic As Bitmap = Picture(chart)

        Assert.True(Near(pic, 100, 130, Color.Blue))
        Assert.True(Near(pic, 100, 170, Color.Red))
        Assert.True(Near(pic, 150, 165, Color.Red))
        Assert.True(Near(pic, 60, 205, Color.Yellow))
        Assert.Equal(Color.LightYellow.ToArgb(), pic.GetPixel(60, 135).ToArgb())
        ' d3 has no average: no bar where its range would be.
        Assert.Equal(Color.LightYellow.ToArgb(), pic.GetPixel(300, 135).ToArgb())

        ' A day whose readings are all alike makes a bar of no height; the rest is still drawn.
        Dim flat As New BG_RangeAVGChart With {.Width = 270, .Height = 370, .MaxyDivInteger = 2}
        flat.initializeChart()
        flat.AddPoint("d1", 150, 150, 150)
        flat.AddPoint("d2", 180, 120, 160)
        Assert.True(flat.DrawGraph())
        Assert.True(Near(Picture(flat), 200, 160, Color.Red))
    End Sub

    <Fact>
    Public Sub BP_RangeAVGChart_DrawsBothBarsAveragesAndBands()
        Dim chart As New BP_RangeAVGChart With {.Width = 270, .Height = 370,
            .Sys_UTarget = 140, .Sys_LTarget = 90, .Dia_UTarget = 100, .Dia_LTarget = 60,
            .Dia_TargetColor = Color.Pink, .Dia_RangeBarColor = Color.Green, .Dia_AVGPointColor = Color.Purple}
        chart.initializeChart()
        chart.AddPoint("d1", 150, 120, 135, 95, 75, 85)
        chart.AddPoint("d2", 160, 130, 145, 90, 70, 80)
        Assert.True(chart.DrawGraph())
        Dim pic As Bitmap = Picture(chart)

        Assert.True(Near(pic, 100, 175, Color.Blue))
        Assert.True(Near(pic, 100, 185, Color.Red))
        Assert.True(Near(pic, 150, 180, Color.Red))
        Assert.True(Near(pic, 100, 230, Color.Green))
        Assert.True(Near(pic, 100, 235, Color.Purple))
        Assert.True(Near(pic, 150, 237, Color.Purple))
        Assert.Equal(Color.Yellow.ToArgb(), pic.GetPixel(60, 195).ToArgb())
        Assert.Equal(Color.LightGray.ToArgb(), pic.GetPixel(60, 225).ToArgb())
        Assert.Equal(Color.Pink.ToArgb(), pic.GetPixel(60, 255).ToArgb())

        ' A day whose readings are all alike makes bars of no height; the rest is still drawn.
        Dim flat As New BP_RangeAVGChart With {.Width = 270, .Height = 370}
        flat.initializeChart()
        flat.AddPoint("d1", 140, 140, 140, 90, 90, 90)
        flat.AddPoint("d2", 160, 130, 145, 90, 70, 80)
        Assert.True(flat.DrawGraph())
        Assert.True(Near(Picture(flat), 200, 175, Color.Red))
    End Sub

End Class
