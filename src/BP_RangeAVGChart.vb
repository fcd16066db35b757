' Draws a two-series range-and-average chart onto an off-screen bitmap, shows it inside the
' control, and gives hover text for each range bar. initializeChart must run first: it creates the
' bitmap, graphics, pen, font and brush that every later drawing call reuses. AddPoint appends one
' record per x slot and raises Yscale_Max to the largest maximum seen. DrawGraph then paints the
' title, plot area, target bands, grid, bars and average dots into the bitmap, and fills HPoint
' with a tooltip string for every bar pixel. The Paint handler puts the bitmap into PictureMain,
' MouseMove looks the cursor up in HPoint, saveGraph exports the same bitmap as BMP bytes, and
' clearData empties the records, tooltips and scale.
<Serializable()> _
<ComClass()> _
Partial Public Class BP_RangeAVGChart

#Region "Struct DataPoint"
    'Declare Structure
    Private Structure PointData
        ''' <summary>
        ''' One record per x slot, stored in AddPoint order and drawn left to right. A series whose
        ''' AVG is zero or below gets no bar, dot, tooltip or connecting line in that slot.
        ''' </summary>
        Dim XLabel As String
        Dim Sys_Max As Single
        Dim Sys_Min As Single
        Dim Sys_AVG As Single
        Dim Dia_Max As Single
        Dim Dia_Min As Single
        Dim Dia_AVG As Single
    End Structure
#End Region
#Region "Variable"
    ''' <summary>
    ''' Number of x slots. DrawGraph overwrites it with the record count before any layout, so this
    ''' default of 3 is never used for drawing.
    ''' </summary>
    Private Xscale_Max As UInt16 = 3
    ''' <summary>
    ''' Holds the largest Sys_Max or Dia_Max seen by AddPoint, rounded to whole units. During
    ''' DrawGraph it is replaced by the axis top from MaxY and restored afterwards, so between draws
    ''' it still means the data maximum.
    ''' </summary>
    Private Yscale_Max As UInt16 = 0
    ''' <summary>
    ''' Pixels per x slot and pixels per y unit. DrawGraph sets them before any data is plotted, and
    ''' YAxisPoint reads YPoint.
    ''' </summary>
    Private XPoint, YPoint As Single
    ''' <summary>
    ''' Margins in pixels between the control edge and the plot area, in the order top, bottom,
    ''' left, right. The bottom and left margins leave room for the x labels and for the y numbers
    ''' and caption.
    ''' </summary>
    Private UBoundary As Single = 20
    Private DBoundary As Single = 50
    Private LBoundary As Single = 50
    Private RBoundary As Single = 20

    'Define Control Properties
    Public XGrid As Boolean = True
    Public YGrid As Boolean = True
    ''' <summary>
    ''' Step between y labels and horizontal grid lines, in data units. With the fixed top of 300
    ''' and a step of 20 it gives 16 lines, from 0 through 300. It must be above zero for the label
    ''' loop to advance.
    ''' </summary>
    Public YUnitLabel As UInt16 = 20
    ''' <summary>
    ''' Target bands in data units. Each upper value must exceed its lower one for the band to get a
    ''' positive height, and with all four at zero no band shows.
    ''' </summary>
    Public Sys_UTarget, Sys_LTarget, Dia_UTarget, Dia_LTarget As UInt16
    Public fontSize As Single = 8
    Public AVGPointSize As UInt16 = 3
    Public RangeBarSize As UInt16 = 4
    Public ShowBorder As Boolean = True
    Public ShowTitle As Boolean = False
    Public TitleHeight As UInt16 = 20
    Public TitleFontSize As UInt16 = 10
    Public Title As String = ""
    Public ShowLegend As Boolean = False
    Public XLabel As String = ""
    Public YLabel As String = ""

    'Member Variables
    Private IfInitializedSheet As Boolean = False
    ''' <summary>
    ''' When True, the y axis top is 300 / MaxyDivInteger whatever the data holds. When False, MaxY
    ''' derives the top from the data maximum.
    ''' </summary>
    Public IfFixMaxY As Boolean = True
    Public GridColor As System.Drawing.Color = Color.Peru, AxisColor As System.Drawing.Color = Color.Black, LabelColor As System.Drawing.Color = Color.Black, UnitTitleColor As System.Drawing.Color = Color.Black
    Public PicColor As System.Drawing.Color = Color.LightGreen, ChartColor As System.Drawing.Color = Color.LightYellow
    Public Sys_TargetColor As System.Drawing.Color = Color.Yellow, Sys_RangeBarColor As System.Drawing.Color = Color.Blue, Sys_AVGPointColor As System.Drawing.Color = Color.Red
    Public Dia_TargetColor As System.Drawing.Color = Color.Yellow, Dia_RangeBarColor As System.Drawing.Color = Color.Blue, Dia_AVGPointColor As System.Drawing.Color = Color.Red
    Public Over_TargetColor As System.Drawing.Color = Color.LightGray
    Public TitleBackColor As System.Drawing.Color = Color.Blue, TitleFontColor As System.Drawing.Color = Color.White

    'Declare private variables
    Private oG As Graphics
    ''' <summary>
    ''' The single drawing surface: DrawGraph paints into it, the Paint handler shows it and
    ''' saveGraph exports it. Its size is fixed when initializeChart runs.
    ''' </summary>
    Private oGraph As Bitmap
    ''' <summary>
    ''' One pen and one brush are shared by all drawing steps, so every step sets their colour
    ''' before it draws.
    ''' </summary>
    Private oPen As Pen
    Private oFont As Font
    Private oSolidBrush As SolidBrush
    'Declare HashTable
    Private HPoint As Hashtable = New Hashtable


    'Declare List Object
    Private PDataList As New List(Of PointData)
    ''' <summary>
    ''' Divisor for the fixed axis top: 2 gives 150, and 7 gives 300 / 7, which is rounded to 43.
    ''' </summary>
    Public MaxyDivInteger As Single = 1
