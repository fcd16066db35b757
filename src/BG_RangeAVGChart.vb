' A Windows Forms control that draws a range-and-average chart into an off-screen bitmap and shows
' it in PictureMain. Callers add points with AddPoint, call initializeChart once the control has
' its size, and then call DrawGraph to paint. The Paint handler hands the bitmap to PictureMain,
' or shows lblDesc until a bitmap exists. DrawGraph also fills HPoint, a pixel-to-text table that
' the MouseMove handler reads to show each bar's maximum, minimum and average in Label1. clearData
' empties the points and the picture, and saveGraph returns the bitmap as BMP bytes.
#Const DebugMode = True

Option Explicit On
#If DebugMode = True Then
Imports System.Diagnostics
#End If

<System.Serializable()> _
<Microsoft.VisualBasic.ComClass()> _
Public Class BG_RangeAVGChart

#Region "Parameter setting"

    ''' <summary>
    ''' One chart column: its x-axis label and the Max, Min and AVG values in data units, which
    ''' YAxisPoint turns into pixel rows.
    ''' </summary>
    Private Structure PointData
        Dim XLabel As String
        Dim Max As Single
        Dim Min As Single
        Dim AVG As Single
    End Structure
    ''' <summary>
    ''' DrawGraph resets Xscale_Max to the point count. Yscale_Max holds the largest Max given to
    ''' AddPoint since clearData, and only MaxY reads it, and only when IfFixMaxY is False.
    ''' </summary>
    Private Xscale_Max As UShort = 3
    Private Yscale_Max As UShort = 0
    Private XPoint, YPoint As Single  'points per unit in X/Y axis
    ''' <summary>
    ''' Margins in pixels between the picture edge and the plot area; the left and bottom ones leave
    ''' room for the axis numbers and labels.
    ''' </summary>
    Private UBoundary As Single = 20
    Private DBoundary As Single = 50
    Private LBoundary As Single = 50
    Private RBoundary As Single = 20
    Public XGrid As Boolean = True
    Public YGrid As Boolean = True
    ''' <summary>
    ''' Step, in data units, between the Y gridlines and their numbers.
    ''' </summary>
    Public YUnitLabel As UShort = 20
    ''' <summary>
    ''' Value bounds of the target band. DrawGraph fills from UTarget's row down to FTarget's row,
    ''' so the band only has a positive height when UTarget is above FTarget.
    ''' </summary>
    Public UTarget As UShort
    Public FTarget As UShort

    Public fontSize As Single = 8
    Public AVGPointSize As UShort = 3
    Public RangeBarSize As UShort = 4
    Public ShowBorder As Boolean = True
    Public ShowTitle As Boolean = False
    Public TitleHeight As UShort = 20
    Public TitleFontSize As UShort = 10
    Public Title As String = ""
    Public ShowLegend As Boolean = False
    Public XLabel As String = ""
    Public YLabel As String = ""

    Private IfInitializedSheet As Boolean = False
    Public IfFixMaxY As Boolean = True

    Public GridColor As System.Drawing.Color = Color.Peru
    Public AxisColor As System.Drawing.Color = Color.Black
    Public LabelColor As System.Drawing.Color = Color.Black
    Public UnitTitleColor As System.Drawing.Color = Color.Black
    Public PicColor As System.Drawing.Color = Color.LightGreen
    Public ChartColor As System.Drawing.Color = Color.LightYellow
    Public TargetColor As System.Drawing.Color = Color.Yellow
    Public RangeBarColor As System.Drawing.Color = Color.Blue
    Public AVGPointColor As System.Drawing.Color = Color.Red
    Public TitleBackColor As System.Drawing.Color = Color.Blue
    Public TitleFontColor As System.Drawing.Color = Color.White

    Private oG As System.Drawing.Graphics
    Private oGraph As System.Drawing.Bitmap
    Private oPen As System.Drawing.Pen
    Private oFont As System.Drawing.Font
    Private oSolidBrush As System.Drawing.SolidBrush
    ''' <summary>
    ''' Maps each pixel Point covered by a range bar to that bar's tooltip text; Point compares by
    ''' value, so a mouse position finds its entry.
    ''' </summary>
    Private HPoint As New Hashtable
    Private DataList As New List(Of PointData)
    ''' <summary>
    ''' With IfFixMaxY the axis top is 600 divided by this value, so the default gives 600 and 2
    ''' gives 300.
    ''' </summary>
    Public MaxyDivInteger As Single = 1


#End Region

#Region "Method"

    ''' <summary>
    ''' Resets the points and the axis maximum, and wipes the bitmap to PicColor so that a later
    ''' DrawGraph starts from an empty chart; it always returns True.
    ''' </summary>
    Public Function clearData() As Boolean
        Yscale_Max = 0
        HPoint.Clear()
        DataList.Clear()
        ' Before initializeChart there is no picture to clear.
        If Not IsNothing(oG) Then
            oG.Clear(PicColor)
            oG.Flush()
        End If
        Me.Invalidate()
        Return True
    End Function

    ' ------------------------------------------------------------------------------------------------
    '  Name    : Initialize Sheet
    '  Remark  : Sets up a graph object
    ' ------------------------------------------------------------------------------------------------
    Public Function initializeChart() As Boolean

        ' On any failure the function returns False, and IfInitializedSheet stays False.
        Try
            ' The bitmap is sized to the control at this moment. DrawGraph uses oG, so this must
            ' run first.
            oGraph = New System.Drawing.Bitmap(Me.Width, Me.Height, Drawing.Imaging.PixelFormat.Format32bppArgb)
            oG = System.Drawing.Graphics.FromImage(oGraph)
            oPen = New System.Drawing.Pen(System.Drawing.Color.Black)
            ' oFont takes fontSize as it is now, so changing fontSize later has no effect until
            ' initializeChart runs again.
            oFont = New System.Drawing.Font("Verdana", fontSize, System.Drawing.FontStyle.Regular)
            oSolidBrush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)

            ' PictureMain covers the control at the same size as the bitmap, so bitmap pixels and
            ' mouse coordinates in PictureMain match, which the HPoint lookups rely on.
            PictureMain.Left = 0
            PictureMain.Top = 0
            PictureMain.Width = Me.Width
            PictureMain.Height = Me.Height

            oG.Flush()
            Me.Invalidate()

            IfInitializedSheet = True

        Catch exx As Exception
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Redraws the whole chart into oGraph from DataList, back to front: background, title, border,
    ''' plot area, axis labels, target band, grid, range bars and then average dots, so the dots sit
    ''' on top of the bars. If any step throws, it prints the message and returns False.
    ''' </summary>
    Public Function DrawGraph() As Boolean
        ' The title and the axis top change these for this call only, so each call lays out alike.
        Dim savedUBoundary As Single = UBoundary, savedYscale_Max As UShort = Yscale_Max

        Try
            Dim txt As String
            ' The tips of the last draw go with its picture.
            HPoint.Clear()
            PictureMain.BackColor = PicColor
            oSolidBrush.Color = PicColor
            oG.FillRectangle(oSolidBrush, 0, 0, PictureMain.Width, PictureMain.Height)

            If ShowTitle Then
                oSolidBrush.Color = TitleBackColor
                oG.FillRectangle(oSolidBrush, 0, 0, PictureMain.Width, TitleHeight)
                ' The plot area starts below the title band. YAxisPoint reads UBoundary, so every
                ' later row shifts down by TitleHeight.
                UBoundary += TitleHeight
                oSolidBrush.Color = TitleFontColor
                Dim TitleOFont As New System.Drawing.Font("Arial", TitleFontSize, FontStyle.Bold)
                Dim tsize As SizeF = oG.MeasureString(Title, TitleOFont)
                Dim strposX As Single = CSng(PictureMain.Width / 2 - (tsize.Width / 2))
                Dim strposY As Single = CSng(TitleHeight / 2 - (tsize.Height / 2))
                oG.DrawString(Title, TitleOFont, oSolidBrush, strposX, strposY)
                TitleOFont.Dispose()
            End If

            If ShowBorder Then
                oPen.Color = Color.Black
                oG.DrawRectangle(oPen, 0, 0, PictureMain.Width - 1, PictureMain.Height - 1)
            End If

            oSolidBrush.Color = ChartColor
            oG.FillRectangle(oSolidBrush, LBoundary, UBoundary, PictureMain.Width - (LBoundary + RBoundary), PictureMain.Height - (UBoundary + DBoundary))

            Dim LabelOFont As New System.Drawing.Font("Arial", 10, System.Drawing.FontStyle.Bold)
            Dim StringPos As Single
            ' Centres XLabel under the plot area: the midpoint of the plot width, less half the
            ' text width.
            StringPos = (PictureMain.Width - (LBoundary + RBoundary)) / 2 + LBoundary
            StringPos = StringPos - (oG.MeasureString(XLabel, LabelOFont).Width / 2)
            oSolidBrush.Color = UnitTitleColor

            ' With the legend on, the label sits 30 pixels below the x axis; otherwise it sits 20
            ' pixels above the picture's bottom edge.
            If ShowLegend Then
                oG.DrawString(XLabel, LabelOFont, oSolidBrush, StringPos, YAxisPoint(0) + 30)
            Else
                oG.DrawString(XLabel, LabelOFont, oSolidBrush, StringPos, PictureMain.Height - 20)
            End If

            ' Centres the vertical YLabel on the plot's height; the text's horizontal measured
            ' width equals its length once drawn vertically.
            StringPos = (PictureMain.Height - (UBoundary + DBoundary)) / 2 + UBoundary
            StringPos = StringPos - (oG.MeasureString(YLabel, LabelOFont).Width / 2)
            Dim yStrFormat As New StringFormat
            yStrFormat.FormatFlags = StringFormatFlags.DirectionVertical
            oG.DrawString(YLabel, LabelOFont, oSolidBrush, 3, StringPos, yStrFormat)
            LabelOFont.Dispose()
            yStrFormat.Dispose()


            ' Pixels per unit. A 400-wide control gives a plot 330 wide, so 10 points give an
            ' XPoint of 33. With Yscale_Max 600 and a 300-high control, the plot is 230 high and
            ' YPoint is about 0.383.
            Xscale_Max = CUShort(DataList.Count)
            ' MaxY turns the tracked maximum into the axis top; the Finally block puts the tracked
            ' value back afterwards.
            Yscale_Max = Me.MaxY(Yscale_Max)

            XPoint = (PictureMain.Width - (LBoundary + RBoundary)) / Xscale_Max
            YPoint = (PictureMain.Height - (UBoundary + DBoundary)) / Yscale_Max


            oSolidBrush.Color = TargetColor
            oG.FillRectangle(oSolidBrush, LBoundary, YAxisPoint(UTarget), PictureMain.Width - (LBoundary + RBoundary), YAxisPoint(FTarget) - YAxisPoint(UTarget))

            oSolidBrush.Color = LabelColor

            Dim i As Short
            Dim j As Short
            Dim labelWidth As Single

            ' Draws a gridline, tick and number every YUnitLabel units from zero; 600 and 20 give
            ' 31 lines. The numbers are padded to three characters and start 28 pixels left of the
            ' axis.
            For i = 0 To Yscale_Max Step YUnitLabel
                If (YGrid) Then
                    oPen.Color = GridColor
                    oG.DrawLine(oPen, LBoundary, YAxisPoint(i), PictureMain.Width - RBoundary, YAxisPoint(i))
                End If
                oPen.Color = AxisColor
                oG.DrawLine(oPen, LBoundary - 3, YAxisPoint(i), LBoundary, YAxisPoint(i))
                oG.DrawString(i.ToString.Trim.PadLeft(3), oFont, oSolidBrush, LBoundary - 28, YAxisPoint(i) - 6)
            Next i

            ' Draws Xscale_Max + 1 vertical lines on the column edges; each one also runs 3 pixels
            ' below the axis as a tick.
            For j = 0 To Xscale_Max
                If (XGrid) Then
                    oPen.Color = GridColor
                    oG.DrawLine(oPen, j * XPoint + LBoundary, YAxisPoint(Yscale_Max), j * XPoint + LBoundary, YAxisPoint(0))
                End If
                oPen.Color = AxisColor
                oG.DrawLine(oPen, j * XPoint + LBoundary, YAxisPoint(0), j * XPoint + LBoundary, PictureMain.Height - (DBoundary - 3))
            Next j

            ' Column i is centred at LBoundary + (i + 0.5) * XPoint, written below as (i + 1) *
            ' XPoint - XPoint / 2.
            For i = 0 To CShort(DataList.Count - 1)
                oSolidBrush.Color = LabelColor
                labelWidth = oG.MeasureString(DataList(i).XLabel, oFont).Width
                If labelWidth < XPoint Then
                    oG.DrawString(DataList(i).XLabel, oFont, oSolidBrush, (i + 1) * XPoint + LBoundary - (XPoint / 2) - (labelWidth / 2), YAxisPoint(0) + 6)
                Else
                    ' When labels are wider than a column, only some are drawn. A label 50 wide in
                    ' 20-pixel columns gives a step of 3, so indexes 1, 4, 7 and so on are shown.
                    If i Mod Math.Ceiling(labelWidth / XPoint) = 1 Then
                        oG.DrawString(DataList(i).XLabel, oFont, oSolidBrush, (i + 1) * XPoint + LBoundary - (XPoint / 2) - (labelWidth / 2), YAxisPoint(0) + 6)
                    End If
                End If

                ' Points whose average is zero or less get no bar, no tooltip and no dot, and they
                ' break the average line.
                If DataList(i).AVG > 0 Then
                    oSolidBrush.Color = RangeBarColor
                    ' The bar is RangeBarSize * 2 wide, centred on the column, and runs from the
                    ' Max row down to the Min row.
                    oG.FillRectangle(oSolidBrush, (i + 1) * XPoint + LBoundary - (XPoint / 2) - RangeBarSize, YAxisPoint(DataList(i).Max), RangeBarSize * 2, YAxisPoint(DataList(i).Min) - YAxisPoint(DataList(i).Max))
                    txt = "Maximum:" & DataList(i).Max & vbCrLf & "Minimum:" & DataList(i).Min & vbCrLf & "Average:" & DataList(i).AVG
                    AddHashTable((i + 1) * XPoint + LBoundary - (XPoint / 2) - RangeBarSize, YAxisPoint(DataList(i).Max), YAxisPoint(DataList(i).Min) - YAxisPoint(DataList(i).Max), txt)
                End If
            Next

            For i = 0 To CShort(DataList.Count - 1)
                If DataList(i).AVG > 0 Then
                    oSolidBrush.Color = AVGPointColor
                    oG.FillEllipse(oSolidBrush, (i + 1) * XPoint + LBoundary - (XPoint / 2) - AVGPointSize, YAxisPoint(DataList(i).AVG) - AVGPointSize, AVGPointSize * 2, AVGPointSize * 2)
                    oPen.Color = AVGPointColor
                    Dim linedata As Boolean = False
                    ' Draws a line to the next column's average only when that point also has a
                    ' positive average; the last point has no point after it.
                    If Not i = DataList.Count - 1 Then
                        If DataList(i + 1).AVG > 0 Then
                            linedata = True
                        End If
                    End If
                    If linedata Then
                        oG.DrawLine(oPen, (i + 1) * XPoint + LBoundary - (XPoint / 2), YAxisPoint(DataList(i).AVG), (i + 2) * XPoint + LBoundary - (XPoint / 2), YAxisPoint(DataList(i + 1).AVG))
                    End If
                End If
            Next
            oPen.Color = AxisColor
            ' Draws the plot outline last so that it sits over the bars and gridlines.
            oG.DrawRectangle(oPen, LBoundary, UBoundary, PictureMain.Width - (LBoundary + RBoundary), PictureMain.Height - (UBoundary + DBoundary))

        Catch ex As Exception
            Debug.Print(ex.Message)
            Return False
        Finally
            UBoundary = savedUBoundary : Yscale_Max = savedYscale_Max
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Registers every pixel of a bar rectangle, from x to x + 2 * RangeBarSize - 1 across and from
    ''' y to y + h - 1 down, under the bar's text. Where bars overlap, the first one keeps the
    ''' pixel. A bar with Max equal to Min registers nothing, because the inner loop runs to -1.
    ''' </summary>
    Private Sub AddHashTable(ByVal x As Single, ByVal y As Single, ByVal h As Single, ByVal str As String)
        Dim i As UShort
        Dim j As Integer
        Dim tpoint As Point
        For i = 0 To CUShort(RangeBarSize * 2 - 1)
            For j = 0 To CInt(h - 1)
                tpoint = New Point(CInt(x + i), CInt(y + j))
                If Not HPoint.Contains(tpoint) Then
                    HPoint.Add(tpoint, str)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Converts a data value to a pixel row: 0 maps to the plot bottom (Height - DBoundary) and
    ''' Yscale_Max maps to UBoundary. With Height 300, margins 20 and 50, and YPoint 230/600, the
    ''' value 300 lands at 20 + 230 - 115 = 135. YPoint must already have been set by DrawGraph.
    ''' </summary>
    Private Function YAxisPoint(ByVal y As Single) As Single
        Return UBoundary + (PictureMain.Height - (UBoundary + DBoundary) - (y * YPoint))
    End Function

    Private Sub BG_RangeAVGChart_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    End Sub

    Private Sub BG_RangeAVGChart_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        ' Hands over the same bitmap object on every paint, so PictureMain shows whatever
        ' DrawGraph last drew into it.
        If Not IsNothing(oGraph) Then
            lblDesc.Visible = False
            PictureMain.Image = oGraph
            PictureMain.Visible = True
        Else
            lblDesc.Left = 0
            lblDesc.Top = 0
            lblDesc.Width = Me.Width
            lblDesc.Height = Me.Height
            lblDesc.Text = "BG_RangeAVGChar Control - " & vbCrLf & vbCrLf & "Not Initialized (or) No graph to display"
            lblDesc.TextAlign = Drawing.ContentAlignment.MiddleCenter
            lblDesc.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Returns the Y axis top. With IfFixMaxY it ignores y. Otherwise it rounds y up to the next
    ''' step of its leading digit: 347 becomes 400, 950 becomes 1000 and 0 becomes 1.
    ''' </summary>
    Private Function MaxY(ByVal y As Single) As UShort
        Dim ytmp, firstDigit As UShort
        If IfFixMaxY Then
            ytmp = CUShort(600 / MaxyDivInteger)
        Else
            ytmp = CUShort(Math.Round(y))
            firstDigit = CUShort(Mid(ytmp.ToString, 1, 1))
            ytmp = CUShort((firstDigit + 1) & StrDup(ytmp.ToString.Length - 1, "0"))
        End If
        Return ytmp
    End Function

    ''' <summary>
    ''' Appends one point and raises the tracked maximum to MMax. A Max too large for CUShort throws
    ''' before the add, so the call returns False and the point is dropped. A negative Max is stored
    ''' without changing the maximum.
    ''' </summary>
    Public Function AddPoint(ByVal MXLabel As String, ByVal MMax As Single, ByVal MMin As Single, ByVal MAVG As Single) As Boolean

        Try
            If MMax > Yscale_Max Then
                Yscale_Max = CUShort(MMax)
            End If

            Dim newpoint As PointData
            newpoint.XLabel = MXLabel
            newpoint.Max = MMax
            newpoint.Min = MMin
            newpoint.AVG = MAVG
            DataList.Add(newpoint)

        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function

    Private Sub PictureMain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureMain.Click


    End Sub

    Private Sub PictureMain_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureMain.MouseMove
        ' The lookup is by exact pixel, so the tooltip shows only while the pointer is over a
        ' registered bar pixel.
        Dim tmppoint As New Point(e.X, e.Y)
        If HPoint.Contains(tmppoint) Then
            Label1.Text = HPoint.Item(tmppoint).ToString
            Label1.Location = New Point(MouseLabelX(e.X, Label1.Width), e.Y + 26)
            Label1.ForeColor = Color.Black
            Label1.Visible = True

        Else
            Label1.Visible = False

        End If
    End Sub

    ''' <summary>
    ''' Places the tooltip 30 pixels left of the pointer, and further left by however much it would
    ''' pass PictureMain's right edge. A width of 400, x of 380 and label width of 60 give an
    ''' overflow of 40 and a result of 310.
    ''' </summary>
    Private Function MouseLabelX(ByVal x As UShort, ByVal w As UShort) As Short
        Dim R As Integer
        R = (x + w) - PictureMain.Width
        If R > 0 Then
            Return CShort(x - (30 + R))
        Else
            Return CShort(x - 30)
        End If
    End Function

    ''' <summary>
    ''' Writes the bitmap to a temporary BMP file, reads it back as bytes and deletes the file.
    ''' oGraph must exist, so initializeChart has to have run first.
    ''' </summary>
    Public Function saveGraph() As Byte()
        Dim fn As String
        fn = My.Computer.FileSystem.GetTempFileName
        oGraph.Save(fn, System.Drawing.Imaging.ImageFormat.Bmp)
        saveGraph = My.Computer.FileSystem.ReadAllBytes(fn)
        My.Computer.FileSystem.DeleteFile(fn)
    End Function

#End Region

End Class
