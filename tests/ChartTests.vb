Imports ChartBox

''' <summary>What every chart does for its host: tips, its picture, clearing, its Y axis, redrawing.</summary>
Public Class ChartTests

    ''' <summary>
    ''' Each class name is wrapped in a one-element array, the row shape MemberData needs. Make
    ''' resolves the name inside the ChartBox namespace.
    ''' </summary>
    Public Shared ReadOnly Property Kinds As IEnumerable(Of Object())
        Get
            Return {"BG_RangeAVGChart", "BP_RangeAVGChart", "BG_ScatterAVGChart", "BP_ScatterAVGChart"}.Select(Function(kind) New Object() {kind})
        End Get
    End Property

    <Fact>
    Public Sub Hover_ShowsTheTipOfABarOrReadingAndHidesItElsewhere()
        Dim bgRange As New BG_RangeAVGChart With {.Width = 270, .Height = 370, .MaxyDivInteger = 2}
        bgRange.initializeChart()
        bgRange.AddPoint("d1", 200, 100, 150)
        bgRange.AddPoint("d2", 180, 120, 160)
        bgRange.DrawGraph()
        ' With rows at 320 - v, row 150 is the value 170, which lies inside d1's bar from 100 to
        ' 200. The point (60, 60) is off every bar, so the tip is hidden.
        Assert.Equal("Maximum:200" & vbCrLf & "Minimum:100" & vbCrLf & "Average:150", Hover(bgRange, 100, 150))
        Assert.Null(Hover(bgRange, 60, 60))

        Dim bpRange As New BP_RangeAVGChart With {.Width = 270, .Height = 370}
        bpRange.initializeChart()
        bpRange.AddPoint("d1", 150, 120, 135, 95, 75, 85)
        bpRange.AddPoint("d2", 160, 130, 145, 90, 70, 80)
        bpRange.DrawGraph()
        ' Row 230 is 90, which falls only inside d1's diastolic range of 75 to 95, so the tip
        ' shows the diastolic figures.
        Assert.Equal("Maximum:95" & vbNewLine & "Minimum:75" & vbNewLine & "Average:85", Hover(bpRange, 100, 230))
        Assert.Null(Hover(bpRange, 60, 60))

        Dim bgScatter As New BG_ScatterAVGChart With {.Width = 270, .Height = 370, .MaxyDivInteger = 2}
        bgScatter.initializeGraphSheet()
        bgScatter.AddPoint("d1", "07:00", 90)
        bgScatter.AddPoint("d1", "12:00", 150)
        bgScatter.AddPoint("d1", "18:00", 170)
        bgScatter.AddAVGPoint(130)
        bgScatter.DrawGraph()
        ' With one day the slot spans the whole 200 px plot. The first of three readings sits a
        ' quarter across, near x = 100, and the average sits at the centre, x = 150, row 320 - 130
        ' = 190.
        Assert.Equal("07:00 90", Hover(bgScatter, 99, 229))
        Assert.Equal("130", Hover(bgScatter, 150, 190))
        Assert.Null(Hover(bgScatter, 60, 60))

        Dim bpScatter As New BP_ScatterAVGChart With {.Width = 270, .Height = 370}
        bpScatter.initializeGraphSheet()
        bpScatter.AddPoint("d1", "08:00", 120, 80)
        bpScatter.AddPoint("d1", "20:00", 140, 90)
        bpScatter.AddPoint("d2", "08:00", 130, 85)
        bpScatter.AddAVGPoint(130, 85)
        bpScatter.AddAVGPoint(140, 90)
        bpScatter.DrawGraph()
        ' Day d1 has two readings, so the first sits a third into the 100 px slot, near x = 83.
        ' Systolic 120 is on row 200 and diastolic 80 on row 240.
        Assert.Equal("08:00 120", Hover(bpScatter, 83, 200))
        Assert.Equal("08:00 80", Hover(bpScatter, 83, 240))
        Assert.Equal("130", Hover(bpScatter, 100, 190))
        Assert.Null(Hover(bpScatter, 60, 60))
    End Sub

    <Fact>
    Public Sub BP_ScatterAVGChart_Mode2_ShowsEachAverageTipOnItsMarker()
        ' In mode 2 a single day's plot is 100 px wide and centred at 100. The systolic markers go
        ' on x = 86 and the diastolic markers on x = 106.
        Dim chart As New BP_ScatterAVGChart With {.Width = 170, .Height = 370, .Draw_normal_AVG_type = 2}
        chart.initializeGraphSheet()
        chart.AddPoint("d1", "08:00", 130, 80)
        chart.AddAVGPoint(130, 80)
        chart.Add_Max_Min_SYS_Point(160, 100)
        chart.Add_Max_Min_DIA_Point(100, 60)
        chart.DrawGraph()
        Assert.Equal("130", Hover(chart, 86, 190))
        Assert.Equal("80", Hover(chart, 106, 240))
    End Sub

    <Theory, MemberData(NameOf(Kinds))>
    Public Sub SaveGraph_ReturnsACompleteBmpFileOfTheChart(ByVal kind As String)
        Dim chart As Object = Make(kind, 300, 200)
        Initialize(chart)
        AddDay(chart, "d1", 120)
        chart.DrawGraph()
        Dim bytes() As Byte = chart.saveGraph()

        Assert.Equal("BM", Text.Encoding.ASCII.GetString(bytes, 0, 2))
        Assert.Equal(bytes.Length, BitConverter.ToInt32(bytes, 2))
        Dim pic As New Bitmap(New IO.MemoryStream(bytes))
        Assert.Equal(New Size(300, 200), pic.Size)
        Assert.Equal(Color.LightGreen.ToArgb(), pic.GetPixel(2, 2).ToArgb())
    End Sub

    <Theory, MemberData(NameOf(Kinds))>
    Public Sub ClearData_EmptiesTheChartSoTheNextPointsAreDrawnAlone(ByVal kind As String)
        Dim chart As Object = Make(kind, 300, 200)
        Initialize(chart)
        chart.IfFixMaxY = False
        AddDay(chart, "d1", 437)
        AddDay(chart, "d2", 300)
        chart.DrawGraph()
        chart.clearData()
        AddDay(chart, "d3", 95)
        chart.DrawGraph()
        Assert.Equal(OneDayPicture(kind, "d3", 95, False), CType(chart.saveGraph(), Byte()))
    End Sub

    <Theory, MemberData(NameOf(Kinds))>
    Public Sub Paint_ShowsThePlaceholderUntilInitializedThenThePicture(ByVal kind As String)
        Dim chart As Control = Make(kind, 300, 200)
        Paint(chart)
        Assert.True(chart.Controls("lblDesc").Visible)
        Assert.Contains("Not Initialized", chart.Controls("lblDesc").Text)

        Initialize(chart)
        Paint(chart)
        Assert.False(chart.Controls("lblDesc").Visible)
        Assert.True(chart.Controls("PictureMain").Visible)
    End Sub

    ' A plot 300 px high; the count is of the grid lines strictly between 0 and the axis top.
    <Theory>
    <InlineData("BG_RangeAVGChart", True, 2, 250, 14)>
    <InlineData("BG_RangeAVGChart", False, 1, 437, 24)>
    <InlineData("BP_RangeAVGChart", True, 2, 120, 7)>
    <InlineData("BP_RangeAVGChart", False, 1, 137, 9)>
    <InlineData("BG_ScatterAVGChart", True, 2, 250, 11)>
    <InlineData("BG_ScatterAVGChart", False, 1, 250, 15)>
    <InlineData("BP_ScatterAVGChart", True, 2, 120, 14)>
    <InlineData("BP_ScatterAVGChart", False, 1, 137, 9)>
    Public Sub YAxis_TopIsFixedByMaxyDivIntegerOrFollowsTheReadings(ByVal kind As String, ByVal fixedTop As Boolean, ByVal divider As Single, ByVal highest As Single, ByVal lines As Integer)
        ' Grid lines are counted down column 52 between rows 20 and 320. With fixedTop the axis
        ' top depends on the divider; otherwise it follows the highest reading.
        Dim chart As Object = Make(kind, 270, 370)
        Initialize(chart)
        chart.IfFixMaxY = fixedTop
        chart.MaxyDivInteger = divider
        AddDay(chart, "d1", highest)
        Assert.True(chart.DrawGraph())
        Assert.Equal(lines, GridLines(Picture(chart), 20, 320))
    End Sub

    <Theory, MemberData(NameOf(Kinds))>
    Public Sub DrawGraph_BeforeInitialization_ReturnsFalse(ByVal kind As String)
        Dim chart As Object = Make(kind, 300, 200)
        AddDay(chart, "d1", 120)
        ' No initialize call is made here, so DrawGraph reports failure instead of drawing.
        Assert.False(chart.DrawGraph())
    End Sub

    <Theory, MemberData(NameOf(Kinds))>
    Public Sub AddPoint_AboveUInt16_ReturnsFalseAndAddsNothing(ByVal kind As String)
        Dim chart As Object = Make(kind, 300, 200)
        Initialize(chart)
        ' 70000 is above UInt16.MaxValue, 65535. The later byte equality with a one-day chart
        ' shows the rejected day left nothing behind.
        Assert.False(AddDay(chart, "d1", 70000))
        AddDay(chart, "d2", 120)
        chart.DrawGraph()
        Assert.Equal(OneDayPicture(kind, "d2", 120, True), CType(chart.saveGraph(), Byte()))
    End Sub

    <Theory, MemberData(NameOf(Kinds))>
    Public Sub DrawGraph_Again_DrawsTheSameTitledChart(ByVal kind As String)
        Dim chart As Object = Make(kind, 500, 320)
        Initialize(chart)
        chart.ShowTitle = True
        chart.Title = "Week"
        chart.ShowLegend = True
        chart.IfFixMaxY = False
        AddDay(chart, "d1", 137)
        chart.DrawGraph()
        Dim first() As Byte = chart.saveGraph()
        chart.DrawGraph()

        ' A second DrawGraph must reproduce the first picture exactly, so redrawing does not stack
        ' the title, the legend or the axis.
        Assert.Equal(first, CType(chart.saveGraph(), Byte()))
        ' The plot's frame starts below the 20 px title band.
        Assert.Equal(Color.Black.ToArgb(), Picture(chart).GetPixel(60, 40).ToArgb())
    End Sub

    <Fact>
    Public Sub BP_ScatterAVGChart_DrawGraph_Again_KeepsTheLabelStep()
        ' Three further redraws with MaxyDivInteger 2 must each match the first picture, so the
        ' label step stays the same across calls.
        Dim chart As New BP_ScatterAVGChart With {.Width = 270, .Height = 370, .MaxyDivInteger = 2}
        chart.initializeGraphSheet()
        chart.AddPoint("d1", "08:00", 120, 80)
        chart.DrawGraph()
        Dim first() As Byte = chart.saveGraph()
        For redraw As Integer = 1 To 3
            chart.DrawGraph()
            Assert.Equal(first, chart.saveGraph())
        Next
    End Sub

End Class
