''' <summary>
''' Polygons that the scatter charts fill with Graphics.FillPolygon. x and y are pixel positions
''' already converted with YAxisPoint; each shape is centred on (x + offset, y).
''' </summary>
Friend Module ArrowPoints

    ''' <summary>
    ''' A triangle pointing up, size px wide and high: an average marker, the diastolic symbol, and
    ''' the middle of a max/min arrow.
    ''' </summary>
    Public Function getPointArry(ByVal x As Single, ByVal y As Single, ByVal offset As Single, Optional ByVal size As Single = 8) As PointF()
        x += offset
        Return New PointF() {New PointF(x, y - size / 2), New PointF(x + size / 2, y + size / 2), New PointF(x - size / 2, y + size / 2)}
    End Function

    ''' <summary>
    ''' The right part of a max/min arrow: a barb pointing right, from 3 to 8 px right of the centre.
    ''' </summary>
    Public Function getPointArry_right(ByVal x As Single, ByVal y As Single, ByVal offset As Single) As PointF()
        x += offset
        Return New PointF() {New PointF(x + 3, y - 3), New PointF(x + 8, y), New PointF(x + 3, y + 3)}
    End Function

    ''' <summary>
    ''' The left part of a max/min arrow: a barb pointing left, from 3 to 8 px left of the centre.
    ''' </summary>
    Public Function getPointArry_left(ByVal x As Single, ByVal y As Single, ByVal offset As Single) As PointF()
        x += offset
        Return New PointF() {New PointF(x - 3, y - 3), New PointF(x - 8, y), New PointF(x - 3, y + 3)}
    End Function

End Module