#End Region
#Region "Public Functions"
    ''' <summary>
    ''' Empties the records, the tooltip pixels and the scale maximum but keeps the bitmap and
    ''' drawing objects, so AddPoint and DrawGraph can follow without calling initializeChart again.
    ''' </summary>
    Public Function clearData() As Boolean
        ' Resets the data maximum so that the following AddPoint calls rebuild it from scratch.
        Yscale_Max = 0
        'Clear HashTable
        HPoint.Clear()
        'Clear List Object
        PDataList.Clear()
        ' Clears only the bitmap, if initializeChart made one. The picture stays blank until
        ' DrawGraph runs again.
        If Not IsNothing(oG) Then
            oG.Clear(PicColor)
            oG.Flush()
        End If
        Me.Invalidate()
        Return True
    End Function
    ''' <summary>
    ''' Creates the bitmap at the control's current size, along with the shared graphics, pen, font
    ''' and brush, and stretches PictureMain over the whole control. It must run before DrawGraph or
    ''' saveGraph, and again after a resize or a fontSize change, since both are read only here.
    ''' Returns False if any creation throws, for example a Bitmap of zero width or height.
    ''' </summary>
    Public Function initializeChart() As Boolean
        Try
            'Create Bitmap
            oGraph = New Bitmap(Me.Width, Me.Height, Imaging.PixelFormat.Format32bppArgb)
            oG = Graphics.FromImage(oGraph)
            oPen = New Pen(Color.Black)
            oFont = New Font("Verdana", fontSize, FontStyle.Regular)
            oSolidBrush = New SolidBrush(Color.Black)

            PictureMain.Left = 0
            PictureMain.Top = 0
            PictureMain.Width = Me.Width
            PictureMain.Height = Me.Height

            oG.Flush()
            Me.Invalidate()

            IfInitializedSheet = True
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Repaints the whole bitmap from PDataList and rebuilds the tooltip map, but does not
    ''' invalidate the control itself. Any exception is printed to debug output and returns False,
    ''' leaving whatever was drawn so far on the bitmap.
    ''' </summary>
    Public Function DrawGraph() As Boolean
        ' The title and the axis top change these for this call only, so each call lays out alike.
        Dim savedUBoundary As Single = UBoundary, savedYscale_Max As UInt16 = Yscale_Max
        Try
            ' The tips of the last draw go with its picture.
            HPoint.Clear()
            PictureMain.BackColor = PicColor
            'Define Canvas
            oSolidBrush.Color = PicColor
            ' Filling the whole bitmap wipes the previous draw, so every element is repainted on
            ' each call.
            oG.FillRectangle(oSolidBrush, 0, 0, PictureMain.Width, PictureMain.Height)
            'Paint Title
            If ShowTitle = True Then
                oSolidBrush.Color = TitleBackColor
                oG.FillRectangle(oSolidBrush, 0, 0, PictureMain.Width, TitleHeight)
                ' Moves the plot area below the title band; with the defaults the top margin goes
                ' from 20 to 40.
                UBoundary += TitleHeight
                oSolidBrush.Color = TitleFontColor
                'Show the string
                Dim oTitleFont As New Font("Arial", TitleFontSize, FontStyle.Bold)
                Dim tWidth, tHeight, tXAxis, tYAxis As Single
                tWidth = oG.MeasureString(Title, oTitleFont).Width
                'Determine Location of horizontal unit caption
                tXAxis = PictureMain.Width / 2 - tWidth / 2
                tHeight = oG.MeasureString(Title, oTitleFont).Height
                ' Centres the title text vertically within the band.
                tYAxis = TitleHeight / 2 - tHeight / 2
                oG.DrawString(Title, oTitleFont, oSolidBrush, tXAxis, tYAxis)
                oTitleFont.Dispose()
            End If
            'Paint Border
            If ShowBorder = True Then
                oPen.Color = Color.Black
                ' Width and height minus one keep the right and bottom border lines inside the
                ' bitmap.
                oG.DrawRectangle(oPen, 0, 0, PictureMain.Width - 1, PictureMain.Height - 1)
            End If

            'Paint Chart Area
            oSolidBrush.Color = ChartColor
            ' The plot area spans the control minus the four margins, and every later coordinate
            ' is measured inside it.
            oG.FillRectangle(oSolidBrush, LBoundary, UBoundary, PictureMain.Width - (LBoundary + RBoundary), PictureMain.Height - (UBoundary + DBoundary))
            'Write XY unit description
            Dim oLabelFont As New Font("Arial", 10, FontStyle.Bold)
            Dim sWidth, sHeight, xAxis, yAxis As Single
            'Determine Horizontal Unit
            xAxis = (PictureMain.Width - (LBoundary + RBoundary)) / 2 + LBoundary
            sWidth = oG.MeasureString(XLabel, oLabelFont).Width
            'Determine Location of horizontal unit caption
            xAxis = xAxis - sWidth / 2
            'Show the string
            oSolidBrush.Color = UnitTitleColor
            ' YAxisPoint(0) equals Height minus DBoundary whatever YPoint holds, so it is usable
            ' here before the scale is set. With the default DBoundary of 50, both branches put
            ' the caption 20 pixels above the bottom edge.
            If ShowLegend Then
                oG.DrawString(XLabel, oLabelFont, oSolidBrush, xAxis, YAxisPoint(0) + 30)
            Else
                oG.DrawString(XLabel, oLabelFont, oSolidBrush, xAxis, PictureMain.Height - 20)
            End If

            'Determine Vertical Unit
            yAxis = (PictureMain.Height - (UBoundary + DBoundary)) / 2 + UBoundary
            ' The caption is drawn vertically, so its measured width is its height on screen. It
            ' is centred on the plot area's vertical midpoint at x = 3.
            sHeight = oG.MeasureString(YLabel, oLabelFont).Width
            'Determine Location of vertical unit caption
            yAxis = yAxis - sHeight / 2
            'Show the string
            Dim format As New Drawing.StringFormat()
            format.FormatFlags = StringFormatFlags.DirectionVertical
            oG.DrawString(YLabel, oLabelFont, oSolidBrush, 3, yAxis, format)
            oLabelFont.Dispose()
            format.Dispose()

            ' The scale is computed only now, after the margins are final. Example: width 400 with
            ' margins 50 and 20 leaves 330 pixels, so three records give XPoint 110. With height
            ' 300, top 20, bottom 50 and axis top 300, YPoint is 230 / 300, about 0.77.
            Xscale_Max = PDataList.Count
            Yscale_Max = MaxY(Yscale_Max)
            XPoint = (PictureMain.Width - (LBoundary + RBoundary)) / Xscale_Max
            YPoint = (PictureMain.Height - (UBoundary + DBoundary)) / Yscale_Max
            'Draw Target Area
            'Draw the higher area first
            If Sys_UTarget > Dia_UTarget Then
                'Sys Target Area
                oSolidBrush.Color = Sys_TargetColor
                ' The band with the higher upper edge is painted first, so the lower band covers
                ' the shared strip, and DrawOverTarget then recolours that strip. Each band's
                ' height is YAxisPoint(lower) minus YAxisPoint(upper), which is positive because
                ' larger values sit higher.
                oG.FillRectangle(oSolidBrush, LBoundary, YAxisPoint(Sys_UTarget), PictureMain.Width - (LBoundary + RBoundary), (YAxisPoint(Sys_LTarget)) - (YAxisPoint(Sys_UTarget)))
                'Dia Target Area
                oSolidBrush.Color = Dia_TargetColor
                oG.FillRectangle(oSolidBrush, LBoundary, YAxisPoint(Dia_UTarget), PictureMain.Width - (LBoundary + RBoundary), (YAxisPoint(Dia_LTarget)) - (YAxisPoint(Dia_UTarget)))
            Else
                'Dia Target Area
                oSolidBrush.Color = Dia_TargetColor
                oG.FillRectangle(oSolidBrush, LBoundary, YAxisPoint(Dia_UTarget), PictureMain.Width - (LBoundary + RBoundary), (YAxisPoint(Dia_LTarget)) - (YAxisPoint(Dia_UTarget)))
                'Sys Target Area
                oSolidBrush.Color = Sys_TargetColor
                oG.FillRectangle(oSolidBrush, LBoundary, YAxisPoint(Sys_UTarget), PictureMain.Width - (LBoundary + RBoundary), (YAxisPoint(Sys_LTarget)) - (YAxisPoint(Sys_UTarget)))
            End If
            'Draw OverTarget Area
            DrawOverTarget()

            'Write Y Label
            oSolidBrush.Color = LabelColor
            ' Each number is padded to three characters and drawn 28 pixels left of the plot and 6
            ' pixels up, so that it sits on its grid line.
            For i As Short = 0 To Yscale_Max Step YUnitLabel
                'Draw Horizontal Grid
                If YGrid Then
                    oPen.Color = GridColor
                    oG.DrawLine(oPen, LBoundary, YAxisPoint(i), PictureMain.Width - RBoundary, YAxisPoint(i))
                End If
                'Draw Horizontal Axis
                oPen.Color = AxisColor
                oG.DrawLine(oPen, LBoundary - 3, YAxisPoint(i), LBoundary, YAxisPoint(i))
                'Draw Y label caption (number)
                oG.DrawString(i.ToString.Trim.PadLeft(3, " "c), oFont, oSolidBrush, LBoundary - 28, YAxisPoint(i) - 6)
            Next
            'Write X Label
            For i As Short = 0 To Xscale_Max
                'Draw Vertical Grid
                If XGrid Then
                    oPen.Color = GridColor
                    ' Count + 1 vertical lines mark the slot edges from 0 to Xscale_Max, and each
                    ' record sits in the middle of its slot.
                    oG.DrawLine(oPen, i * XPoint + LBoundary, YAxisPoint(Yscale_Max), i * XPoint + LBoundary, YAxisPoint(0))
                End If
                'Draw Vertical Axis
                oPen.Color = AxisColor
                ' Draws a tick at each slot edge that reaches 3 pixels below the plot bottom.
                oG.DrawLine(oPen, i * XPoint + LBoundary, YAxisPoint(0), i * XPoint + LBoundary, PictureMain.Height - (DBoundary - 3))
            Next

            'Draw Chart Range
            For i As Short = 0 To PDataList.Count - 1
                oSolidBrush.Color = LabelColor
                ' The slot centre is LBoundary + (i + 0.5) * XPoint. With XPoint 110 and LBoundary
                ' 50, record 0 centres at 105 and record 1 at 215.
                Dim labelWidth As Single = oG.MeasureString(PDataList.Item(i).XLabel, oFont).Width
                If labelWidth < XPoint Then
                    oG.DrawString(PDataList.Item(i).XLabel, oFont, oSolidBrush, (i + 1) * XPoint + LBoundary - XPoint / 2 - (labelWidth / 2), YAxisPoint(0) + 6)
                Else
                    ' Labels wider than a slot are thinned, with the label-to-slot width ratio,
                    ' rounded up, setting the spacing. A 250-pixel label in 110-pixel slots gives
                    ' 3, so only records 1, 4, 7 and so on are labelled.
                    If i Mod Math.Ceiling(labelWidth / XPoint) = 1 Then
                        oG.DrawString(PDataList.Item(i).XLabel, oFont, oSolidBrush, (i + 1) * XPoint + LBoundary - XPoint / 2 - (labelWidth / 2), YAxisPoint(0) + 6)
                    End If
                End If
                If PDataList.Item(i).Sys_AVG > 0 Then
                    'Draw RangeBar
                    oSolidBrush.Color = Sys_RangeBarColor
                    ' The bar is 2 * RangeBarSize pixels wide, centred on the slot, and runs from
                    ' the Max value down to the Min value.
                    oG.FillRectangle(oSolidBrush, (i + 1) * XPoint + LBoundary - XPoint / 2 - RangeBarSize, YAxisPoint(PDataList.Item(i).Sys_Max), ((RangeBarSize * 2)), (YAxisPoint(PDataList.Item(i).Sys_Min)) - (YAxisPoint(PDataList.Item(i).Sys_Max)))
                    'TOOL Tips
                    Dim str As String = "Maximum:" & PDataList.Item(i).Sys_Max & vbNewLine & "Minimum:" & PDataList.Item(i).Sys_Min & vbNewLine & "Average:" & PDataList.Item(i).Sys_AVG
                    ' Registers the same rectangle for hover text. The numbers in the string are
                    ' formatted by the & concatenation under the current culture.
                    AddHashTable((i + 1) * XPoint + LBoundary - XPoint / 2 - RangeBarSize, YAxisPoint(PDataList.Item(i).Sys_Max), (YAxisPoint(PDataList.Item(i).Sys_Min)) - (YAxisPoint(PDataList.Item(i).Sys_Max)), str)
                End If
                If PDataList.Item(i).Dia_AVG > 0 Then
                    'Draw RangeBar
                    oSolidBrush.Color = Dia_RangeBarColor
                    oG.FillRectangle(oSolidBrush, (i + 1) * XPoint + LBoundary - XPoint / 2 - RangeBarSize, YAxisPoint(PDataList.Item(i).Dia_Max), ((RangeBarSize * 2)), (YAxisPoint(PDataList.Item(i).Dia_Min)) - (YAxisPoint(PDataList.Item(i).Dia_Max)))
                    'TOOL Tips
                    Dim str As String = "Maximum:" & PDataList.Item(i).Dia_Max & vbNewLine & "Minimum:" & PDataList.Item(i).Dia_Min & vbNewLine & "Average:" & PDataList.Item(i).Dia_AVG
                    AddHashTable((i + 1) * XPoint + LBoundary - XPoint / 2 - RangeBarSize, YAxisPoint(PDataList.Item(i).Dia_Max), (YAxisPoint(PDataList.Item(i).Dia_Min)) - (YAxisPoint(PDataList.Item(i).Dia_Max)), str)

                End If
            Next
            'Draw Average Line
            For i As Short = 0 To PDataList.Count - 1
                ' Dots are drawn in a second pass so they sit over both series' bars. A line joins
                ' a dot to the next slot's dot only when that next average is above zero, so a
                ' missing value leaves a gap in the line.
                If PDataList.Item(i).Sys_AVG > 0 Then
                    oSolidBrush.Color = Sys_AVGPointColor
                    oG.FillEllipse(oSolidBrush, (i + 1) * XPoint + LBoundary - XPoint / 2 - AVGPointSize, YAxisPoint(PDataList.Item(i).Sys_AVG) - AVGPointSize, (AVGPointSize * 2), (AVGPointSize * 2))
                    oPen.Color = Sys_AVGPointColor
                    'Draw Connecting Line
                    If i < PDataList.Count - 1 AndAlso PDataList.Item(i + 1).Sys_AVG > 0 Then
                        oG.DrawLine(oPen, (i + 1) * XPoint + LBoundary - XPoint / 2, YAxisPoint(PDataList.Item(i).Sys_AVG), (i + 2) * XPoint + LBoundary - XPoint / 2, YAxisPoint(PDataList.Item(i + 1).Sys_AVG))
                    End If
                End If
                If PDataList.Item(i).Dia_AVG > 0 Then
                    oSolidBrush.Color = Dia_AVGPointColor
                    oG.FillEllipse(oSolidBrush, (i + 1) * XPoint + LBoundary - XPoint / 2 - AVGPointSize, YAxisPoint(PDataList.Item(i).Dia_AVG) - AVGPointSize, (AVGPointSize * 2), (AVGPointSize * 2))
                    oPen.Color = Dia_AVGPointColor
                    'Draw Connecting Line
                    If i < PDataList.Count - 1 AndAlso PDataList.Item(i + 1).Dia_AVG > 0 Then
                        oG.DrawLine(oPen, (i + 1) * XPoint + LBoundary - XPoint / 2, YAxisPoint(PDataList.Item(i).Dia_AVG), (i + 2) * XPoint + LBoundary - XPoint / 2, YAxisPoint(PDataList.Item(i + 1).Dia_AVG))
                    End If
                End If
            Next
            'Draw Vertical Axis
            oPen.Color = AxisColor
            ' The plot outline is drawn last so that bars and bands cannot cover it.
            oG.DrawRectangle(oPen, LBoundary, UBoundary, PictureMain.Width - (LBoundary + RBoundary), PictureMain.Height - (UBoundary + DBoundary))
        Catch ex As Exception
            Debug.Print(ex.Message)
            Return False
        Finally
            ' Runs on success and on failure. Without it, a title would push the plot down by
            ' another TitleHeight on each call, and a data maximum of 187 would become 200 on one
            ' dynamic draw and 300 on the next.
            UBoundary = savedUBoundary : Yscale_Max = savedYscale_Max
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Appends one record and raises the stored data maximum. Values are kept as Single; only the
    ''' maximum is rounded, so 187.6 becomes 188. A maximum above 65535 makes CUShort throw, so
    ''' False is returned and the record is not added. Negative maxima never exceed the stored value
    ''' and leave the scale alone.
    ''' </summary>
    Public Function AddPoint(ByVal MXLabel As String, ByVal MSysMax As Single, ByVal MSysMin As Single, ByVal MSysAVG As Single, ByVal MDiaMax As Single, ByVal MDiaMin As Single, ByVal MDiaAVG As Single) As Boolean
        Try
            If MSysMax > Yscale_Max Then
                Yscale_Max = CUShort(MSysMax)
            End If
            If MDiaMax > Yscale_Max Then
                Yscale_Max = CUShort(MDiaMax)
            End If
            Dim PData As PointData
            With PData
                .XLabel = MXLabel
                .Sys_Max = MSysMax
                .Sys_Min = MSysMin
                .Sys_AVG = MSysAVG
                .Dia_Max = MDiaMax
                .Dia_Min = MDiaMin
                .Dia_AVG = MDiaAVG
            End With
            PDataList.Add(PData)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Writes the current bitmap to a temporary BMP file, reads it back as bytes and deletes the
    ''' file. It exports whatever was last drawn and needs initializeChart to have run.
    ''' </summary>
    Public Function saveGraph() As Byte()
        Dim tmpFile As String = My.Computer.FileSystem.GetTempFileName
        oGraph.Save(tmpFile, Imaging.ImageFormat.Bmp)
        saveGraph = My.Computer.FileSystem.ReadAllBytes(tmpFile)
        My.Computer.FileSystem.DeleteFile(tmpFile)
    End Function
#End Region
#Region "Control Event"
    Private Sub BP_RangeAVGChart_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub
    Private Sub BP_RangeAVGChart_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' The bitmap exists once initializeChart has run, and clearData keeps it, so after
        ' clearing a blank picture shows rather than the message.
        If Not IsNothing(oGraph) Then
            lblDesc.Visible = False
            PictureMain.Image = oGraph
            PictureMain.Visible = True
        Else
            'Display Initialize Message
            lblDesc.Left = 0
            lblDesc.Top = 0
            lblDesc.Width = Me.Width
            lblDesc.Height = Me.Height
            lblDesc.Text = "BP_RangeAVGChar Control - " & vbCrLf & vbCrLf & "Not Initialized (or) No graph to display"
            lblDesc.TextAlign = ContentAlignment.MiddleCenter
            lblDesc.Visible = True
        End If
    End Sub
    Private Sub PictureMain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureMain.Click
    End Sub
    Private Sub PictureMain_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureMain.MouseMove
        ' Point keys compare by value, so the cursor position finds any bar pixel that
        ' AddHashTable stored with the same coordinates.
        Dim pt As New Point(e.X, e.Y)
        If HPoint.Contains(pt) Then
            Label1.Text = HPoint.Item(pt).ToString
            ' The label goes 26 pixels below the cursor, at the horizontal position worked out by
            ' MouseLabelX.
            Label1.Location = New Point(MouseLabelX(e.X, Label1.Width), e.Y + 26)
            Label1.ForeColor = Color.Black
            Label1.Visible = True
        Else
            Label1.Visible = False
        End If
    End Sub
#End Region
#Region "Private Functions"
    ''' <summary>
    ''' Maps a data value to a bitmap row. The expression reduces to Height - DBoundary - y *
    ''' YPoint, so 0 falls on the plot bottom and the axis top falls on UBoundary. Example: with
    ''' height 300, margins 20 and 50, and YPoint 230 / 300, a value of 150 maps to 250 - 115 = 135.
    ''' </summary>
    Private Function YAxisPoint(ByVal y As Single) As Single
        'Display the Y-axis point 
        Return PictureMain.Height - (UBoundary + DBoundary) - y * YPoint + UBoundary
    End Function
    ''' <summary>
    ''' Fixed mode ignores y. Dynamic mode rounds y, raises its leading digit by one and keeps the
    ''' digit count: 187 gives 200, 95 gives 100, 200 gives 300 and 0 gives 1.
    ''' </summary>
    Private Function MaxY(ByVal y As Single) As UInt16
        If IfFixMaxY Then
            'This is for fixed setup
            MaxY = CUShort(300 / MaxyDivInteger)
        Else
            'This is for dynamic setup 
            Dim y_Value As UInt16, y_First As UInt16 = 0
            y_Value = Math.Round(y)
            y_First = CInt(Mid(y_Value.ToString, 1, 1))
            MaxY = CInt(CStr(y_First + 1) & StrDup(y_Value.ToString.Length - 1, "0"))
        End If
    End Function
    ''' <summary>
    ''' Paints the strip where the two bands partly overlap, in Over_TargetColor; it needs YPoint to
    ''' be set. Example: Sys 90 to 140 and Dia 60 to 100 pass the first test, so the strip from 90
    ''' to 100 is painted. The comparisons are strict, so bands that only touch, or where one band
    ''' holds the other, get no strip.
    ''' </summary>
    Private Sub DrawOverTarget()
        'Draw the overlap area
        If Sys_LTarget < Dia_UTarget AndAlso Sys_LTarget > Dia_LTarget AndAlso Sys_UTarget > Dia_UTarget Then
            'Dia Upper / Sys lower
            oSolidBrush.Color = Over_TargetColor
            oG.FillRectangle(oSolidBrush, LBoundary, YAxisPoint(Dia_UTarget), PictureMain.Width - (LBoundary + RBoundary), (YAxisPoint(Sys_LTarget)) - (YAxisPoint(Dia_UTarget)))
        ElseIf Dia_LTarget < Sys_UTarget AndAlso Dia_LTarget > Sys_LTarget AndAlso Dia_UTarget > Sys_UTarget Then
            'Dia Lower / Sys Upper 
            oSolidBrush.Color = Over_TargetColor
            oG.FillRectangle(oSolidBrush, LBoundary, YAxisPoint(Sys_UTarget), PictureMain.Width - (LBoundary + RBoundary), (YAxisPoint(Dia_LTarget)) - (YAxisPoint(Sys_UTarget)))
        End If
    End Sub
    ''' <summary>
    ''' Registers every pixel of a bar as a Point key holding its tooltip text. The first text
    ''' stored for a pixel is kept, so where bars overlap the systolic text wins because it is added
    ''' first. Entries stay until the next DrawGraph or clearData.
    ''' </summary>
    Private Sub AddHashTable(ByVal x As Single, ByVal y As Single, ByVal h As Single, ByVal str As String)
        ' A bar of 8 by 100 pixels adds 800 keys. Coordinates are converted to whole pixels, and a
        ' zero or negative height adds none.
        For i As UInt16 = 0 To RangeBarSize * 2 - 1
            For j As Integer = 0 To h - 1
                Dim pt1 As New Point(x + i, y + j)
                If Not HPoint.Contains(pt1) Then
                    HPoint.Add(pt1, str)
                End If
            Next
        Next
    End Sub
#End Region
#Region "New Function"
    ''' <summary>
    ''' Keeps the label inside the right edge. It normally goes 30 pixels left of the cursor, and
    ''' further left by however far it would overrun. Example: width 400, cursor at 380 and a label
    ''' 60 wide overrun by 40, giving 380 - 70 = 310.
    ''' </summary>
    Private Function MouseLabelX(ByVal x As UInt16, ByVal w As UInt16) As Short
        If (x + w) - PictureMain.Width > 0 Then
            MouseLabelX = x - (30 + (x + w) - PictureMain.Width)
        Else
            MouseLabelX = x - 30
        End If
    End Function
#End Region

End Class
