''' <summary>
''' Draws readings grouped into X slots onto an off-screen bitmap that a PictureBox shows. The chart
''' can hold four extra dot-and-line series and a linked line of averages, or it can show a
''' max/min/average view for each slot. Callers run initializeGraphSheet first to create the bitmap
''' and drawing objects. They then feed data through the Add functions, which also raise Yscale_Max,
''' and call DrawGraph to repaint the whole bitmap; clearData empties the data between rounds.
''' DrawGraph picks the Y axis top with MaxY, turns values into pixels with YAxisPoint, and fills
''' two pixel-keyed hashtables that the MouseMove handler reads to show hover text in Label1.
''' </summary>
Public Class BG_ScatterAVGChart

#Region " Structures "

    ''' <summary>
    ''' One stored reading. MDate is text joined with the value to form the hover label, and MValue
    ''' is the plotted value. Readings of 0 or below are kept but never drawn.
    ''' </summary>
    Private Structure PointData
        Public MDate As String
        Public MValue As Single
    End Structure

#End Region

#Region "Process"
    ''' <summary>
    ''' 清空所有作图资料
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function clearData() As Boolean
        ' Yscale_Max returns to 0 so that the next round of Add* calls works out the Y range from
        ' the new data alone. Before initializeGraphSheet there is no picture to clear.
        Yscale_Max = 0
        ' Every series, the averages, the max/min lists and both hover tables are emptied.
        ' Margins, colours and the other public settings keep their values.
        DrawPoint.Clear()
        Draw_Avg_Line_Point1.Clear()
        Draw_Avg_Line_Point2.Clear()
        Draw_Avg_Line_Point3.Clear()
        Draw_Avg_Line_Point4.Clear()
        HPoint.Clear()
        AVGPoint.Clear()
        HPoint_AVG.Clear()
        If Not IsNothing(oG) Then
            oG.Clear(PicColor)
            oG.Flush()
        End If
        MaxGluPoint.Clear()
        minGluPoint.Clear()
        ' Invalidate raises Paint, which shows oGraph again, or the placeholder label if the sheet
        ' was never set up.
        Me.Invalidate()
        Return True
    End Function
    ''' <summary>
    ''' 初始化作图板
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function initializeGraphSheet() As Boolean
        Try
            ' The bitmap takes the control's size at this moment. DrawGraph sizes everything from
            ' PictureMain, which the lines below stretch to the same size, so after a resize the
            ' bitmap keeps its old size until this runs again.
            oGraph = New Bitmap(Width, Height, Imaging.PixelFormat.Format32bppArgb)
            ' oG draws into oGraph. Every drawing step in DrawGraph goes through it, so DrawGraph
            ' called before this has run throws inside its Try and returns False.
            oG = Graphics.FromImage(oGraph)
            oPen = New Pen(Color.Black)
            ' oFont is built from the public fontSize only here. It is used for axis numbers, slot
            ' labels and the type-2 values, so changing fontSize later has no effect until this
            ' runs again.
            oFont = New Font("Verdana", fontSize, FontStyle.Regular)
            oSolidBrush = New SolidBrush(Color.Black)
            oSolidBrush_AVG = New SolidBrush(Color.Black)
            oSolidBrush_Max = New SolidBrush(Color.Black)
            oSolidBrush_Min = New SolidBrush(Color.Black)
            ' PictureMain is moved to the control's corner and given the control's size, so it
            ' matches the bitmap created above.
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
    ''' 显示图档于画面
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub BG_ScatterAVGChart_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' oGraph exists only after initializeGraphSheet. Until then the control shows lblDesc,
        ' stretched over itself, with a placeholder message instead of the picture.
        If Not IsNothing(oGraph) Then
            lblDesc.Visible = False
            PictureMain.Image = oGraph
            PictureMain.Visible = True
        Else
            lblDesc.Left = 0
            lblDesc.Top = 0
            lblDesc.Width = Me.Width
            lblDesc.Height = Me.Height
            lblDesc.Text = "BG_ScatterAVGChart Control - " & vbNewLine & vbNewLine & "Not Initialized (or) No graph to display"
            lblDesc.TextAlign = ContentAlignment.MiddleCenter
            lblDesc.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' 加入作图所需点 X轴只写一个流水序.
    ''' </summary>
    ''' <param name="XData"></param>
    ''' <param name="MDate"></param>
    ''' <param name="MValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AddPoint(ByVal XData As String, ByVal MDate As String, ByVal MValue As Single) As Boolean
        ' Each distinct XData becomes one X slot in DrawGraph. Every reading added under the same
        ' key is drawn inside that slot, in call order.
        Try
            Dim pdata As PointData
            pdata.MDate = MDate
            pdata.MValue = MValue
            '改变Y轴的座标
            If Yscale_Max < MValue Then
                ' Yscale_Max is a UInt16, so the value is rounded on assignment, e.g. 150.6
                ' becomes 151. A value above 65535 throws here, so the call returns False and the
                ' reading is not stored, because the store comes after this step.
                Yscale_Max = MValue
            End If

            ' A key already seen gets the reading appended to its list, and a new key gets a fresh
            ' list. Readings of 0 or below are stored but skipped when drawing.
            If DrawPoint.ContainsKey(XData) = True Then
                DrawPoint(XData).Add(pdata)
            Else
                Dim MPD As New List(Of PointData)
                MPD.Add(pdata)
                DrawPoint.Add(XData, MPD)
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' 加入作图所需点（壹） X轴只写一个流水序.
    ''' </summary>
    ''' <param name="XData"></param>
    ''' <param name="MDate"></param>
    ''' <param name="MValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Add_Avg_Line_Point1(ByVal XData As String, ByVal MDate As String, ByVal MValue As Single) As Boolean
        ' Same storage rules as AddPoint, into the series DrawGraph draws in red. Only the first
        ' reading under each key becomes a vertex of that series' line; the later ones appear as
        ' dots only.
        Try
            Dim pdata As PointData
            pdata.MDate = MDate
            pdata.MValue = MValue
            '改变Y轴的座标
            If Yscale_Max < MValue Then
                Yscale_Max = MValue
            End If

            If Draw_Avg_Line_Point1.ContainsKey(XData) = True Then
                Draw_Avg_Line_Point1(XData).Add(pdata)
            Else
                Dim MPD As New List(Of PointData)
                MPD.Add(pdata)
                Draw_Avg_Line_Point1.Add(XData, MPD)
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' 加入作图所需点（贰） X轴只写一个流水序.
    ''' </summary>
    ''' <param name="XData"></param>
    ''' <param name="MDate"></param>
    ''' <param name="MValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Add_Avg_Line_Point2(ByVal XData As String, ByVal MDate As String, ByVal MValue As Single) As Boolean
        ' Same storage rules as AddPoint, into the series DrawGraph draws in green, with the first
        ' reading of each key used as the line vertex.
        Try
            Dim pdata As PointData
            pdata.MDate = MDate
            pdata.MValue = MValue
            '改变Y轴的座标
            If Yscale_Max < MValue Then
                Yscale_Max = MValue
            End If

            If Draw_Avg_Line_Point2.ContainsKey(XData) = True Then
                Draw_Avg_Line_Point2(XData).Add(pdata)
            Else
                Dim MPD As New List(Of PointData)
                MPD.Add(pdata)
                Draw_Avg_Line_Point2.Add(XData, MPD)
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' 加入作图所需点（参） X轴只写一个流水序.
    ''' </summary>
    ''' <param name="XData"></param>
    ''' <param name="MDate"></param>
    ''' <param name="MValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Add_Avg_Line_Point3(ByVal XData As String, ByVal MDate As String, ByVal MValue As Single) As Boolean
        ' Same storage rules as AddPoint, into the series DrawGraph draws in purple, with the
        ' first reading of each key used as the line vertex.
        Try
            Dim pdata As PointData
            pdata.MDate = MDate
            pdata.MValue = MValue
            '改变Y轴的座标
            If Yscale_Max < MValue Then
                Yscale_Max = MValue
            End If

            If Draw_Avg_Line_Point3.ContainsKey(XData) = True Then
                Draw_Avg_Line_Point3(XData).Add(pdata)
            Else
                Dim MPD As New List(Of PointData)
                MPD.Add(pdata)
                Draw_Avg_Line_Point3.Add(XData, MPD)
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' 加入作图所需点（肆） X轴只写一个流水序.
    ''' </summary>
    ''' <param name="XData"></param>
    ''' <param name="MDate"></param>
    ''' <param name="MValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Add_Avg_Line_Point4(ByVal XData As String, ByVal MDate As String, ByVal MValue As Single) As Boolean
        ' Same storage rules as AddPoint, into the series DrawGraph draws in dark red, with the
        ' first reading of each key used as the line vertex.
        Try
            Dim pdata As PointData
            pdata.MDate = MDate
            pdata.MValue = MValue
            '改变Y轴的座标
            If Yscale_Max < MValue Then
                Yscale_Max = MValue
            End If

            If Draw_Avg_Line_Point4.ContainsKey(XData) = True Then
                Draw_Avg_Line_Point4(XData).Add(pdata)
            Else
                Dim MPD As New List(Of PointData)
                MPD.Add(pdata)
                Draw_Avg_Line_Point4.Add(XData, MPD)
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' 加入平均点
    ''' </summary>
    ''' <param name="MValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AddAVGPoint(ByVal MValue As Single) As Boolean
        ' Averages have no key: the Nth value added is drawn at the centre of the Nth X slot, so
        ' callers add them in the order of the AddPoint keys. They do not raise Yscale_Max, and
        ' values above the axis top are drawn at the top edge.
        Try
            AVGPoint.Add(MValue)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' 加入最大最小点
    ''' </summary>
    ''' <param name="MaxValue"></param>
    ''' <param name="MinValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Add_Max_Min_GLU_Point(ByVal MaxValue As Single, ByVal MinValue As Single) As Boolean
        ' The two lists grow together, one pair per average. In view type 2, DrawGraph reads index
        ' i of both lists for each average i, so fewer pairs than averages throws inside DrawGraph
        ' and it returns False.
        Try
            MaxGluPoint.Add(MaxValue)
            minGluPoint.Add(MinValue)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' 图表之绘制
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DrawGraph() As Boolean
        ' Redraws the whole bitmap from the stored data. Later steps paint over earlier ones, so
        ' the order matters. The plot frame is drawn last so it stays on top. The title, the
        ' legend and the axis top change the margins and Yscale_Max for this call only.
        Dim savedUBoundary As Single = UBoundary, savedDBoundary As Single = DBoundary, savedYscale_Max As UInt16 = Yscale_Max
        ' Any exception inside is printed and turns into False, for example calling DrawGraph
        ' before initializeGraphSheet. The Finally block still restores the margins and
        ' Yscale_Max.
        Try
            ' The tips of the last draw go with its picture.
            HPoint.Clear()
            HPoint_AVG.Clear()
            PictureMain.BackColor = PicColor
            oSolidBrush.Color = PicColor
            ' The whole bitmap is painted in PicColor first, so nothing from the previous draw
            ' remains.
            oG.FillRectangle(oSolidBrush, 0, 0, PictureMain.Width, PictureMain.Height)

            Dim rowIndex, XIndex As Short

            Dim captionPos As Single
            Dim pointWidth As Single
            If ShowTitle Then
                oSolidBrush.Color = TitleBackColor
                oG.FillRectangle(oSolidBrush, 0, 0, PictureMain.Width, TitleHeight)
                UBoundary += TitleHeight
                ' Draw out the title
                oSolidBrush.Color = TitleFontColor
                Dim fontTitle As Font
                fontTitle = New Font("Arial", TitleFontSize, FontStyle.Bold)
                'Drawing Title
                Dim fw, fh As Single
                fw = oG.MeasureString(Title, fontTitle).Width
                ' The title is centred across the picture. E.g. a 200 px wide picture and a 60 px
                ' wide title start at 100 - 30 = 70.
                fw = (PictureMain.Width / 2) - (fw / 2)
                fh = oG.MeasureString(Title, fontTitle).Height
                ' The same centring is used vertically inside the TitleHeight band.
                fh = (TitleHeight / 2) - (fh / 2)
                oG.DrawString(Title, fontTitle, oSolidBrush, fw, fh)
                fontTitle.Dispose()
            End If

            If ShowLegend Then

                ' Draw out the legend
                Dim LegendBoundary As Short
                ' Reserves 40 extra px under the plot for the legend, whose box sits in the bottom
                ' 28 px of the control.
                DBoundary = DBoundary + 40
                LegendBoundary = 28 '图例区高度
                oPen.Color = Color.Black
                ' Legend items use fixed offsets from LBoundary: the reading dot at +0, its text
                ' at +10, the average square at +108, its text at +118, all inside a box 300 px
                ' wide.
                oG.DrawRectangle(oPen, LBoundary - 3, PictureMain.Height - LegendBoundary - 6, 300, 22)

                oSolidBrush.Color = PointColor
                oG.FillEllipse(oSolidBrush, LBoundary, PictureMain.Height - LegendBoundary, 8, 8)

                Dim fontBGreadlegend As Font
                fontBGreadlegend = New Font("Arial", 10, FontStyle.Regular)
                oSolidBrush.Color = Color.Black
                oG.DrawString(BGLegend, fontBGreadlegend, oSolidBrush, LBoundary + 10, PictureMain.Height - LegendBoundary - 4)

                oSolidBrush.Color = AVGPointColor
                oG.FillRectangle(oSolidBrush, LBoundary + 108, PictureMain.Height - LegendBoundary, PointSize2 * 2, PointSize2 * 2)

                oSolidBrush.Color = Color.Black
                oG.DrawString(BGAVGLegend, fontBGreadlegend, oSolidBrush, LBoundary + 118, PictureMain.Height - LegendBoundary - 4)
                fontBGreadlegend.Dispose()

            End If

            If ShowBorder Then
                oPen.Color = Color.Black
                oG.DrawRectangle(oPen, 0, 0, PictureMain.Width - 1, PictureMain.Height - 1)
            End If

            oSolidBrush.Color = ChartColor
            ' The chart area is the picture minus the four margins, and every plotted coordinate
            ' below falls inside this rectangle.
            oG.FillRectangle(oSolidBrush, LBoundary, UBoundary, PictureMain.Width - (LBoundary + RBoundary), PictureMain.Height - (UBoundary + DBoundary))

            Dim fontAxisTitle As Font
            fontAxisTitle = New Font("Arial", 10, FontStyle.Bold)

            ' Centres the X label under the plot area: take the middle of the plot width plus
            ' LBoundary, then subtract half the text width.
            captionPos = ((PictureMain.Width - (LBoundary + RBoundary)) / 2) + LBoundary
            captionPos = captionPos - oG.MeasureString(XLabel, fontAxisTitle).Width / 2
            oSolidBrush.Color = UnitTitleColor
            If ShowLegend Then
                ' YAxisPoint(0) works out to Height - DBoundary, the plot's bottom edge. The label
                ' therefore lands 30 px below the plot and above the legend.
                oG.DrawString(XLabel, fontAxisTitle, oSolidBrush, captionPos, YAxisPoint(0) + 30)
            Else
                oG.DrawString(XLabel, fontAxisTitle, oSolidBrush, captionPos, PictureMain.Height - 20)
            End If

            If YLabel_horizontal = False Then
                ' The vertical Y label is centred along the plot height and drawn 3 px from the
                ' left edge.
                captionPos = ((PictureMain.Height - (UBoundary + DBoundary)) / 2) + UBoundary
                captionPos = captionPos - oG.MeasureString(YLabel, fontAxisTitle).Width / 2
                Dim s As StringFormat = New StringFormat
                s.FormatFlags = StringFormatFlags.DirectionVertical
                oG.DrawString(YLabel, fontAxisTitle, oSolidBrush, 3, captionPos, s)
                s.Dispose()
            Else
                If YLabel_horizontal = True Then
                    ' Position depends on Label1, the hover label, at draw time. With LBoundary 50
                    ' and Label1 100 px wide this gives -25 + 50 = 25 px from the left, and the
                    ' text sits 20 px above the plot top.
                    captionPos = ((0 - LBoundary) / 2) + (Label1.Width / 2)
                    Dim s As StringFormat = New StringFormat
                    oG.DrawString(YLabel, fontAxisTitle, oSolidBrush, captionPos, UBoundary - 20, s)
                    s.Dispose()
                End If
            End If
            fontAxisTitle.Dispose()

            ' One X slot per distinct AddPoint key. The extra series and the averages are laid out
            ' on the same slot width, each counting its own entries.
            Xscale_Max = DrawPoint.Count
            ' The two prints show the largest value added and the axis top that MaxY picks from
            ' it.
            Debug.Print(Me.Yscale_Max)

            '设定Y轴刻度标准
            Me.Yscale_Max = Me.MaxY(Me.Yscale_Max)
            Debug.Print(Me.Yscale_Max)
            ' Calculate X and Y scale multipliers using the ratio of the largest data values range and the dimensions of the chart area
            XPoint = (PictureMain.Width - (LBoundary + RBoundary)) / Xscale_Max
            YPoint = (PictureMain.Height - (UBoundary + DBoundary)) / Yscale_Max

            ' Draw out the target area using the target bounds
            oSolidBrush.Color = TargetColor
            ' The band runs from value UTarget down to value FTarget. Its height is positive only
            ' when UTarget is greater than FTarget, since higher values map to smaller Y pixels;
            ' with both at 0 it has no height.
            oG.FillRectangle(oSolidBrush, LBoundary, YAxisPoint(UTarget), PictureMain.Width - (LBoundary + RBoundary), YAxisPoint(FTarget) - YAxisPoint(UTarget))

            ' Draw the Y Axis label values as defined by the YUnitLabel property.
            oSolidBrush.Color = LabelColor
            ' Ticks run from 0 to the axis top in steps of YUnitLabel, which MaxY has just set.
            ' Top 200 with step 20 gives 11 ticks, 0 to 200, with the numbers padded to 3
            ' characters and drawn 28 px left of the plot.
            For rowIndex = 0 To Yscale_Max Step YUnitLabel
                If YGrid Then
                    oPen.Color = GridColor
                    oG.DrawLine(oPen, LBoundary, YAxisPoint(rowIndex), PictureMain.Width - RBoundary, YAxisPoint(rowIndex))
                End If
                oPen.Color = AxisColor
                oG.DrawLine(oPen, LBoundary - 3, YAxisPoint(rowIndex), LBoundary, YAxisPoint(rowIndex))
                oG.DrawString(rowIndex.ToString.Trim.PadLeft(3, " "), oFont, oSolidBrush, LBoundary - 28, YAxisPoint(rowIndex) - 6)
            Next


            'Draw X-axis grids and label
            For XIndex = 0 To Xscale_Max
                ' Xscale_Max + 1 lines bound Xscale_Max slots. Each line also gets a short tick
                ' reaching 3 px below the plot bottom.
                If XGrid Then
                    oPen.Color = GridColor
                    oG.DrawLine(oPen, (XIndex * XPoint) + LBoundary, YAxisPoint(Yscale_Max), (XIndex * XPoint) + LBoundary, YAxisPoint(0))
                End If
                oPen.Color = AxisColor
                oG.DrawLine(oPen, (XIndex * XPoint) + LBoundary, YAxisPoint(0), (XIndex * XPoint) + LBoundary, PictureMain.Height - (DBoundary - 3))
            Next

            'plot graph points
            XIndex = 1
            ' Slots follow the dictionary's key enumeration, and XIndex counts them from 1. Slot n
            ' therefore spans LBoundary + (n-1)*XPoint to LBoundary + n*XPoint.
            For Each key As String In DrawPoint.Keys

                ' The colour is set again for each key, because the dots drawn below switch the
                ' shared brush to PointColor.
                oSolidBrush.Color = LabelColor      '设定X轴标题颜色
                Dim LString_w As Single
                LString_w = oG.MeasureString(key, oFont).Width
                ' A key narrower than the slot is centred on it. E.g. LBoundary 50, XPoint 60,
                ' slot 2 and text 20 px wide: 120 + 50 - 30 - 10 = 130.
                If LString_w < XPoint Then
                    oG.DrawString(key, oFont, oSolidBrush, (XIndex * XPoint) + LBoundary - (XPoint / 2) - (LString_w / 2), YAxisPoint(0) + 6)
                Else
                    ' A wider key is drawn only on every k-th slot, where k is its width divided
                    ' by XPoint and rounded up, so labels do not run into each other. Width 130
                    ' with XPoint 60 gives k = 3, so slots 1, 4, 7 and so on are labelled.
                    If XIndex Mod Math.Ceiling(LString_w / XPoint) = 1 Then
                        oG.DrawString(key, oFont, oSolidBrush, (XIndex * XPoint) + LBoundary - (XPoint / 2) - (LString_w / 2), YAxisPoint(0) + 6)
                    End If
                End If
                oSolidBrush.Color = PointColor
                ' Readings of one slot are spread evenly inside it. With XPoint 60 and 3 readings,
                ' pointWidth is 15, so the dots sit 15, 30 and 45 px into the slot, shifted left
                ' by PointSize.
                pointWidth = XPoint / (DrawPoint(key).Count + 1)
                '正常显示
                If Draw_normal_GLU_type = 1 Then
                    ' This sets the public PointSize to 2 on each draw, replacing any caller
                    ' value. AddHashTable sizes the hover area from it, so each reading answers
                    ' over 4 by 4 px while its dot is 6 px wide.
                    PointSize = 2
                    For index2 As UInt16 = 1 To DrawPoint(key).Count
                        If DrawPoint(key).Item(index2 - 1).MValue > 0 Then
                            Dim mouseLabelTextBG As String
                            ' The hover text is the reading's MDate, a space, then its value.
                            mouseLabelTextBG = DrawPoint(key).Item(index2 - 1).MDate & " " & DrawPoint(key).Item(index2 - 1).MValue.ToString

                            ' A reading above the axis top is drawn on the top edge, but its hover
                            ' text still shows the real value.
                            Select Case DrawPoint(key).Item(index2 - 1).MValue > Yscale_Max
                                Case True
                                    '超过 Y轴的最高值启示点在最顶部
                                    oG.FillEllipse(oSolidBrush, LBoundary + (pointWidth * index2 + XPoint * (XIndex - 1)) - PointSize, YAxisPoint(Yscale_Max) - PointSize, PointSize * 3, PointSize * 3)
                                    ' The hover area starts at the dot's top-left corner, the same
                                    ' point FillEllipse uses.
                                    AddHashTable(LBoundary + (pointWidth * index2 + XPoint * (XIndex - 1)) - PointSize, YAxisPoint(Yscale_Max) - PointSize, mouseLabelTextBG)
                                Case False
                                    oG.FillEllipse(oSolidBrush, LBoundary + (pointWidth * index2 + XPoint * (XIndex - 1)) - PointSize, YAxisPoint(DrawPoint(key).Item(index2 - 1).MValue) - PointSize, PointSize * 3, PointSize * 3)
                                    AddHashTable(LBoundary + (pointWidth * index2 + XPoint * (XIndex - 1)) - PointSize, YAxisPoint(DrawPoint(key).Item(index2 - 1).MValue) - PointSize, mouseLabelTextBG)
                            End Select
                        End If
                    Next
                End If

                XIndex += 1
            Next

            ' The extra series are drawn after the main dots, each in its own colour, and all
            ' reuse AVGPoint_Temp. Their slot number counts their own keys, not DrawPoint's.
            If Draw_Avg_Line_Point1.Count <> 0 Then
                AVGPoint_Temp.Clear()
                XIndex = 1
                For Each key As String In Draw_Avg_Line_Point1.Keys
                    oSolidBrush.Color = Color.Red
                    Dim pointWidth1 As Single
                    ' Same even spread as the main dots, but with 4 px dots (PointSize * 2) and no
                    ' hover text.
                    pointWidth1 = XPoint / (Draw_Avg_Line_Point1(key).Count + 1)
                    ' Outside view type 1, these series add neither dots nor line vertices.
                    If Draw_normal_GLU_type = 1 Then
                        PointSize = 2
                        For index2 As UInt16 = 1 To Draw_Avg_Line_Point1(key).Count
                            If Draw_Avg_Line_Point1(key).Item(index2 - 1).MValue > 0 Then
                                Select Case Draw_Avg_Line_Point1(key).Item(index2 - 1).MValue > Yscale_Max
                                    Case True
                                        oG.FillEllipse(oSolidBrush, LBoundary + (pointWidth1 * index2 + XPoint * (XIndex - 1)) - PointSize, YAxisPoint(Yscale_Max) - PointSize, PointSize * 2, PointSize * 2)
                                    Case False
                                        oG.FillEllipse(oSolidBrush, LBoundary + (pointWidth1 * index2 + XPoint * (XIndex - 1)) - PointSize, YAxisPoint(Draw_Avg_Line_Point1(key).Item(index2 - 1).MValue) - PointSize, PointSize * 2, PointSize * 2)
                                End Select

                            End If
                        Next
                        ' One value a slot, 0 included, so that index i stays slot i.
                        AVGPoint_Temp.Add(Draw_Avg_Line_Point1(key).Item(0).MValue)
                    End If

                    XIndex += 1
                Next
                ''先画低平均点
                If Draw_normal_GLU_type = 1 Then
                    ' The pen keeps width 2 and this colour until the average block or view type 2
                    ' changes it.
                    oPen.Width = 2
                    oPen.Brush = Brushes.Red
                    oPen.Color = Color.Red
                    ' Consecutive slots are joined only when both vertex values are above 0, so a
                    ' 0 breaks the line. Each segment runs from the centre of slot i to PointSize2
                    ' px short of the centre of slot i+1, after both ends are clamped to the axis
                    ' top.
                    For iAVG2 As Single = 0 To AVGPoint_Temp.Count - 1
                        Dim x2 As Single = LBoundary + (XPoint * iAVG2) + (XPoint / 2) - PointSize2
                        If iAVG2 < AVGPoint_Temp.Count - 1 Then
                            If AVGPoint_Temp.Item(iAVG2) > 0 AndAlso AVGPoint_Temp.Item(iAVG2 + 1) > 0 Then
                                If AVGPoint_Temp.Item(iAVG2) > Yscale_Max Then '超过 Y轴的最高值启示点在最顶部
                                    ' Clamping writes into AVGPoint_Temp itself, which is rebuilt
                                    ' for each series, so the stored readings stay untouched.
                                    AVGPoint_Temp.Item(iAVG2) = Yscale_Max
                                End If
                                If AVGPoint_Temp.Item(iAVG2 + 1) > Yscale_Max Then '超过 Y轴的最高值启示点在最顶部
                                    AVGPoint_Temp.Item(iAVG2 + 1) = Yscale_Max
                                End If
                                oG.DrawLine(oPen, x2 + PointSize2, YAxisPoint(AVGPoint_Temp.Item(iAVG2)), x2 + XPoint, YAxisPoint(AVGPoint_Temp.Item(iAVG2 + 1)))
                            End If
                        End If
                    Next
                End If
            End If

            ' The second series, drawn in green with the same steps as the red one above.
            If Draw_Avg_Line_Point2.Count <> 0 Then
                AVGPoint_Temp.Clear()
                XIndex = 1
                For Each key As String In Draw_Avg_Line_Point2.Keys
                    oSolidBrush.Color = Color.Green
                    Dim pointWidth2 As Single
                    pointWidth2 = XPoint / (Draw_Avg_Line_Point2(key).Count + 1)
                    If Draw_normal_GLU_type = 1 Then
                        PointSize = 2
                        For index2 As UInt16 = 1 To Draw_Avg_Line_Point2(key).Count
                            If Draw_Avg_Line_Point2(key).Item(index2 - 1).MValue > 0 Then
                                Select Case Draw_Avg_Line_Point2(key).Item(index2 - 1).MValue > Yscale_Max
                                    Case True
                                        oG.FillEllipse(oSolidBrush, LBoundary + (pointWidth2 * index2 + XPoint * (XIndex - 1)) - PointSize, YAxisPoint(Yscale_Max) - PointSize, PointSize * 2, PointSize * 2)
                                    Case False
                                        oG.FillEllipse(oSolidBrush, LBoundary + (pointWidth2 * index2 + XPoint * (XIndex - 1)) - PointSize, YAxisPoint(Draw_Avg_Line_Point2(key).Item(index2 - 1).MValue) - PointSize, PointSize * 2, PointSize * 2)
                                End Select

                            End If
                        Next
                        ' One value a slot, 0 included, so that index i stays slot i.
                        AVGPoint_Temp.Add(Draw_Avg_Line_Point2(key).Item(0).MValue)
                    End If

                    XIndex += 1
                Next
                ''先画低平均点
                If Draw_normal_GLU_type = 1 Then
                    oPen.Width = 2
                    oPen.Brush = Brushes.Green
                    oPen.Color = Color.Green
                    For iAVG2 As Single = 0 To AVGPoint_Temp.Count - 1
                        Dim x2 As Single = LBoundary + (XPoint * iAVG2) + (XPoint / 2) - PointSize2
                        If iAVG2 < AVGPoint_Temp.Count - 1 Then
                            If AVGPoint_Temp.Item(iAVG2) > 0 AndAlso AVGPoint_Temp.Item(iAVG2 + 1) > 0 Then
                                If AVGPoint_Temp.Item(iAVG2) > Yscale_Max Then '超过 Y轴的最高值启示点在最顶部
                                    AVGPoint_Temp.Item(iAVG2) = Yscale_Max
                                End If
                                If AVGPoint_Temp.Item(iAVG2 + 1) > Yscale_Max Then '超过 Y轴的最高值启示点在最顶部
                                    AVGPoint_Temp.Item(iAVG2 + 1) = Yscale_Max
                                End If
                                oG.DrawLine(oPen, x2 + PointSize2, YAxisPoint(AVGPoint_Temp.Item(iAVG2)), x2 + XPoint, YAxisPoint(AVGPoint_Temp.Item(iAVG2 + 1)))
                            End If
                        End If
                    Next
                End If
            End If

            If Draw_Avg_Line_Point2.Count <> 0 Then
                AVGPoint_Temp.Clear()
                XIndex = 1
                For Each key As String In Draw_Avg_Line_Point2.Keys
                    oSolidBrush.Color = Color.Green
                    Dim pointWidth2 As Single
                    pointWidth2 = XPoint / (Draw_Avg_Line_Point2(key).Count + 1)
                    If Draw_normal_GLU_type = 1 Then
                        PointSize = 2
                        For index2 As UInt16 = 1 To Draw_Avg_Line_Point2(key).Count
                            If Draw_Avg_Line_Point2(key).Item(index2 - 1).MValue > 0 Then
                                Select Case Draw_Avg_Line_Point2(key).Item(index2 - 1).MValue > Yscale_Max
                                    Case True
                                        oG.FillEllipse(oSolidBrush, LBoundary + (pointWidth2 * index2 + XPoint * (XIndex - 1)) - PointSize, YAxisPoint(Yscale_Max) - PointSize, PointSize * 2, PointSize * 2)
                                    Case False
                                        oG.FillEllipse(oSolidBrush, LBoundary + (pointWidth2 * index2 + XPoint * (XIndex - 1)) - PointSize, YAxisPoint(Draw_Avg_Line_Point2(key).Item(index2 - 1).MValue) - PointSize, PointSize * 2, PointSize * 2)
                                End Select

                            End If
                        Next
                        ' One value a slot, 0 included, so that index i stays slot i.
                        AVGPoint_Temp.Add(Draw_Avg_Line_Point2(key).Item(0).MValue)
                    End If

                    XIndex += 1
                Next
                ''先画低平均点
                If Draw_normal_GLU_type = 1 Then
                    oPen.Width = 2
                    oPen.Brush = Brushes.Green
                    oPen.Color = Color.Green
                    For iAVG2 As Single = 0 To AVGPoint_Temp.Count - 1
                        Dim x2 As Single = LBoundary + (XPoint * iAVG2) + (XPoint / 2) - PointSize2
                        If iAVG2 < AVGPoint_Temp.Count - 1 Then
                            If AVGPoint_Temp.Item(iAVG2) > 0 AndAlso AVGPoint_Temp.Item(iAVG2 + 1) > 0 Then
                                If AVGPoint_Temp.Item(iAVG2) > Yscale_Max Then '超过 Y轴的最高值启示点在最顶部
                                    AVGPoint_Temp.Item(iAVG2) = Yscale_Max
                                End If
                                If AVGPoint_Temp.Item(iAVG2 + 1) > Yscale_Max Then '超过 Y轴的最高值启示点在最顶部
                                    AVGPoint_Temp.Item(iAVG2 + 1) = Yscale_Max
                                End If
                                oG.DrawLine(oPen, x2 + PointSize2, YAxisPoint(AVGPoint_Temp.Item(iAVG2)), x2 + XPoint, YAxisPoint(AVGPoint_Temp.Item(iAVG2 + 1)))
                            End If
                        End If
                    Next
                End If
            End If

            ' The third series, drawn in purple with the same steps.
            If Draw_Avg_Line_Point3.Count <> 0 Then
                AVGPoint_Temp.Clear()
                XIndex = 1
                For Each key As String In Draw_Avg_Line_Point3.Keys
                    oSolidBrush.Color = Color.Purple
                    Dim pointWidth3 As Single
                    pointWidth3 = XPoint / (Draw_Avg_Line_Point3(key).Count + 1)
                    If Draw_normal_GLU_type = 1 Then
                        PointSize = 2
                        For index2 As UInt16 = 1 To Draw_Avg_Line_Point3(key).Count
                            If Draw_Avg_Line_Point3(key).Item(index2 - 1).MValue > 0 Then
                                Select Case Draw_Avg_Line_Point3(key).Item(index2 - 1).MValue > Yscale_Max
                                    Case True
                                        oG.FillEllipse(oSolidBrush, LBoundary + (pointWidth3 * index2 + XPoint * (XIndex - 1)) - PointSize, YAxisPoint(Yscale_Max) - PointSize, PointSize * 2, PointSize * 2)
                                    Case False
                                        oG.FillEllipse(oSolidBrush, LBoundary + (pointWidth3 * index2 + XPoint * (XIndex - 1)) - PointSize, YAxisPoint(Draw_Avg_Line_Point3(key).Item(index2 - 1).MValue) - PointSize, PointSize * 2, PointSize * 2)
                                End Select

                            End If
                        Next
                        ' One value a slot, 0 included, so that index i stays slot i.
                        AVGPoint_Temp.Add(Draw_Avg_Line_Point3(key).Item(0).MValue)
                    End If

                    XIndex += 1
                Next
                ''先画低平均点
                If Draw_normal_GLU_type = 1 Then
                    oPen.Width = 2
                    oPen.Brush = Brushes.Purple
                    oPen.Color = Color.Purple
                    For iAVG2 As Single = 0 To AVGPoint_Temp.Count - 1
                        Dim x2 As Single = LBoundary + (XPoint * iAVG2) + (XPoint / 2) - PointSize2
                        If iAVG2 < AVGPoint_Temp.Count - 1 Then
                            If AVGPoint_Temp.Item(iAVG2) > 0 AndAlso AVGPoint_Temp.Item(iAVG2 + 1) > 0 Then
                                If AVGPoint_Temp.Item(iAVG2) > Yscale_Max Then '超过 Y轴的最高值启示点在最顶部
                                    AVGPoint_Temp.Item(iAVG2) = Yscale_Max
                                End If
                                If AVGPoint_Temp.Item(iAVG2 + 1) > Yscale_Max Then '超过 Y轴的最高值启示点在最顶部
                                    AVGPoint_Temp.Item(iAVG2 + 1) = Yscale_Max
                                End If
                                oG.DrawLine(oPen, x2 + PointSize2, YAxisPoint(AVGPoint_Temp.Item(iAVG2)), x2 + XPoint, YAxisPoint(AVGPoint_Temp.Item(iAVG2 + 1)))
                            End If
                        End If
                    Next
                End If
            End If

            ' The fourth series, drawn in dark red with the same steps.
            If Draw_Avg_Line_Point4.Count <> 0 Then
                AVGPoint_Temp.Clear()
                XIndex = 1
                For Each key As String In Draw_Avg_Line_Point4.Keys
                    oSolidBrush.Color = Color.DarkRed
                    Dim pointWidth4 As Single
                    pointWidth4 = XPoint / (Draw_Avg_Line_Point4(key).Count + 1)
                    If Draw_normal_GLU_type = 1 Then
                        PointSize = 2
                        For index2 As UInt16 = 1 To Draw_Avg_Line_Point4(key).Count
                            If Draw_Avg_Line_Point4(key).Item(index2 - 1).MValue > 0 Then
                                Select Case Draw_Avg_Line_Point4(key).Item(index2 - 1).MValue > Yscale_Max
                                    Case True
                                        oG.FillEllipse(oSolidBrush, LBoundary + (pointWidth4 * index2 + XPoint * (XIndex - 1)) - PointSize, YAxisPoint(Yscale_Max) - PointSize, PointSize * 2, PointSize * 2)
                                    Case False
                                        oG.FillEllipse(oSolidBrush, LBoundary + (pointWidth4 * index2 + XPoint * (XIndex - 1)) - PointSize, YAxisPoint(Draw_Avg_Line_Point4(key).Item(index2 - 1).MValue) - PointSize, PointSize * 2, PointSize * 2)
                                End Select

                            End If
                        Next
                        ' One value a slot, 0 included, so that index i stays slot i.
                        AVGPoint_Temp.Add(Draw_Avg_Line_Point4(key).Item(0).MValue)
                    End If

                    XIndex += 1
                Next
                ''先画低平均点
                If Draw_normal_GLU_type = 1 Then
                    oPen.Width = 2
                    oPen.Brush = Brushes.DarkRed
                    oPen.Color = Color.DarkRed
                    For iAVG2 As Single = 0 To AVGPoint_Temp.Count - 1
                        Dim x2 As Single = LBoundary + (XPoint * iAVG2) + (XPoint / 2) - PointSize2
                        If iAVG2 < AVGPoint_Temp.Count - 1 Then
                            If AVGPoint_Temp.Item(iAVG2) > 0 AndAlso AVGPoint_Temp.Item(iAVG2 + 1) > 0 Then
                                If AVGPoint_Temp.Item(iAVG2) > Yscale_Max Then '超过 Y轴的最高值启示点在最顶部
                                    AVGPoint_Temp.Item(iAVG2) = Yscale_Max
                                End If
                                If AVGPoint_Temp.Item(iAVG2 + 1) > Yscale_Max Then '超过 Y轴的最高值启示点在最顶部
                                    AVGPoint_Temp.Item(iAVG2 + 1) = Yscale_Max
                                End If
                                oG.DrawLine(oPen, x2 + PointSize2, YAxisPoint(AVGPoint_Temp.Item(iAVG2)), x2 + XPoint, YAxisPoint(AVGPoint_Temp.Item(iAVG2 + 1)))
                            End If
                        End If
                    Next
                End If
            End If

            'Draw AVG Point
            If Draw_normal_GLU_type = 1 Then
                ' The averages come last in view type 1, so their red squares and 1 px line sit on
                ' top of the series dots and lines.
                oPen.Width = 1
                oPen.Color = Color.Red
                For iAVG As Single = 0 To AVGPoint.Count - 1
                    ' x2 is the square's left edge: the slot centre minus PointSize2. With
                    ' LBoundary 50, XPoint 60 and PointSize2 4, average 0 starts at 50 + 30 - 4 =
                    ' 76 and is an 8 px square.
                    Dim x2 As Single = LBoundary + (XPoint * iAVG) + (XPoint / 2) - PointSize2
                    ' An average of 0 or below gets no square and no hover text, and it breaks the
                    ' line on both sides.
                    If AVGPoint.Item(iAVG) > 0 Then
                        Select Case AVGPoint.Item(iAVG) > Yscale_Max '超过 Y轴的最高值启示点在最顶部
                            Case True
                                ' The marker sits on the axis top; its label keeps the real value.
                                AddAVGHashTable(x2, YAxisPoint(Yscale_Max) - PointSize2, AVGPoint.Item(iAVG).ToString)
                                oG.FillRectangle(Brushes.Red, x2, YAxisPoint(Yscale_Max) - PointSize2, PointSize2 * 2, PointSize2 * 2)
                            Case False
                                AddAVGHashTable(x2, YAxisPoint(AVGPoint.Item(iAVG)) - PointSize2, AVGPoint.Item(iAVG).ToString)
                                oG.FillRectangle(Brushes.Red, x2, YAxisPoint(AVGPoint.Item(iAVG)) - PointSize2, PointSize2 * 2, PointSize2 * 2)
                        End Select
                    End If
                    ' The line's ends are clamped to the axis top; the stored averages stay.
                    If iAVG < AVGPoint.Count - 1 Then
                        If AVGPoint.Item(iAVG) > 0 AndAlso AVGPoint.Item(iAVG + 1) > 0 Then
                            Dim y1 As Single = AVGPoint.Item(iAVG), y2 As Single = AVGPoint.Item(iAVG + 1)
                            If y1 > Yscale_Max Then '超过 Y轴的最高值启示点在最顶部
                                y1 = Yscale_Max
                            End If

                            If y2 > Yscale_Max Then '超过 Y轴的最高值启示点在最顶部
                                y2 = Yscale_Max
                            End If
                            oG.DrawLine(oPen, x2 + PointSize2, YAxisPoint(y1), x2 + XPoint, YAxisPoint(y2))
                        End If
                    End If
                Next
            End If

            ' Colours of the three brushes that print the type-2 values.
            oSolidBrush_AVG.Color = Color.Blue
            oSolidBrush_Max.Color = Color.Black
            oSolidBrush_Min.Color = Color.Black

            ' For each average i, view type 2 draws a red marker at MaxGluPoint(i), a green marker
            ' at minGluPoint(i), lines from the average to each, and a blue square for the
            ' average. No line joins neighbouring slots.
            If Draw_normal_GLU_type = 2 Then
                oSolidBrush.Color = AVGPointColor
                For iAVG As Short = 0 To AVGPoint.Count - 1
                    Dim x2 As Single = LBoundary + (XPoint * iAVG) + (XPoint / 2) - PointSize2
                    PointSize = 0

                    ' Draw Max Point
                    oSolidBrush.Color = Color.Red
                    ' The three polygons come from getPointArry, getPointArry_right and
                    ' getPointArry_left, all placed at the max value's pixel on x2.
                    oG.FillPolygon(oSolidBrush, getPointArry(x2, YAxisPoint(MaxGluPoint.Item(iAVG)), 0))

                    oSolidBrush.Color = Color.Red
                    oG.FillPolygon(oSolidBrush, getPointArry_right(x2, YAxisPoint(MaxGluPoint.Item(iAVG)), 0))

                    oSolidBrush.Color = Color.Red
                    oG.FillPolygon(oSolidBrush, getPointArry_left(x2, YAxisPoint(MaxGluPoint.Item(iAVG)), 0))

                    oPen.Color = Color.Red
                    oPen.Width = 2
                    oG.DrawLine(oPen, x2, YAxisPoint(AVGPoint.Item(iAVG)) + PointSize - 3, x2, YAxisPoint(MaxGluPoint.Item(iAVG)))

                    ' The max value is printed at the pixel for MaxGluPoint + PointSize2 * 4,
                    ' counted in value units. With PointSize2 4, its text sits 16 units above the
                    ' marker and starts 12 px left of x2.
                    oG.DrawString(MaxGluPoint.Item(iAVG), oFont, oSolidBrush_Max, x2 - (PointSize2 * 3), YAxisPoint(MaxGluPoint.Item(iAVG) + (PointSize2 * 4)))

                    PointSize = 0
                    ' Draw Min Point
                    oSolidBrush.Color = Color.Green
                    oG.FillPolygon(oSolidBrush, getPointArry(x2, YAxisPoint(minGluPoint.Item(iAVG)), 0))

                    oSolidBrush.Color = Color.Green
                    oG.FillPolygon(oSolidBrush, getPointArry_right(x2, YAxisPoint(minGluPoint.Item(iAVG)), 0))

                    oSolidBrush.Color = Color.Green
                    oG.FillPolygon(oSolidBrush, getPointArry_left(x2, YAxisPoint(minGluPoint.Item(iAVG)), 0))

                    oPen.Color = Color.Green
                    oG.DrawLine(oPen, x2, YAxisPoint(AVGPoint.Item(iAVG)) - PointSize + 3, x2, YAxisPoint(minGluPoint.Item(iAVG)))

                    ' The min value is printed with its top at the min marker's pixel, so the text
                    ' hangs below it.
                    oG.DrawString(minGluPoint.Item(iAVG), oFont, oSolidBrush_Min, x2 - (PointSize2 * 3), YAxisPoint(minGluPoint.Item(iAVG)))

                    ' An average of 0 or below skips the blue square, its hover text and its
                    ' printed number, but the max and min markers above it are drawn anyway.
                    If AVGPoint.Item(iAVG) > 0 Then
                        oSolidBrush.Color = Color.Blue
                        PointSize = 3
                        ' The square is centred on x2, the vertical line through the markers,
                        ' which lies PointSize2 left of the slot centre.
                        oG.FillRectangle(oSolidBrush, x2 - PointSize2, YAxisPoint(AVGPoint.Item(iAVG)) - PointSize2, PointSize2 * 2, PointSize2 * 2)
                        AddAVGHashTable(x2, YAxisPoint(AVGPoint.Item(iAVG)) - PointSize2, AVGPoint.Item(iAVG).ToString)

                        ' Math.Round uses banker's rounding, so 120.5 prints 120 and 121.5 prints
                        ' 122. The number sits 8 value units above the average at the default
                        ' PointSize2.
                        oG.DrawString(Math.Round(AVGPoint.Item(iAVG)), oFont, oSolidBrush_AVG, x2 + (PointSize2 * 2), YAxisPoint(AVGPoint.Item(iAVG) + (PointSize2 * 2)))
                    End If
                    oPen.Color = AVGPointColor
                Next
            End If

            oPen.Color = AxisColor
            oG.DrawRectangle(oPen, LBoundary, UBoundary, PictureMain.Width - (LBoundary + RBoundary), PictureMain.Height - (UBoundary + DBoundary))
        Catch ex As Exception
            Debug.Print(ex.Message)
            Return False
        Finally
            UBoundary = savedUBoundary : DBoundary = savedDBoundary : Yscale_Max = savedYscale_Max
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Chooses the axis top and, as a side effect, the tick step YUnitLabel. In fixed mode it
    ''' divides 600 and 50 by MaxyDivInteger, e.g. 2 gives top 300 and step 25; UInt16 results
    ''' round, so 7 gives 86 and 7. Otherwise, y below 200 gives 200 with step 20, 200 to 399 gives
    ''' 400 with step 25, and anything higher gives 600 with step 50, so larger values plot on the
    ''' top edge.
    ''' </summary>
    Private Function MaxY(ByVal y As Single) As UInt16
        If Me.IfFixMaxY = True Then
            MaxY = 600 / Me.MaxyDivInteger
            Me.YUnitLabel = 50 / Me.MaxyDivInteger
        Else
            If y < 200 Then
                MaxY = 200
                Me.YUnitLabel = 20
            ElseIf y >= 200 And y < 400 Then
                MaxY = 400
                Me.YUnitLabel = 25
            Else
                MaxY = 600
                Me.YUnitLabel = 50
            End If
        End If
    End Function

    ''' <summary>
    ''' Maps a value to a bitmap Y pixel. Value 0 lands on the plot's bottom edge and Yscale_Max on
    ''' its top, since YPoint is plot height over Yscale_Max. With Height 300, margins 20 and 50 and
    ''' YPoint 1.15, value 100 gives 20 + 230 - 115 = 135.
    ''' </summary>
    Private Function YAxisPoint(ByVal y As Single) As Single
        Return UBoundary + ((PictureMain.Height - (UBoundary + DBoundary)) - (y * YPoint))
    End Function

    ''' <summary>
    ''' Registers every pixel of a PointSize*2 square, starting at (x, y), as a key that points to
    ''' str. Single coordinates become whole pixels when the Point is built, and where dots overlap,
    ''' the first one registered keeps the pixel.
    ''' </summary>
    Private Sub AddHashTable(ByVal x As Single, ByVal y As Single, ByVal str As String)
        For iX As UInt16 = 0 To PointSize * 2 - 1
            For iY As UInt16 = 0 To PointSize * 2 - 1
                Dim mouseLabelPosition As Point
                mouseLabelPosition = New Point(x + iX, y + iY)
                If Not HPoint.Contains(mouseLabelPosition) Then
                    HPoint.Add(mouseLabelPosition, str)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Same as AddHashTable, but for averages: it uses PointSize2, so the default 4 covers 8 by 8 =
    ''' 64 pixels, and it writes to HPoint_AVG.
    ''' </summary>
    Private Sub AddAVGHashTable(ByVal x As Single, ByVal y As Single, ByVal str As String)
        For iX As UInt16 = 0 To PointSize2 * 2 - 1
            For iY As UInt16 = 0 To PointSize2 * 2 - 1
                Dim mouseLabelPosition As Point
                mouseLabelPosition = New Point(x + iX, y + iY)
                If Not HPoint_AVG.Contains(mouseLabelPosition) Then
                    HPoint_AVG.Add(mouseLabelPosition, str)
                End If
            Next
        Next
    End Sub

    Private Sub PictureMain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureMain.Click

    End Sub
    ''' <summary>
    ''' MouseLabel
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub PictureMain_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureMain.MouseMove
        ' Point compares by X and Y, so this lookup matches any single pixel registered for a dot
        ' or square.
        Dim CursorPosition As New Point(e.X, e.Y)
        ' Reading labels take priority over average labels on the same pixel. Both tables are
        ' emptied by DrawGraph and clearData.
        If HPoint.Contains(CursorPosition) Then
            Label1.Text = HPoint.Item(CursorPosition).ToString
            ' The label appears 26 px below the cursor and about 30 px left of it, moved further
            ' left when it would pass the right edge.
            Label1.Location = New Point(MouseLabelX(e.X, Label1.Width), e.Y + 26)
            Label1.ForeColor = Color.Black
            Label1.Visible = True
        Else
            If HPoint_AVG.Contains(CursorPosition) Then
                Label1.Text = HPoint_AVG.Item(CursorPosition).ToString
                Label1.Location = New Point(MouseLabelX(e.X, Label1.Width), e.Y + 26)
                Label1.ForeColor = AVGPointColor
                Label1.Visible = True
            Else
                Label1.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns x - 30, minus however far x + w would pass PictureMain's right edge. With a 400 px
    ''' wide picture, x 380 and w 60, the overflow is 40, so the label starts at 310 and ends at
    ''' 370.
    ''' </summary>
    Private Function MouseLabelX(ByVal x As UInt16, ByVal w As UInt16) As Short
        Dim out As Integer
        out = x + w - Me.PictureMain.Width
        If out > 0 Then
            Return x - (30 + out)
        Else
            Return x - 30
        End If
    End Function

    ''' <summary>
    ''' Returns y + 26, or y - 26 when a label of height h placed at y would pass the bottom edge.
    ''' E.g. with height 300, y 290 and h 20 the overflow is 10, so the result is 264.
    ''' </summary>
    Private Function MouseLabelY(ByVal y As UInt16, ByVal h As UInt16) As Short
        Dim out As Integer
        out = y + h - Me.PictureMain.Height
        If out > 0 Then
            Return y - 26
        Else
            Return y + 26
        End If
    End Function
#End Region

#Region " Base "

    Private Sub BG_ScatterAVGChart_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub
    ''' <summary>
    ''' 儲存作图
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function saveGraph() As Byte()
        ' Gets the bitmap's BMP bytes by saving to a temp file, reading it back and deleting it.
        ' oGraph must already exist, so initializeGraphSheet has to run first, and any exception
        ' here reaches the caller.
        Dim tmpFileName As String
        tmpFileName = My.Computer.FileSystem.GetTempFileName()
        oGraph.Save(tmpFileName, Imaging.ImageFormat.Bmp)

        Dim bData() As Byte
        bData = My.Computer.FileSystem.ReadAllBytes(tmpFileName)


        My.Computer.FileSystem.DeleteFile(tmpFileName)

        Return bData
    End Function

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click

    End Sub

#End Region

#Region "信息傳入部分"
    ' Definition of properties and public variables

    'Graph
    Dim Xscale_Max As UInt16 = 3
    ''' <summary>
    ''' Holds the largest value added. While DrawGraph runs it holds the axis top that MaxY chose,
    ''' and the largest value again once it returns.
    ''' </summary>
    Dim Yscale_Max As UInt16 = 0
    ''' <summary>
    ''' X轴加点的幅宽
    ''' </summary>
    ''' <remarks></remarks>
    Dim XPoint As Single
    ''' <summary>
    ''' Y轴加点的幅宽
    ''' </summary>
    ''' <remarks></remarks>
    Dim YPoint As Single
    ''' <summary>
    ''' 图边大小 上
    ''' </summary>
    ''' <remarks></remarks>
    Dim UBoundary As Single = 20
    ''' <summary>
    ''' 图边大小 下
    ''' </summary>
    ''' <remarks></remarks>
    Dim DBoundary As Single = 50
    ''' <summary>
    ''' 图边大小 左
    ''' </summary>
    ''' <remarks></remarks>
    Dim LBoundary As Single = 50
    ''' <summary>
    ''' 图边大小 右
    ''' </summary>
    ''' <remarks></remarks>
    Dim RBoundary As Single = 20

    ' XY Axis
    ''' <summary>
    ''' X轴刻度
    ''' </summary>
    ''' <remarks></remarks>
    Public XGrid As Boolean = True
    ''' <summary>
    ''' Y轴刻度
    ''' </summary>
    ''' <remarks></remarks>
    Public YGrid As Boolean = True
    ''' <summary>
    ''' Y轴标签单位
    ''' </summary>
    ''' <remarks></remarks>
    Public YUnitLabel As UInt16 = 20

    ''' <summary>
    ''' UTarget and FTarget bound, in value units, the TargetColor band that DrawGraph paints across
    ''' the plot; UTarget is the upper value.
    ''' </summary>
    Public UTarget As UInt16
    Public FTarget As UInt16

    ' Point
    Public fontSize As Single = 8

    ''' <summary>
    ''' 单点大小 Default 3
    ''' </summary>
    ''' <remarks></remarks>
    Public PointSize As UInt16 = 3
    ''' <summary>
    ''' 均值点单点大小 Default 4
    ''' </summary>
    ''' <remarks></remarks>
    Public PointSize2 As UInt16 = 4

    '''''''''''''''''''''''''
    ' TITLE BG_ScatterAVGCharts
    '''''''''''''''''''''''''

    ''' <summary>
    ''' 图边
    ''' </summary>
    ''' <remarks></remarks>
    Public ShowBorder As Boolean = True
    ''' <summary>
    ''' 是否显示标题
    ''' </summary>
    ''' <remarks></remarks>
    Public ShowTitle As Boolean = False
    ''' <summary>
    ''' 标题高度
    ''' </summary>
    ''' <remarks></remarks>
    Public TitleHeight As UInt16 = 20
    ''' <summary>
    ''' The title is drawn in bold Arial at this size, centred in the TitleHeight band, and only
    ''' when ShowTitle is True.
    ''' </summary>
    Public TitleFontSize As UInt16 = 10
    Public Title As String = ""

    ''' <summary>
    ''' ShowLegend adds 40 px to the bottom margin for one draw and moves the X label to 30 px under
    ''' the plot.
    ''' </summary>
    Public ShowLegend As Boolean = False
    Public BGLegend As String = ""
    Public BGAVGLegend As String = ""


    Public XLabel As String = ""
    ''' <summary>
    ''' YLabel is written vertically at the left edge unless YLabel_horizontal is True.
    ''' </summary>
    Public YLabel As String = ""
    ''' <summary>
    ''' 是否已初始化
    ''' </summary>
    ''' <remarks></remarks>
    Dim IfInitializedSheet As Boolean = True
    ''' <summary>
    ''' 是否固定Y轴的最大值
    ''' </summary>
    ''' <remarks></remarks>
    Public IfFixMaxY As Boolean = True

    ' Color
    Public GridColor As Color = Color.Peru
    Public AxisColor As Color = Color.Black
    Public LabelColor As Color = Color.Black
    Public UnitTitleColor As Color = Color.Black
    ''' <summary>
    ''' PicColor fills the bitmap and PictureMain's background, and clearData clears the picture to
    ''' it.
    ''' </summary>
    Public PicColor As Color = Color.LightGreen
    Public ChartColor As Color = Color.LightYellow
    Public TargetColor As Color = Color.LightBlue
    Public PointColor As Color = Color.Blue
    ''' <summary>
    ''' AVGPointColor colours the average's legend square, the hover text of averages, and the pen
    ''' at the end of each type-2 slot; the type-1 average squares use red.
    ''' </summary>
    Public AVGPointColor As Color = Color.Red
    Public TitleBackColor As Color = Color.Blue
    Public TitleFontColor As Color = Color.White

    'oG
    Dim oG As Graphics
    ''' <summary>
    ''' oGraph is the one bitmap that all drawing targets and that Paint shows. It is Nothing until
    ''' initializeGraphSheet runs.
    ''' </summary>
    Dim oGraph As Bitmap
    ''' <summary>
    ''' The pen's colour and width carry over between steps; the average block resets the width to 1
    ''' and view type 2 sets it to 2.
    ''' </summary>
    Dim oPen As Pen
    Dim oFont As Font
    ''' <summary>
    ''' This brush is shared by almost every fill and text step, and each step sets its Color right
    ''' before using it.
    ''' </summary>
    Dim oSolidBrush As SolidBrush
    Dim oSolidBrush_AVG, oSolidBrush_Max, oSolidBrush_Min As SolidBrush
    ''' <summary>
    ''' 所有要画的点,X轴只有流水序.
    ''' </summary>
    ''' <remarks></remarks>
    Dim DrawPoint As New Dictionary(Of String, List(Of PointData))
    ''' <summary>
    ''' Extra series filled by Add_Avg_Line_Point1 to 4 and keyed like DrawPoint; each key becomes
    ''' one slot of that series.
    ''' </summary>
    Dim Draw_Avg_Line_Point1 As New Dictionary(Of String, List(Of PointData))
    Dim Draw_Avg_Line_Point2 As New Dictionary(Of String, List(Of PointData))
    Dim Draw_Avg_Line_Point3 As New Dictionary(Of String, List(Of PointData))
    Dim Draw_Avg_Line_Point4 As New Dictionary(Of String, List(Of PointData))

    ''' <summary>
    ''' Keys are pixel Points and values are hover text. DrawGraph and clearData empty this table
    ''' and HPoint_AVG.
    ''' </summary>
    Dim HPoint As New Hashtable
    ''' <summary>
    ''' AVGPoint holds the averages by slot position. AVGPoint_Temp is scratch space, rebuilt for
    ''' each extra series with one line vertex per key.
    ''' </summary>
    Dim AVGPoint, AVGPoint_Temp As New List(Of Single)
    ''' <summary>
    ''' Max and min per slot, at the same positions as AVGPoint, read only in view type 2.
    ''' </summary>
    Dim MaxGluPoint, minGluPoint As New List(Of Single)
    ''' <summary>
    ''' Hover texts for averages, keyed by pixel like HPoint. MouseMove checks this table only when
    ''' HPoint has no entry for the pixel.
    ''' </summary>
    Dim HPoint_AVG As New Hashtable
    ''' <summary>
    ''' Divisor that MaxY applies to the fixed axis top and tick step, used only while IfFixMaxY is
    ''' True.
    ''' </summary>
    Public MaxyDivInteger As Single = 1

    ''' <summary>
    ''' Declared without a type, so it holds an Object. DrawGraph compares it with 1 (dots, series
    ''' lines and linked averages) and with 2 (the max/min/average view); any other value draws only
    ''' the frame, axes, labels and target band.
    ''' </summary>
    Public Draw_normal_GLU_type = 1

    Public Avg_Line_Type As String = 0

    ''' <summary>
    ''' True draws YLabel horizontally, 20 px above the plot top, instead of vertically at the left
    ''' edge.
    ''' </summary>
    Public YLabel_horizontal As Boolean = False
#End Region

End Class
