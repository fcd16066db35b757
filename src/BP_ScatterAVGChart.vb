' Draws a blood-pressure chart, or a heart-rate chart, into an off-screen bitmap and shows it
' through PictureMain, with hover tips for the plotted markers. Callers run initializeGraphSheet
' first, which builds the bitmap, Graphics, pen, font and brushes at the control's current size.
' They then add readings with AddPoint or AddPoint_HeartBeat, grouped by a column key, add
' per-column averages, maxima and minima with the other Add methods, and finally call DrawGraph.
' DrawGraph lays out the title, legend, axes and target bands, plots according to
' Draw_normal_AVG_type, and fills two pixel-to-text tables that the MouseMove handler reads.
' Column n pairs the n-th dictionary key with the n-th entry of every average list, so those lists
' must be filled in key order. clearData empties all of this state and wipes the bitmap.
<Serializable()> _
<ComClass()> _
Partial Public Class BP_ScatterAVGChart
    Inherits UserControl
    ''' <summary>
    ''' Number of columns on the x axis. Before any column is drawn, DrawGraph replaces it with the
    ''' number of keys in DrawPoint, or in DrawPoint_HeartBeat when DrawPoint is empty.
    ''' </summary>
    Dim Xscale_Max As UShort = 3
    ''' <summary>
    ''' Highest reading added so far. AddPoint and AddPoint_HeartBeat raise it and clearData resets
    ''' it; averages, maxima and minima never raise it. DrawGraph passes it through MaxY to get the
    ''' scale top and restores the raw value afterwards.
    ''' </summary>
    Dim Yscale_Max As UShort = 0
    ''' <summary>
    ''' Width of one column in pixels, set by DrawGraph as plot width / Xscale_Max.
    ''' </summary>
    Dim XPoint As Single
    ''' <summary>
    ''' Pixels per value unit, set by DrawGraph as plot height / scale top; YAxisPoint depends on
    ''' it.
    ''' </summary>
    Dim YPoint As Single
    ''' <summary>
    ''' Margins in pixels between the bitmap edge and the plot area. The left one leaves room for
    ''' the y labels drawn 28 px to its left, and the bottom one for the column labels. DrawGraph
    ''' enlarges the top and bottom ones for the title and legend during one call only.
    ''' </summary>
    Dim UBoundary As Single = 20
    Dim DBoundary As Single = 50
    Dim LBoundary As Single = 50
    Dim RBoundary As Single = 20
    ''' <summary>
    ''' Whether grid lines cross the plot at each column boundary (XGrid) and at each y label
    ''' (YGrid).
    ''' </summary>
    Public XGrid As Boolean = True
    Public YGrid As Boolean = True
    ''' <summary>
    ''' Step in value units between y-axis labels. In fixed-scale mode MaxY divides it by
    ''' MaxyDivInteger for the current draw.
    ''' </summary>
    Public YUnitLabel As UShort = 20
    ''' <summary>
    ''' Target range bounds in value units for systolic and diastolic readings; DrawGraph fills each
    ''' range as a band across the plot. A range left at 0 to 0 has zero height.
    ''' </summary>
    Public Sys_UTarget As UShort
    Public Sys_LTarget As UShort
    Public Dia_UTarget As UShort
    Public Dia_LTarget As UShort
    ''' <summary>
    ''' Font size for axis and column labels. It is read only when initializeGraphSheet builds
    ''' oFont, so a later change takes effect after the next initialization.
    ''' </summary>
    Public fontSize As Single = 8
    ''' <summary>
    ''' Half-size in pixels of reading markers and their tooltip squares. DrawGraph assigns it while
    ''' plotting readings and max/min markers, so a caller's value does not survive such a draw.
    ''' </summary>
    Public PointSize As UShort = 3
    ''' <summary>
    ''' Half-size in pixels of average markers and of their tooltip boxes. In modes 2 and 4 it also
    ''' offsets the max/min/average labels, measured in value units.
    ''' </summary>
    Public PointSize2 As UShort = 4
    Public ShowBorder As Boolean = True
    ''' <summary>
    ''' When set, DrawGraph fills a bar TitleHeight pixels tall at the top and pushes the plot down
    ''' by that height.
    ''' </summary>
    Public ShowTitle As Boolean = False
    Public TitleHeight As UShort = 20
    Public TitleFontSize As UShort = 10
    Public Title As String = ""
    ''' <summary>
    ''' When set, DrawGraph reserves 60 extra pixels at the bottom and draws a fixed 500 × 42 pixel
    ''' legend box holding the four legend texts.
    ''' </summary>
    Public ShowLegend As Boolean = False
    Public SysLegend As String = ""
    Public DiaLegend As String = ""
    Public SysAVGLegend As String = ""

    Public DiaAVGLegend As String = ""

    Public XLabel As String = ""
    Public YLabel As String = ""
    Dim IfInitializedSheet As Boolean = False
    ''' <summary>
    ''' True gives a fixed scale of 300 / MaxyDivInteger. False rounds the highest reading up at its
    ''' leading digit (see MaxY).
    ''' </summary>
    Public IfFixMaxY As Boolean = True
    ''' <summary>
    ''' Selects what DrawGraph plots, and each of 1 to 4 has its own block there. Any other value
    ''' draws only the frame, scale, target bands and column labels.
    ''' </summary>
    Public Draw_normal_AVG_type = 1
    Public GridColor As Color = Color.Peru
    Public AxisColor As Color = Color.Black
    Public LabelColor As Color = Color.Black
    Public UnitTitleColor As Color = Color.Black
    Public PicColor As Color = Color.LightGreen
    Public ChartColor As Color = Color.LightYellow
    Public Sys_TargetColor As Color = Color.LightBlue
    Public Sys_PointColor As Color = Color.Blue
    Public Sys_AVGPointColor As Color = Color.Red
    Public Dia_TargetColor As Color = Color.RosyBrown
    Public Dia_PointColor As Color = Color.Green
    Public Dia_AVGPointColor As Color = Color.Indigo
    Public Over_TargetColor As Color = Color.LightGray
    Public TitleBackColor As Color = Color.Blue
    Public TitleFontColor As Color = Color.White

    ''' <summary>
    ''' Graphics over oGraph, and every drawing call goes through it. Drawing before
    ''' initializeGraphSheet hits Nothing, so DrawGraph returns False from its Catch.
    ''' </summary>
    Dim oG As Graphics
    ''' <summary>
    ''' Off-screen bitmap, sized to the control when initializeGraphSheet ran. The Paint handler
    ''' hands this same object to PictureMain, and saveGraph exports it.
    ''' </summary>
    Dim oGraph As Bitmap
    ''' <summary>
    ''' Pen and solid brush shared by all drawing; the drawing steps set the colour they need right
    ''' before each use.
    ''' </summary>
    Dim oPen As Pen
    Dim oFont As Font
    Dim oSolidBrush As SolidBrush

    ''' <summary>
    ''' One blood-pressure reading in a column; MDate is the text put before the value in its
    ''' tooltip.
    ''' </summary>
    Private Structure PointData
        Dim MDate As String
        Dim SysValue As Single
        Dim DiaValue As Single
    End Structure

    ''' <summary>
    ''' One heart-rate reading in a column, with the text that leads its tooltip.
    ''' </summary>
    Private Structure HeartBeatPointData
        Dim MDate As String
        Dim HeartBeatValue As Single
    End Structure

    ''' <summary>
    ''' Readings per column key. Each key is one x-axis column and its label, and columns appear in
    ''' the order the dictionary enumerates its keys. Readings in a list keep the order they were
    ''' added, which is also their left-to-right order within the column.
    ''' </summary>
    Dim DrawPoint As New Dictionary(Of String, List(Of PointData))
    ''' <summary>
    ''' Heart-rate readings per column key, laid out the same way. They set the column count only
    ''' when DrawPoint is empty.
    ''' </summary>
    Dim DrawPoint_HeartBeat As New Dictionary(Of String, List(Of HeartBeatPointData))

    ''' <summary>
    ''' Maps single pixels to tooltip text for individual readings. DrawGraph and clearData empty
    ''' it.
    ''' </summary>
    Dim HPoint As New Hashtable


    ''' <summary>
    ''' Per-column averages, where entry n belongs to column n + 1 counted from the left. A value of
    ''' 0 or less marks a column with no average: that column is skipped and the connecting line
    ''' breaks there.
    ''' </summary>
    Dim SysAVGPoint As New List(Of Single)
    Dim DiaAVGPoint As New List(Of Single)

    ''' <summary>
    ''' Per-column systolic and diastolic maxima and minima for mode 2. Every column whose average
    ''' is above 0 needs an entry at the same index here, or the lookup fails and DrawGraph returns
    ''' False.
    ''' </summary>
    Dim SysMaxPoint As New List(Of Single)
    Dim SysMinPoint As New List(Of Single)

    Dim DiaMaxPoint As New List(Of Single)
    Dim DiaMinPoint As New List(Of Single)

    Dim HeartBeatPoint As New List(Of Single)
    ''' <summary>
    ''' Heart-rate averages, used by modes 3 and 4, and maxima/minima, used by mode 4. They are
    ''' indexed by column like the blood-pressure lists.
    ''' </summary>
    Dim HeartBeat_AVG_Point As New List(Of Single)
    Dim HeartBeat_Max_Point As New List(Of Single)
    Dim HeartBeat_Min_Point As New List(Of Single)

    ''' <summary>
    ''' Text brushes for the average, maximum and minimum labels in modes 2 and 4. DrawGraph sets
    ''' the average one to blue; the other two stay black as created.
    ''' </summary>
    Dim oSolidBrush_AVG As SolidBrush
    Dim oSolidBrush_Max As SolidBrush
    Dim oSolidBrush_Min As SolidBrush

    ''' <summary>
    ''' Pixel-to-text map for average markers, filled by AddAVGHashTable. MouseMove consults it only
    ''' when HPoint has no entry for the pixel.
    ''' </summary>
    Dim HPoint_AVG As New Hashtable

    ''' <summary>
    ''' Divisor for the fixed scale: MaxY returns 300 / this value and divides YUnitLabel by it, so
    ''' 2 gives a 0–150 scale labelled every 10.
    ''' </summary>
    Public MaxyDivInteger As Single = 1

    ''' <summary>
    ''' Empties every point list and tooltip map, wipes the bitmap to PicColor and asks for a
    ''' repaint; it always returns True. Settings such as targets, mode and colours are kept.
    ''' </summary>
    Public Function clearData() As Boolean
        Yscale_Max = 0
        Me.DrawPoint.Clear()
        Me.HPoint.Clear()
        Me.SysAVGPoint.Clear()
        Me.DiaAVGPoint.Clear()
        Me.HPoint_AVG.Clear()
        ' Uses the Graphics created by initializeGraphSheet, when that method has run.
        ' Yscale_Max is reset so the next points set a fresh maximum.
        If Not IsNothing(Me.oG) Then
            Me.oG.Clear(PicColor)
            Me.oG.Flush()
        End If
        Me.DrawPoint_HeartBeat.Clear()
        Me.SysMaxPoint.Clear()
        Me.SysMinPoint.Clear()
        Me.DiaMaxPoint.Clear()
        Me.DiaMinPoint.Clear()
        Me.HeartBeatPoint.Clear()
        Me.HeartBeat_AVG_Point.Clear()
        Me.HeartBeat_Max_Point.Clear()
        Me.HeartBeat_Min_Point.Clear()
        Me.Invalidate()
        Return True

    End Function

    ''' <summary>
    ''' Creates the bitmap and drawing objects at the control's current Width and Height and
    ''' stretches PictureMain over the whole control. Any exception, such as the one Bitmap raises
    ''' for a zero width, gives False. The bitmap keeps its creation size, so after a resize this
    ''' must run again.
    ''' </summary>
    Public Function initializeGraphSheet() As Boolean
        Try
            oGraph = New System.Drawing.Bitmap(Me.Width, Me.Height, Imaging.PixelFormat.Format32bppArgb)
            oG = Graphics.FromImage(oGraph)
            oPen = New Pen(Color.Black)
            oFont = New Font("Verdana", fontSize, FontStyle.Regular)
            oSolidBrush = New SolidBrush(Color.Black)

            oSolidBrush_AVG = New SolidBrush(Color.Black)
            oSolidBrush_Max = New SolidBrush(Color.Black)
            oSolidBrush_Min = New SolidBrush(Color.Black)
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
    ''' Once a bitmap exists, this handler shows it through PictureMain and hides the placeholder
    ''' label; before that, the label fills the control with a not-initialized message. PictureMain
    ''' holds the bitmap object itself, so later drawing into oG appears when PictureMain next
    ''' repaints.
    ''' </summary>
    Private Sub BP_ScatterAVGChart_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If IsNothing(oGraph) = False Then
            lblDesc.Visible = False
            PictureMain.Image = oGraph
            PictureMain.Visible = True
        Else
            lblDesc.Left = 0
            lblDesc.Top = 0
            lblDesc.Width = Me.Width
            lblDesc.Height = Me.Height
            lblDesc.Text = "BP_ScatterAVGChart Control - " & vbCrLf & vbCrLf & "Not Initialized (or) No graph to display"
            lblDesc.TextAlign = ContentAlignment.MiddleCenter
            lblDesc.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Adds one reading to the column named XData, creating the column on first use. Assigning the
    ''' Single to the UShort Yscale_Max rounds it, and a value too large for UShort overflows. That
    ''' exception is caught and False returned, and the reading is not stored because the add comes
    ''' after the assignment.
    ''' </summary>
    Public Function AddPoint(ByVal XData As String, ByVal MDate As String, ByVal SysValue As Single, ByVal DiaValue As Single) As Boolean
        Try
            Dim pData As PointData

            pData.MDate = MDate
            pData.SysValue = SysValue
            pData.DiaValue = DiaValue

            ' With a maximum of 120, SysValue 130 and DiaValue 85 give 130; SysValue 110 and
            ' DiaValue 125 reach the ElseIf and give 125.
            If Yscale_Max < SysValue Then
                Yscale_Max = SysValue
            ElseIf Yscale_Max < DiaValue Then
                Yscale_Max = DiaValue
            End If


            If Me.DrawPoint.ContainsKey(XData) Then
                Me.DrawPoint(XData).Add(pData)
            Else
                Dim LPointData As New List(Of PointData)
                LPointData.Add(pData)
                Me.DrawPoint.Add(XData, LPointData)
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Appends one column's systolic and diastolic averages, so the n-th call feeds column n.
    ''' Averages do not raise Yscale_Max; mode 1 pins any average above the scale top to the top.
    ''' </summary>
    Public Function AddAVGPoint(ByVal SysValue As Single, ByVal DiaValue As Single) As Boolean
        Try
            SysAVGPoint.Add(SysValue)

            DiaAVGPoint.Add(DiaValue)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Appends one column's systolic maximum and minimum for mode 2, at the index of the matching
    ''' AddAVGPoint call.
    ''' </summary>
    Public Function Add_Max_Min_SYS_Point(ByVal MaxValue As Single, ByVal MinValue As Single) As Boolean
        Try
            SysMaxPoint.Add(MaxValue)

            SysMinPoint.Add(MinValue)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Appends one column's diastolic maximum and minimum for mode 2, at the index of the matching
    ''' AddAVGPoint call.
    ''' </summary>
    Public Function Add_Max_Min_DIA_Point(ByVal MaxValue As Single, ByVal MinValue As Single) As Boolean
        Try
            DiaMaxPoint.Add(MaxValue)

            DiaMinPoint.Add(MinValue)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Heart-rate average for the next column, used by modes 3 and 4.
    ''' </summary>
    Public Function Add_HeartBeatPoint_AVG_Point(ByVal HeartBeat_AVG_Value As Single) As Boolean
        Try
            HeartBeat_AVG_Point.Add(HeartBeat_AVG_Value)

        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Heart-rate maximum for the next column; mode 4 reads it at the same index as the average.
    ''' </summary>
    Public Function Add_HeartBeatPoint_Max_Point(ByVal HeartBeat_Max_Value As Single) As Boolean
        Try
            HeartBeat_Max_Point.Add(HeartBeat_Max_Value)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Heart-rate minimum for the next column; mode 4 reads it at the same index as the average.
    ''' </summary>
    Public Function Add_HeartBeatPoint_Min_Point(ByVal HeartBeat_Min_Value As Single) As Boolean
        Try
            HeartBeat_Min_Point.Add(HeartBeat_Min_Value)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Renders into the bitmap in a fixed order, so later layers cover earlier ones. The order is
    ''' background, title, legend, border, plot background, axis titles, target bands and their
    ''' overlap, y scale, x scale, column labels and readings, the mode's averages, and last the
    ''' plot frame. It returns False on any exception and leaves whatever was already drawn. It
    ''' draws only into the bitmap and does not invalidate the control.
    ''' </summary>
    Public Function DrawGraph() As Boolean

        ' i is the 1-based column number while walking the keys; p is the 1-based reading index
        ' within a column.
        Dim i, j As Short
        Dim p As UShort
        ' The title, the legend and MaxY change these for this call only, so each call lays out alike.
        Dim savedUBoundary As Single = UBoundary, savedDBoundary As Single = DBoundary
        Dim savedYscale_Max As UShort = Yscale_Max, savedYUnitLabel As UShort = YUnitLabel
        Try

            ' The tips of the last draw go with its picture.
            Me.HPoint.Clear()
            Me.HPoint_AVG.Clear()
            Me.PictureMain.BackColor = PicColor

            Me.oSolidBrush.Color = Me.PicColor
            ' Wipes the whole bitmap so nothing of the previous draw remains.
            Me.oG.FillRectangle(Me.oSolidBrush, 0, 0, Me.PictureMain.Width, Me.PictureMain.Height)

            If ShowTitle = True Then
                oSolidBrush.Color = Me.TitleBackColor
                Me.oG.FillRectangle(oSolidBrush, 0, 0, Me.PictureMain.Width, TitleHeight)
                ' The plot, and everything placed through YAxisPoint, now starts below the title
                ' bar; Finally undoes this.
                Me.UBoundary += Me.TitleHeight
                oSolidBrush.Color = Me.TitleFontColor
                Dim oTitleFont As New Drawing.Font("Arial", TitleFontSize, FontStyle.Bold)
                Dim TitleX As Single = Me.oG.MeasureString(Me.Title, oTitleFont).Width
                ' Centres the title in the bar: a 400 px wide bitmap and a 120 px wide title give
                ' TitleX 140.
                TitleX = Me.PictureMain.Width / 2 - TitleX / 2
                Dim TitleY As Single = Me.oG.MeasureString(Me.Title, oTitleFont).Height
                TitleY = Me.TitleHeight / 2 - TitleY / 2
                oG.DrawString(Me.Title, oTitleFont, oSolidBrush, TitleX, TitleY)
                oTitleFont.Dispose()
            End If

            If ShowLegend = True Then
                ' Makes room for the legend below the x labels; YAxisPoint(0) moves up by 60 px
                ' with it.
                DBoundary += 60
                Dim LegendBoundary As Short = 48
                oPen.Color = Color.Black
                ' Two legend rows, systolic on top and diastolic below, with the reading samples
                ' at LBoundary and the average samples around LBoundary + 157.
                oG.DrawRectangle(oPen, LBoundary - 3, PictureMain.Height - LegendBoundary - 6, 500, 42)
                oSolidBrush.Color = Me.Sys_PointColor
                oG.FillEllipse(oSolidBrush, Me.LBoundary, Me.PictureMain.Height - LegendBoundary, 8, 8)
                Dim oLegendFont As New Drawing.Font("Arial", 10, FontStyle.Regular)
                oSolidBrush.Color = Color.Black
                oG.DrawString(Me.SysLegend, oLegendFont, Me.oSolidBrush, Me.LBoundary + 10, Me.PictureMain.Height - LegendBoundary - 4)
                oSolidBrush.Color = Me.Dia_PointColor
                oG.FillPolygon(oSolidBrush, getPointArry(LBoundary + 4, PictureMain.Height - LegendBoundary + 26, 0))
                oSolidBrush.Color = Color.Black
                oG.DrawString(Me.DiaLegend, oLegendFont, Me.oSolidBrush, Me.LBoundary + 10, Me.PictureMain.Height - LegendBoundary + 18)

                '' Draw AVG Legend
                oSolidBrush.Color = Me.Sys_AVGPointColor
                ' The average samples copy the marker shapes of mode 1: a diamond for systolic and
                ' a square 2 × PointSize2 wide for diastolic.
                oG.FillPolygon(oSolidBrush, getPointArry_diamond(LBoundary + 160 - PointSize2, PictureMain.Height - LegendBoundary + 4, PointSize2))
                oSolidBrush.Color = Color.Black
                oG.DrawString(Me.SysAVGLegend, oLegendFont, Me.oSolidBrush, Me.LBoundary + 168, Me.PictureMain.Height - LegendBoundary - 4)

                oSolidBrush.Color = Me.Dia_AVGPointColor
                oG.FillRectangle(oSolidBrush, LBoundary + 157, PictureMain.Height - LegendBoundary + 23, PointSize2 * 2, PointSize2 * 2)
                oSolidBrush.Color = Color.Black
                oG.DrawString(Me.DiaAVGLegend, oLegendFont, Me.oSolidBrush, Me.LBoundary + 168, Me.PictureMain.Height - LegendBoundary + 18)
                oLegendFont.Dispose()

            End If

            If ShowBorder = True Then
                oPen.Color = Color.Black
                ' Width − 1 and Height − 1 keep the right and bottom edges of the 1 px outline
                ' inside the bitmap.
                oG.DrawRectangle(oPen, 0, 0, Me.PictureMain.Width - 1, Me.PictureMain.Height - 1)
            End If

            '' Draw Chart back color
            oSolidBrush.Color = Me.ChartColor
            oG.FillRectangle(oSolidBrush, LBoundary, UBoundary, PictureMain.Width - (LBoundary + RBoundary), PictureMain.Height - (UBoundary + DBoundary))
            Dim oAxisTitleFont As New Drawing.Font("Arial", 10, FontStyle.Bold)
            ' Takes the centre of the plot width, then shifts left by half the label width.
            Dim XTitle_X As Single = (PictureMain.Width - (LBoundary + RBoundary)) / 2 + LBoundary
            XTitle_X -= oG.MeasureString(XLabel, oAxisTitleFont).Width / 2
            oSolidBrush.Color = UnitTitleColor


            ' Without a legend the x title sits 20 px above the bottom edge; with one it goes 30
            ' px below the plot. YAxisPoint(0) needs no YPoint yet, since 0 × YPoint adds nothing.
            If ShowLegend = False Then
                oG.DrawString(XLabel, oAxisTitleFont, oSolidBrush, XTitle_X, PictureMain.Height - 20)
            Else
                oG.DrawString(XLabel, oAxisTitleFont, oSolidBrush, XTitle_X, YAxisPoint(0) + 30)
            End If

            ' YTitle_X holds a vertical position: the plot's vertical centre less half the label's
            ' measured length, which becomes its height once the text runs top to bottom.
            Dim YTitle_X As Single = (PictureMain.Height - (UBoundary + DBoundary)) / 2 + UBoundary
            YTitle_X -= oG.MeasureString(YLabel, oAxisTitleFont).Width / 2
            Dim oSF As New StringFormat()
            oSF.FormatFlags = StringFormatFlags.DirectionVertical

            oG.DrawString(YLabel, oAxisTitleFont, oSolidBrush, 3, YTitle_X, oSF)
            oAxisTitleFont.Dispose()
            oSF.Dispose()
            Xscale_Max = DrawPoint.Count
            ' With no blood-pressure readings, the heart-rate readings' days make the columns.
            If Xscale_Max = 0 Then
                Xscale_Max = DrawPoint_HeartBeat.Count
            End If
            Debug.Print(Yscale_Max)
            ' Turns the raw maximum into the scale top. Fixed mode gives 300 / MaxyDivInteger and
            ' shrinks YUnitLabel; otherwise the leading digit is raised, so 137 becomes 200.
            Me.Yscale_Max = Me.MaxY(Me.Yscale_Max)

            Debug.Print(Yscale_Max)
            ' A 500 × 400 bitmap with default margins and no title or legend has a 430 × 330 plot.
            ' Five columns then give XPoint 86, and a 300 scale gives YPoint 1.1.
            XPoint = (Me.PictureMain.Width - (Me.LBoundary + Me.RBoundary)) / Me.Xscale_Max
            YPoint = (Me.PictureMain.Height - (Me.UBoundary + Me.DBoundary)) / Me.Yscale_Max

            'Drawing Target range
            If Me.Sys_UTarget > Me.Dia_UTarget Then
                oSolidBrush.Color = Me.Sys_TargetColor
                oG.FillRectangle(oSolidBrush, Me.LBoundary, Me.YAxisPoint(Me.Sys_UTarget), Me.PictureMain.Width - (Me.LBoundary + Me.RBoundary), Me.YAxisPoint(Me.Sys_LTarget) - Me.YAxisPoint(Me.Sys_UTarget))
                oSolidBrush.Color = Me.Dia_TargetColor
                oG.FillRectangle(oSolidBrush, Me.LBoundary, Me.YAxisPoint(Me.Dia_UTarget), Me.PictureMain.Width - (Me.LBoundary + Me.RBoundary), Me.YAxisPoint(Me.Dia_LTarget) - Me.YAxisPoint(Me.Dia_UTarget))
            Else
                oSolidBrush.Color = Me.Dia_TargetColor
                oG.FillRectangle(oSolidBrush, Me.LBoundary, Me.YAxisPoint(Me.Dia_UTarget), Me.PictureMain.Width - (Me.LBoundary + Me.RBoundary), Me.YAxisPoint(Me.Dia_LTarget) - Me.YAxisPoint(Me.Dia_UTarget))
                oSolidBrush.Color = Me.Sys_TargetColor
                oG.FillRectangle(oSolidBrush, Me.LBoundary, Me.YAxisPoint(Me.Sys_UTarget), Me.PictureMain.Width - (Me.LBoundary + Me.RBoundary), Me.YAxisPoint(Me.Sys_LTarget) - Me.YAxisPoint(Me.Sys_UTarget))

            End If

            ' Paints the overlap of the two target ranges in Over_TargetColor, on top of both
            ' bands.
            DrawOverTarget()
            'Drawing the Y Scale
            oSolidBrush.Color = Me.LabelColor
            ' Labels every YUnitLabel units from 0 up to the scale top, so 0, 20, …, 300 by
            ' default. Each label gets an optional grid line, a 3 px tick left of the plot, and a
            ' number padded on the left to 3 characters and placed 28 px left of the plot.
            For j = 0 To Me.Yscale_Max Step Me.YUnitLabel
                If Me.YGrid = True Then
                    oPen.Color = Me.GridColor
                    oG.DrawLine(oPen, Me.LBoundary, Me.YAxisPoint(j), Me.PictureMain.Width - Me.RBoundary, Me.YAxisPoint(j))
                End If
                oPen.Color = Me.AxisColor
                oG.DrawLine(oPen, Me.LBoundary - 3, Me.YAxisPoint(j), Me.LBoundary, Me.YAxisPoint(j))
                oG.DrawString(j.ToString.Trim.PadLeft(3, " "), oFont, oSolidBrush, Me.LBoundary - 28, Me.YAxisPoint(j) - 6)

            Next
            'Drawing the X Scale
            For l As Short = 0 To Me.Xscale_Max
                If Me.XGrid = True Then
                    oPen.Color = Me.GridColor
                    oG.DrawLine(oPen, l * Me.XPoint + Me.LBoundary, Me.YAxisPoint(Me.Yscale_Max), l * Me.XPoint + Me.LBoundary, Me.YAxisPoint(0))
                End If
                oPen.Color = Me.AxisColor
                oG.DrawLine(oPen, l * Me.XPoint + Me.LBoundary, Me.YAxisPoint(0), l * Me.XPoint + Me.LBoundary, Me.PictureMain.Height - (Me.DBoundary - 3))
            Next

            i = 1

            ' Labels and readings are drawn while walking the keys in order, so key k goes in
            ' column k counted from 1.
            For Each key As String In DrawPoint.Keys
                oSolidBrush.Color = Me.LabelColor
                Dim labelwidth = oG.MeasureString(key, oFont).Width

                ' A label narrower than its column is centred under it. A wider one needs k =
                ' ceiling(width / XPoint) columns and is drawn only where i Mod k is 1: a 50 px
                ' label in 20 px columns gives k 3 and labels columns 1, 4, 7 and so on. k is
                ' worked out per key, so keys of different widths are thinned differently.
                If labelwidth < Me.XPoint Then
                    oG.DrawString(key, oFont, oSolidBrush, i * Me.XPoint + Me.LBoundary - Me.XPoint / 2 - labelwidth / 2, Me.YAxisPoint(0) + 6)
                Else
                    If i Mod Math.Ceiling((labelwidth / XPoint)) = 1 Then
                        oG.DrawString(key, oFont, oSolidBrush, i * Me.XPoint + Me.LBoundary - Me.XPoint / 2 - labelwidth / 2, Me.YAxisPoint(0) + 6)
                    End If
                End If

                ' Spreads n readings evenly across the column at offsets XPoint × p / (n + 1): two
                ' readings in an 86 px column sit about 28.7 and 57.3 px from its left edge.
                Dim pointDivider As Single = XPoint / (DrawPoint(key).Count + 1)

                If Draw_normal_AVG_type = 1 Then
                    ' With half-size 1, each reading marker is a 4 px ellipse whose box starts 1
                    ' px up and left of the reading's spot, and its tooltip is a 2 × 2 square at
                    ' the same corner.
                    PointSize = 1
                    For p = 1 To DrawPoint(key).Count
                        ' A reading is plotted only when both of its values are above 0.
                        If DrawPoint(key)(p - 1).SysValue > 0 AndAlso DrawPoint(key)(p - 1).DiaValue > 0 Then

                            Me.oSolidBrush.Color = Me.Sys_PointColor
                            Dim sysTip As String
                            sysTip = DrawPoint(key)(p - 1).MDate + " " + DrawPoint(key)(p - 1).SysValue.ToString()

                            ' A value above the scale top is drawn at the top, while the tooltip
                            ' still shows the real value.
                            If DrawPoint(key)(p - 1).SysValue > Me.Yscale_Max Then
                                AddHashTable(Me.LBoundary + (pointDivider * (p) + Me.XPoint * (i - 1)) - Me.PointSize, Me.YAxisPoint(Me.Yscale_Max) - Me.PointSize, sysTip)
                                oG.FillEllipse(Me.oSolidBrush, Me.LBoundary + (pointDivider * (p) + Me.XPoint * (i - 1)) - Me.PointSize, Me.YAxisPoint(Me.Yscale_Max) - Me.PointSize, Me.PointSize * 4, Me.PointSize * 4)
                            Else
                                AddHashTable(Me.LBoundary + (pointDivider * (p) + Me.XPoint * (i - 1)) - Me.PointSize, Me.YAxisPoint(DrawPoint(key)(p - 1).SysValue) - Me.PointSize, sysTip)
                                oG.FillEllipse(Me.oSolidBrush, Me.LBoundary + (pointDivider * (p) + Me.XPoint * (i - 1)) - Me.PointSize, Me.YAxisPoint(DrawPoint(key)(p - 1).SysValue) - Me.PointSize, Me.PointSize * 4, Me.PointSize * 4)
                            End If

                            Me.oSolidBrush.Color = Me.Dia_PointColor
                            Dim diaTip = DrawPoint(key)(p - 1).MDate + " " + DrawPoint(key)(p - 1).DiaValue.ToString()
                            If DrawPoint(key)(p - 1).DiaValue > Me.Yscale_Max Then
                                oG.FillPolygon(oSolidBrush, getPointArry(Me.LBoundary + (pointDivider * (p) + Me.XPoint * (i - 1)), Me.YAxisPoint(Me.Yscale_Max), 0, Me.PointSize * 4))
                                ' The diastolic tip is added after the systolic one, so where
                                ' their squares share pixels AddHashTable keeps the systolic text.
                                AddHashTable(Me.LBoundary + (pointDivider * (p) + Me.XPoint * (i - 1)) - Me.PointSize, Me.YAxisPoint(Me.Yscale_Max) - Me.PointSize, diaTip)

                            Else
                                oG.FillPolygon(oSolidBrush, getPointArry(Me.LBoundary + (pointDivider * (p) + Me.XPoint * (i - 1)), Me.YAxisPoint(DrawPoint(key)(p - 1).DiaValue), 0, Me.PointSize * 4))
                                AddHashTable(Me.LBoundary + (pointDivider * (p) + Me.XPoint * (i - 1)) - Me.PointSize, Me.YAxisPoint(DrawPoint(key)(p - 1).DiaValue) - Me.PointSize, diaTip)
                            End If

                        End If
                    Next
                End If
                i += 1
            Next
            ' Mode 1 averages. Each column gets a systolic diamond, or a square pinned at the top
            ' when the average is above the scale, and a diastolic square, each in a box 2 ×
            ' PointSize2 wide. Lines join neighbouring columns where both have an average.
            If Draw_normal_AVG_type = 1 Then
                Dim sysX As Single
                Dim diaX As Single
                Dim iSys As Single
                Dim iDia As Single
                ' Draw Sys AVG Points
                oPen.Color = Color.Red
                oSolidBrush.Color = Color.Red
                For iSys = 0 To (SysAVGPoint.Count - 1)

                    ' Each average marker sits at the centre of column iSys + 1, shifted
                    ' left by PointSize2 so that a marker 2*PointSize2 wide is centred.
                    sysX = Me.LBoundary + XPoint * iSys + XPoint / 2 - PointSize2
                    If SysAVGPoint(iSys) > 0 Then
                        Select Case SysAVGPoint(iSys) > Me.Yscale_Max
                            Case True
                                oG.FillRectangle(Me.oSolidBrush, sysX, Me.YAxisPoint(Me.Yscale_Max) - PointSize2, PointSize2 * 2, Me.PointSize2 * 2)

                                ' The tooltip box matches the marker's box, so hovering anywhere
                                ' over the marker shows the average.
                                AddAVGHashTable(sysX, Me.YAxisPoint(Me.Yscale_Max) - PointSize2, SysAVGPoint(iSys).ToString)
                            Case False
                                oG.FillPolygon(oSolidBrush, getPointArry_diamond(sysX, YAxisPoint(SysAVGPoint(iSys)), PointSize2))
                                AddAVGHashTable(sysX, Me.YAxisPoint(SysAVGPoint(iSys)) - PointSize2, SysAVGPoint(iSys).ToString)
                        End Select
                    End If

                    If iSys < SysAVGPoint.Count - 1 Then

                        If SysAVGPoint(iSys) > 0 AndAlso SysAVGPoint(iSys + 1) > 0 Then

                            ' The line's ends are clamped to Yscale_Max; the stored averages stay.
                            Dim y1 As Single = SysAVGPoint(iSys), y2 As Single = SysAVGPoint(iSys + 1)
                            If y1 > Me.Yscale_Max Then
                                y1 = Me.Yscale_Max
                            End If

                            If y2 > Me.Yscale_Max Then
                                y2 = Me.Yscale_Max
                            End If

                            ' The line runs from this marker's centre to the next column's sysX,
                            ' the left edge of the next marker's box. With LBoundary 50, XPoint 86
                            ' and PointSize2 4, column 0 gives sysX 89 and a line from 93 to 175.
                            oG.DrawLine(oPen, sysX + Me.PointSize2, Me.YAxisPoint(y1), sysX + Me.XPoint, Me.YAxisPoint(y2))
                        End If
                    End If
                Next


                ' Draw Dia AVG Points
                oPen.Color = Color.DarkBlue
                oSolidBrush.Color = Color.DarkBlue
                For iDia = 0 To (DiaAVGPoint.Count - 1)
                    diaX = Me.LBoundary + XPoint * iDia + XPoint / 2 - PointSize2

                    ' Here the line is drawn before the marker, so the marker covers the line's
                    ' start; diastolic averages register no tooltip in this mode.
                    If iDia < DiaAVGPoint.Count - 1 Then
                        If DiaAVGPoint(iDia) > 0 AndAlso DiaAVGPoint(iDia + 1) > 0 Then
                            Dim y1 As Single = DiaAVGPoint(iDia), y2 As Single = DiaAVGPoint(iDia + 1)
                            If y1 > Me.Yscale_Max Then

                                y1 = Me.Yscale_Max
                            End If
                            If y2 > Me.Yscale_Max Then
                                y2 = Me.Yscale_Max
                            End If
                            oG.DrawLine(oPen, diaX + Me.PointSize2, Me.YAxisPoint(y1), diaX + Me.XPoint, Me.YAxisPoint(y2))
                        End If
                    End If

                    If DiaAVGPoint(iDia) > 0 Then

                        Select Case DiaAVGPoint(iDia) > Me.Yscale_Max
                            Case True
                                oG.FillRectangle(Me.oSolidBrush, diaX, Me.YAxisPoint(Me.Yscale_Max) - PointSize2, PointSize2 * 2, Me.PointSize2 * 2)

                            Case False
                                oG.FillRectangle(Me.oSolidBrush, diaX, Me.YAxisPoint(DiaAVGPoint(iDia)) - PointSize2, PointSize2 * 2, Me.PointSize2 * 2)

                        End Select

                    End If
                Next

            End If

            ' Average labels in modes 2 and 4 are drawn in blue.
            oSolidBrush_AVG.Color = Color.Blue

            ' Mode 2 handles each column whose average is above 0. A red max marker and a green
            ' min marker are joined to the average by 2 px lines, and the three values are written
            ' beside them. Diastolic whiskers use an x offset of +10 with labels to the right, and
            ' systolic ones use −10 with labels to the left, so both fit in one column.
            If Draw_normal_AVG_type = 2 Then
                Dim s As Single
                Dim l As Short
                oSolidBrush.Color = Dia_AVGPointColor
                ' With an empty list the bound is −1 and the loop does not run.
                For l = 0 To CShort(DiaAVGPoint.Count - 1)
                    s = Me.LBoundary + XPoint * l + XPoint / 2 - PointSize2
                    If DiaAVGPoint(l) > 0 Then
                        Me.PointSize = 0
                        Me.oSolidBrush.Color = Color.Red
                        oG.FillPolygon(oSolidBrush, getPointArry(s, YAxisPoint(DiaMaxPoint(l)), 10))
                        Me.oSolidBrush.Color = Color.Red
                        oG.FillPolygon(oSolidBrush, getPointArry_right(s, YAxisPoint(DiaMaxPoint(l)), 10))
                        Me.oSolidBrush.Color = Color.Red
                        oG.FillPolygon(oSolidBrush, getPointArry_left(s, YAxisPoint(DiaMaxPoint(l)), 10))
                        oPen.Color = Color.Red
                        oPen.Width = 2
                        ' PointSize is 0 here, so the max line starts 3 px above the average's
                        ' spot and the min line further down starts 3 px below it.
                        oG.DrawLine(oPen, s + 10, YAxisPoint(DiaAVGPoint(l)) + PointSize - 3, s + 10, YAxisPoint(DiaMaxPoint(l)))
                        ' The label's y is worked out in value units: max + 4 × PointSize2, which
                        ' is 16 with the default 4, puts it that many units above the marker,
                        ' about 17.6 px at YPoint 1.1.
                        oG.DrawString(DiaMaxPoint(l), oFont, oSolidBrush_Max, s + PointSize2 * 5, YAxisPoint(DiaMaxPoint(l) + PointSize2 * 4))
                        Me.PointSize = 0
                        Me.oSolidBrush.Color = Color.Green
                        oG.FillPolygon(oSolidBrush, getPointArry(s, YAxisPoint(DiaMinPoint(l)), 10))
                        Me.oSolidBrush.Color = Color.Green
                        oG.FillPolygon(oSolidBrush, getPointArry_right(s, YAxisPoint(DiaMinPoint(l)), 10))
                        Me.oSolidBrush.Color = Color.Green
                        oG.FillPolygon(oSolidBrush, getPointArry_left(s, YAxisPoint(DiaMinPoint(l)), 10))
                        oPen.Color = Color.Green
                        oG.DrawLine(oPen, s + 10, YAxisPoint(DiaAVGPoint(l)) - PointSize + 3, s + 10, YAxisPoint(DiaMinPoint(l)))
                        oG.DrawString(DiaMinPoint(l), oFont, oSolidBrush_Min, s + PointSize2 * 5, YAxisPoint(DiaMinPoint(l)))
                        Me.oSolidBrush.Color = Color.Blue
                        Me.PointSize = 3
                        oG.FillPolygon(oSolidBrush, getPointArry(s, YAxisPoint(DiaAVGPoint(l)), 10))
                        AddAVGHashTable(s + 10 - PointSize2, Me.YAxisPoint(DiaAVGPoint(l)) - PointSize2, DiaAVGPoint(l).ToString)

                        ' The average is written rounded, 2 × PointSize2 units above its marker,
                        ' while its tooltip shows the full value.
                        oG.DrawString(Math.Round(DiaAVGPoint(l)), oFont, oSolidBrush_AVG, s + PointSize2 * 5, YAxisPoint(DiaAVGPoint(l) + PointSize2 * 2))
                    End If

                    oPen.Color = Dia_AVGPointColor
                Next


                oSolidBrush.Color = Sys_AVGPointColor
                For l = 0 To CShort(SysAVGPoint.Count - 1)
                    s = Me.LBoundary + XPoint * l + XPoint / 2 - PointSize2

                    Me.PointSize = 0
                    If SysAVGPoint(l) > 0 Then

                        Me.PointSize = 0
                        Me.oSolidBrush.Color = Color.Red
                        oG.FillPolygon(oSolidBrush, getPointArry(s, YAxisPoint(SysMaxPoint(l)), -10))
                        Me.oSolidBrush.Color = Color.Red
                        oG.FillPolygon(oSolidBrush, getPointArry_right(s, YAxisPoint(SysMaxPoint(l)), -10))
                        Me.oSolidBrush.Color = Color.Red
                        oG.FillPolygon(oSolidBrush, getPointArry_left(s, YAxisPoint(SysMaxPoint(l)), -10))
                        oPen.Color = Color.Red
                        oPen.Width = 2
                        oG.DrawLine(oPen, s - 10, YAxisPoint(SysAVGPoint(l)) + PointSize - 3, s - 10, YAxisPoint(SysMaxPoint(l)))
                        ' Systolic labels start PointSize2 × 10 px left of s (40 by default), on
                        ' the opposite side from the diastolic ones.
                        oG.DrawString(SysMaxPoint(l), oFont, oSolidBrush_Max, s - PointSize2 * 5 * 2, YAxisPoint(SysMaxPoint(l) + PointSize2 * 4))
                        Me.PointSize = 0
                        Me.oSolidBrush.Color = Color.Green
                        oG.FillPolygon(oSolidBrush, getPointArry(s, YAxisPoint(SysMinPoint(l)), -10))
                        Me.oSolidBrush.Color = Color.Green
                        oG.FillPolygon(oSolidBrush, getPointArry_right(s, YAxisPoint(SysMinPoint(l)), -10))
                        Me.oSolidBrush.Color = Color.Green
                        oG.FillPolygon(oSolidBrush, getPointArry_left(s, YAxisPoint(SysMinPoint(l)), -10))
                        oPen.Color = Color.Green
                        oG.DrawLine(oPen, s - 10, YAxisPoint(SysAVGPoint(l)) - PointSize + 3, s - 10, YAxisPoint(SysMinPoint(l)))
                        oG.DrawString(SysMinPoint(l), oFont, oSolidBrush_Min, s - PointSize2 * 5 * 2, YAxisPoint(SysMinPoint(l)))
                        Me.oSolidBrush.Color = Color.Blue
                        Me.PointSize = 3
                        oG.FillPolygon(oSolidBrush, getPointArry(s, YAxisPoint(SysAVGPoint(l)), -10))
                        AddAVGHashTable(s - 10 - PointSize2, Me.YAxisPoint(SysAVGPoint(l)) - PointSize2, SysAVGPoint(l).ToString)

                        oG.DrawString(Math.Round(SysAVGPoint(l)), oFont, oSolidBrush_AVG, s - PointSize2 * 5 * 2, YAxisPoint(SysAVGPoint(l) + PointSize2 * 2))
                    End If

                    oPen.Color = Sys_AVGPointColor

                Next

            End If

            ' Mode 3 plots heart-rate readings in the columns of DrawPoint_HeartBeat, then an X
            ' mark per average joined to the next one. Readings are not pinned to the scale top.
            ' When DrawPoint also has keys, the column count follows DrawPoint and these labels
            ' land in the same slots as its labels.
            If Draw_normal_AVG_type = 3 Then


                oSolidBrush.Color = Sys_AVGPointColor
                i = 1

                For Each key As String In DrawPoint_HeartBeat.Keys
                    oSolidBrush.Color = Me.LabelColor
                    Dim labelwidth = oG.MeasureString(key, oFont).Width


                    If labelwidth < Me.XPoint Then
                        oG.DrawString(key, oFont, oSolidBrush, i * Me.XPoint + Me.LBoundary - Me.XPoint / 2 - labelwidth / 2, Me.YAxisPoint(0) + 6)
                    Else
                        If i Mod Math.Ceiling((labelwidth / XPoint)) = 1 Then
                            oG.DrawString(key, oFont, oSolidBrush, i * Me.XPoint + Me.LBoundary - Me.XPoint / 2 - labelwidth / 2, Me.YAxisPoint(0) + 6)
                        End If
                    End If

                    Dim pointDivider As Single = XPoint / (DrawPoint_HeartBeat(key).Count + 1)
                    Dim heartBeatTip As String
                    ' Half-size 1 gives 4 px ellipses and 2 × 2 tooltip squares, as in mode 1.
                    PointSize = 1
                    For p = 1 To DrawPoint_HeartBeat(key).Count
                        If DrawPoint_HeartBeat(key)(p - 1).HeartBeatValue > 0 Then

                            Me.oSolidBrush.Color = Color.LightSeaGreen
                            oG.FillEllipse(Me.oSolidBrush, Me.LBoundary + (pointDivider * (p) + Me.XPoint * (i - 1)) - Me.PointSize, Me.YAxisPoint(DrawPoint_HeartBeat(key)(p - 1).HeartBeatValue) - Me.PointSize, Me.PointSize * 4, Me.PointSize * 4)
                            heartBeatTip = DrawPoint_HeartBeat(key)(p - 1).MDate + " " + DrawPoint_HeartBeat(key)(p - 1).HeartBeatValue.ToString()
                            AddHashTable(Me.LBoundary + (pointDivider * (p) + Me.XPoint * (i - 1)) - Me.PointSize, Me.YAxisPoint(DrawPoint_HeartBeat(key)(p - 1).HeartBeatValue) - Me.PointSize, heartBeatTip)

                        End If
                    Next


                    i += 1
                Next


                Dim avgX As Single
                Dim iAVG As Single
                oPen.Color = Color.DarkBlue
                For iAVG = 0 To HeartBeat_AVG_Point.Count - 1
                    avgX = Me.LBoundary + XPoint * iAVG + XPoint / 2 - PointSize2

                    If iAVG < HeartBeat_AVG_Point.Count - 1 Then
                        If HeartBeat_AVG_Point(iAVG) > 0 AndAlso HeartBeat_AVG_Point(iAVG + 1) > 0 Then
                            oG.DrawLine(oPen, avgX + Me.PointSize2, Me.YAxisPoint(HeartBeat_AVG_Point(iAVG)), avgX + Me.XPoint, Me.YAxisPoint(HeartBeat_AVG_Point(iAVG + 1)))
                        End If
                    End If

                    If HeartBeat_AVG_Point(iAVG) > 0 Then

                        ' Two diagonal strokes reaching 2 px each way form an X centred on avgX +
                        ' PointSize2, the column centre.
                        oG.DrawLine(oPen, avgX + Me.PointSize2 - 2, Me.YAxisPoint(HeartBeat_AVG_Point(iAVG)) - 2, avgX + Me.PointSize2 + 2, Me.YAxisPoint(HeartBeat_AVG_Point(iAVG)) + 2)
                        oG.DrawLine(oPen, avgX + Me.PointSize2 - 2, Me.YAxisPoint(HeartBeat_AVG_Point(iAVG)) + 2, avgX + Me.PointSize2 + 2, Me.YAxisPoint(HeartBeat_AVG_Point(iAVG)) - 2)
                        AddAVGHashTable(avgX, Me.YAxisPoint(HeartBeat_AVG_Point(iAVG)) - PointSize2, HeartBeat_AVG_Point(iAVG).ToString)

                    End If

                Next

            End If

            ' Mode 4 draws heart-rate averages with max and min markers and labels as in mode 2,
            ' but with offset 0, so everything sits at s. Every column whose average is above 0
            ' needs entries in HeartBeat_Max_Point and HeartBeat_Min_Point.
            If Draw_normal_AVG_type = 4 Then
                Dim s As Single
                Dim l As Short
                oSolidBrush.Color = Sys_AVGPointColor
                For l = 0 To CShort(HeartBeat_AVG_Point.Count - 1)
                    s = Me.LBoundary + XPoint * l + XPoint / 2 - PointSize2
                    If HeartBeat_AVG_Point(l) > 0 Then
                        Me.PointSize = 0
                        Me.oSolidBrush.Color = Color.Red
                        oG.FillPolygon(oSolidBrush, getPointArry(s, YAxisPoint(HeartBeat_Max_Point(l)), 0))
                        Me.oSolidBrush.Color = Color.Red
                        oG.FillPolygon(oSolidBrush, getPointArry_right(s, YAxisPoint(HeartBeat_Max_Point(l)), 0))
                        Me.oSolidBrush.Color = Color.Red
                        oG.FillPolygon(oSolidBrush, getPointArry_left(s, YAxisPoint(HeartBeat_Max_Point(l)), 0))
                        oPen.Color = Color.Red
                        oPen.Width = 2
                        oG.DrawLine(oPen, s, YAxisPoint(HeartBeat_AVG_Point(l)) + PointSize - 3, s, YAxisPoint(HeartBeat_Max_Point(l)))
                        oG.DrawString(HeartBeat_Max_Point(l), oFont, oSolidBrush_Max, s + PointSize2 * 5, YAxisPoint(HeartBeat_Max_Point(l) + PointSize2 * 4))
                        Me.PointSize = 0
                        Me.oSolidBrush.Color = Color.Green
                        oG.FillPolygon(oSolidBrush, getPointArry(s, YAxisPoint(HeartBeat_Min_Point(l)), 0))
                        Me.oSolidBrush.Color = Color.Green
                        oG.FillPolygon(oSolidBrush, getPointArry_right(s, YAxisPoint(HeartBeat_Min_Point(l)), 0))
                        Me.oSolidBrush.Color = Color.Green
                        oG.FillPolygon(oSolidBrush, getPointArry_left(s, YAxisPoint(HeartBeat_Min_Point(l)), 0))
                        oPen.Color = Color.Green
                        oG.DrawLine(oPen, s, YAxisPoint(HeartBeat_AVG_Point(l)) - PointSize2, s, YAxisPoint(HeartBeat_Min_Point(l)))
                        oG.DrawString(HeartBeat_Min_Point(l), oFont, oSolidBrush_Min, s + PointSize2 * 5, YAxisPoint(HeartBeat_Min_Point(l)))
                        Me.oSolidBrush.Color = Color.Blue
                        Me.PointSize = 3
                        oG.FillPolygon(oSolidBrush, getPointArry(s, YAxisPoint(HeartBeat_AVG_Point(l)), 0))
                        ' This tooltip box starts at the average's own row rather than PointSize2
                        ' above it, so it covers the area just below the marker's spot.
                        AddAVGHashTable(s, Me.YAxisPoint(HeartBeat_AVG_Point(l)), HeartBeat_AVG_Point(l).ToString)

                        oG.DrawString(Math.Round(HeartBeat_AVG_Point(l)), oFont, oSolidBrush_AVG, s + PointSize2 * 5, YAxisPoint(HeartBeat_AVG_Point(l) + PointSize2 * 2))
                    End If

                    oPen.Color = Sys_AVGPointColor

                Next

            End If

            'Draw Chart sheet with proper UBoundary, LBoundary and RBoundary values
            oPen.Color = Me.AxisColor
            ' Drawn last, so the frame lies over bands, grid lines and markers at the plot's edge.
            oG.DrawRectangle(oPen, Me.LBoundary, Me.UBoundary, Me.PictureMain.Width - (Me.LBoundary + Me.RBoundary), Me.PictureMain.Height - (Me.UBoundary + Me.DBoundary))


        Catch ex As Exception
            ' Any failure ends the draw here with False, such as drawing before
            ' initializeGraphSheet or a missing max/min entry; Finally still restores the layout
            ' fields.
            Debug.Print(ex.Message)
            Return False
        Finally
            UBoundary = savedUBoundary : DBoundary = savedDBoundary
            Yscale_Max = savedYscale_Max : YUnitLabel = savedYUnitLabel
        End Try
        Return True

    End Function

    ''' <summary>
    ''' Looks up the exact pixel under the cursor. Reading tips, shown in black, win over average
    ''' tips, shown in red. The label appears 26 px below the cursor, with its x from MouseLabelX.
    ''' </summary>
    Private Sub PictureMain_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureMain.MouseMove
        Dim CursorPoint = New Point(e.X, e.Y)

        If HPoint.Contains(CursorPoint) Then
            Me.Label1.Text = HPoint(CursorPoint).ToString
            Me.Label1.Location = New Point(MouseLabelX(e.X, Me.Label1.Width), e.Y + 26)
            Me.Label1.ForeColor = Color.Black
            Me.Label1.Visible = True
        ElseIf HPoint_AVG.Contains(CursorPoint) Then

            Me.Label1.Text = HPoint_AVG(CursorPoint).ToString
            Me.Label1.Location = New Point(MouseLabelX(e.X, Me.Label1.Width), e.Y + 26)
            Me.Label1.ForeColor = Color.Red
            Me.Label1.Visible = True

        Else
            Me.Label1.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Returns the scale top. In fixed mode it is 300 / MaxyDivInteger, and YUnitLabel is divided
    ''' by the same amount; DrawGraph restores YUnitLabel afterwards, but a direct call leaves it
    ''' changed. Otherwise y is rounded, its leading digit raised by one and the other digits
    ''' zeroed: 137 → 200, 95 → 100, 999.6 → 1000 → 2000, 0 → 1.
    ''' </summary>
    Public Function MaxY(ByVal y As Single) As UShort
        If Me.IfFixMaxY Then

            MaxY = CUShort(300 / MaxyDivInteger)
            Me.YUnitLabel = CUShort(Me.YUnitLabel / MaxyDivInteger)


        Else
            Dim y0 As UShort = Math.Round(y)
            Dim y_first As UShort = CInt(Mid(y0.ToString, 1, 1))
            MaxY = CInt(CStr(y_first + 1) + StrDup(y0.ToString.Length - 1, "0"))
        End If


    End Function


    ''' <summary>
    ''' Converts a value to a bitmap y: value 0 is the plot's bottom, and each unit moves YPoint px
    ''' up. With UBoundary 20, a 330 px plot and YPoint 1.1, value 100 maps to 20 + 330 − 110 = 240.
    ''' The result depends on the YPoint of the current DrawGraph.
    ''' </summary>
    Private Function YAxisPoint(ByVal y As Single) As Single
        YAxisPoint = Me.UBoundary + ((Me.PictureMain.Height - (Me.UBoundary + Me.DBoundary)) - (y * Me.YPoint))
    End Function
    ''' <summary>
    ''' Registers text for the square of PointSize × 2 pixels whose top-left corner is (x, y). The
    ''' Point constructor rounds the Single coordinates to whole pixels. A pixel already taken keeps
    ''' its first text.
    ''' </summary>
    Private Sub AddHashTable(ByVal x As Single, ByVal y As Single, ByVal str As String)
        For i As UShort = 0 To Me.PointSize * 2 - 1
            For j As UShort = 0 To Me.PointSize * 2 - 1
                Dim p As Point = New Point(x + i, y + j)
                If HPoint.Contains(p) = False Then
                    HPoint.Add(p, str)

                End If
            Next
        Next
    End Sub


    ''' <summary>
    ''' Works like AddHashTable but for HPoint_AVG, over a square of PointSize2 × 2 pixels, which is
    ''' 8 × 8 by default.
    ''' </summary>
    Private Sub AddAVGHashTable(ByVal x As Single, ByVal y As Single, ByVal str As String)
        For i As UShort = 0 To Me.PointSize2 * 2 - 1
            For j As UShort = 0 To Me.PointSize2 * 2 - 1
                Dim p As Point = New Point(x + i, y + j)
                If HPoint_AVG.Contains(p) = False Then
                    HPoint_AVG.Add(p, str)

                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Places the tip 30 px left of the cursor, then further left by however much x + w passes
    ''' PictureMain's width: width 400, x 380 and w 60 give d 40 and a result of 310.
    ''' </summary>
    Private Function MouseLabelX(ByVal x As UShort, ByVal w As UShort) As Short
        Dim d As Integer = x + w - Me.PictureMain.Width
        If d > 0 Then
            MouseLabelX = x - (30 + d)
        Else
            MouseLabelX = x - 30
        End If
    End Function

    Private Function MouseLabelY(ByVal y As UShort, ByVal h As UShort) As Short
        Dim d As Integer = y + h - Me.PictureMain.Height
        If d > 0 Then
            MouseLabelY = y - 26
        Else
            MouseLabelY = y + 26
        End If
    End Function

    ''' <summary>
    ''' Writes the bitmap as BMP to a temporary file, reads the bytes back and deletes the file.
    ''' initializeGraphSheet must have run first, since otherwise oGraph is Nothing and the call
    ''' throws.
    ''' </summary>
    Public Function saveGraph() As Byte()
        Dim TFile As String = My.Computer.FileSystem.GetTempFileName()
        oGraph.Save(TFile, Imaging.ImageFormat.Bmp)
        saveGraph = My.Computer.FileSystem.ReadAllBytes(TFile)
        My.Computer.FileSystem.DeleteFile(TFile)
    End Function

    ''' <summary>
    ''' Shades the overlap when one target range starts inside the other and ends above it: systolic
    ''' 90–140 with diastolic 60–100 shades 90–100. Touching bounds, or one range lying wholly
    ''' inside the other, match neither case, and nothing is painted.
    ''' </summary>
    Private Sub DrawOverTarget()
        If Me.Sys_LTarget < Me.Dia_UTarget AndAlso Me.Sys_LTarget > Me.Dia_LTarget AndAlso Me.Sys_UTarget > Me.Dia_UTarget Then
            oSolidBrush.Color = Me.Over_TargetColor
            oG.FillRectangle(oSolidBrush, Me.LBoundary, Me.YAxisPoint(Me.Dia_UTarget), Me.PictureMain.Width - (Me.LBoundary + Me.RBoundary), Me.YAxisPoint(Me.Sys_LTarget) - Me.YAxisPoint(Me.Dia_UTarget))
        ElseIf Me.Dia_LTarget < Me.Sys_UTarget AndAlso Me.Dia_LTarget > Me.Sys_LTarget AndAlso Me.Dia_UTarget > Me.Sys_UTarget Then
            oSolidBrush.Color = Me.Over_TargetColor
            oG.FillRectangle(oSolidBrush, Me.LBoundary, Me.YAxisPoint(Me.Sys_UTarget), Me.PictureMain.Width - (Me.LBoundary + Me.RBoundary), Me.YAxisPoint(Me.Dia_LTarget) - Me.YAxisPoint(Me.Sys_UTarget))
        End If
    End Sub

    ''' <summary>
    ''' The systolic average marker: a diamond that fills the box from x to x + 2 * size, centred
    ''' on row y, as large as the diastolic average's square beside it.
    ''' </summary>
    Private Function getPointArry_diamond(ByVal x As Single, ByVal y As Single, ByVal size As Single) As PointF()
        Return New PointF() {New PointF(x, y), New PointF(x + size, y - size), New PointF(x + 2 * size, y), New PointF(x + size, y + size)}
    End Function

    Private Sub BP_ScatterAVGChart_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub PictureMain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureMain.Click

    End Sub

#Region "HeartBeat functions"

    ''' <summary>
    ''' Adds a heart-rate reading to column XData the same way AddPoint does. It raises Yscale_Max
    ''' when larger, and a value too large for UShort overflows, returns False and is not stored.
    ''' </summary>
    Public Function AddPoint_HeartBeat(ByVal XData As String, ByVal MDate As String, ByVal HeartBeatValue As Single) As Boolean
        Try

            Dim pData As HeartBeatPointData

            pData.MDate = MDate
            pData.HeartBeatValue = HeartBeatValue

            If Yscale_Max < HeartBeatValue Then
                Yscale_Max = HeartBeatValue
            End If

            If Me.DrawPoint_HeartBeat.ContainsKey(XData) Then

                Me.DrawPoint_HeartBeat(XData).Add(pData)

            Else

                Dim LPointData As New List(Of HeartBeatPointData)

                LPointData.Add(pData)

                Me.DrawPoint_HeartBeat.Add(XData, LPointData)

            End If

        Catch ex As Exception

            Return False

        End Try

        Return True

    End Function

#End Region


End Class
