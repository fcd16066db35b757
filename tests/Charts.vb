Imports System.IO
Imports System.Reflection

' libgdiplus under Mono does not bear two charts measuring text on two threads at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What a host does with a chart, and what a person sees of it: its picture and its tip.
''' </summary>
Friend Module Charts

    ''' <summary>A sized chart of the named class, not yet initialized.</summary>
    Function Make(ByVal kind As String, ByVal width As Integer, ByVal height As Integer) As Object
        Dim chart As Control = CType(Activator.CreateInstance(GetType(ChartBox.BG_RangeAVGChart).Assembly.GetType("ChartBox." & kind)), Control)
        chart.Width = width
        chart.Height = height
        Return chart
    End Function

    Function Initialize(ByVal chart As Object) As Boolean
        If TypeOf chart Is ChartBox.BG_RangeAVGChart OrElse TypeOf chart Is ChartBox.BP_RangeAVGChart Then Return chart.initializeChart()
        Return chart.initializeGraphSheet()
    End Function

    ''' <summary>One day whose highest reading is value, through the chart's own AddPoint.</summary>
    Function AddDay(ByVal chart As Object, ByVal day As String, ByVal value As Single) As Boolean
        If TypeOf chart Is ChartBox.BG_RangeAVGChart Then Return chart.AddPoint(day, value, value - 50, value - 25)
        If TypeOf chart Is ChartBox.BP_RangeAVGChart Then Return chart.AddPoint(day, value, value - 20, value - 10, value - 40, value - 60, value - 50)
        If TypeOf chart Is ChartBox.BG_ScatterAVGChart Then Return chart.AddPoint(day, "08:00", value)
        Return chart.AddPoint(day, "08:00", value, value - 40)
    End Function

    ''' <summary>The saveGraph bytes of a new chart that was given only this day.</summary>
    Function OneDayPicture(ByVal kind As String, ByVal day As String, ByVal value As Single, ByVal fixedTop As Boolean) As Byte()
        Dim chart As Object = Make(kind, 300, 200)
        Initialize(chart)
        chart.IfFixMaxY = fixedTop
        AddDay(chart, day, value)
        chart.DrawGraph()
        Return chart.saveGraph()
    End Function

    Function Picture(ByVal chart As Object) As Bitmap
        Return New Bitmap(New MemoryStream(CType(chart.saveGraph(), Byte())))
    End Function

    ''' <summary>True when the pixel at (x, y) or one beside it has the colour.</summary>
    Function Near(ByVal pic As Bitmap, ByVal x As Integer, ByVal y As Integer, ByVal colour As Color) As Boolean
        For dx As Integer = -1 To 1
            For dy As Integer = -1 To 1
                If pic.GetPixel(x + dx, y + dy).ToArgb() = colour.ToArgb() Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' How many pixels in the box from (x, y), w wide and h high, are of the colour or close to
    ''' it, as the smoothed edges of text are.
    ''' </summary>
    Function Count(ByVal pic As Bitmap, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer, ByVal colour As Color) As Integer
        Dim found As Integer = 0
        For i As Integer = x To x + w - 1
            For j As Integer = y To y + h - 1
                Dim c As Color = pic.GetPixel(i, j)
                If Math.Abs(CInt(c.R) - colour.R) + Math.Abs(CInt(c.G) - colour.G) + Math.Abs(CInt(c.B) - colour.B) < 100 Then found += 1
            Next
        Next
        Return found
    End Function

    ''' <summary>The horizontal grid lines met going down column x = 52, inside the plot's frame.</summary>
    Function GridLines(ByVal pic As Bitmap, ByVal top As Integer, ByVal bottom As Integer) As Integer
        Dim lines As Integer = 0, onLine As Boolean = False
        For y As Integer = top + 1 To bottom - 1
            Dim grid As Boolean = pic.GetPixel(52, y).ToArgb() = Color.Peru.ToArgb()
            If grid AndAlso Not onLine Then lines += 1
            onLine = grid
        Next
        Return lines
    End Function

    ''' <summary>Moves the mouse to (x, y) of the chart's picture; returns the tip shown, or Nothing.</summary>
    Function Hover(ByVal chart As Control, ByVal x As Integer, ByVal y As Integer) As String
        Dim pic As Control = chart.Controls("PictureMain")
        Dim onMouseMove As MethodInfo = GetType(Control).GetMethod("OnMouseMove", BindingFlags.NonPublic Or BindingFlags.Instance)
        onMouseMove.Invoke(pic, New Object() {New MouseEventArgs(MouseButtons.None, 0, x, y, 0)})
        Dim tip As Control = chart.Controls("Label1")
        Return If(tip.Visible, tip.Text, Nothing)
    End Function

    Sub Paint(ByVal chart As Control)
        Dim onPaint As MethodInfo = GetType(Control).GetMethod("OnPaint", BindingFlags.NonPublic Or BindingFlags.Instance)
        Using canvas As New Bitmap(chart.Width, chart.Height), g As Graphics = Graphics.FromImage(canvas)
            onPaint.Invoke(chart, New Object() {New PaintEventArgs(g, chart.ClientRectangle)})
        End Using
    End Sub

End Module
