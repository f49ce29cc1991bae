Partial Public Class clsMapcalculate
    ''' <summary>
    ''' Averages the CIE x and y of the sub-cells inside the polygon (relative map units) into
    ''' AveragedCIExy, and sets Area.
    ''' </summary>
    Private Sub CalculateCIExyMapData(ByVal Pts() As MathTool.struPoint)
        mCIExyAverageColor = AverageInPolygon(Pts, mCIEx, mCIEy)
    End Sub

    ''' <summary>
    ''' Averages the CIE u' and v' of the sub-cells inside the polygon into AveragedCIEuv, and sets
    ''' Area.
    ''' </summary>
    Private Sub CalculateCIEuvMapData(ByVal Pts() As MathTool.struPoint)
        mCIEuvAverageColor = AverageInPolygon(Pts, mCIEu, mCIEv)
    End Sub

    ''' <summary>
    ''' Same sub-grid and polygon mask as CalculateTrueColorMapData: the bounding box is clamped to
    ''' the map, each data cell is split into Resolution² sub-cells, and a sub-cell counts when the
    ''' filled polygon covers its pixel.
    ''' </summary>
    Private Function AverageInPolygon(ByVal Pts() As MathTool.struPoint, ByVal A(,) As Single, ByVal B(,) As Single) As MathTool.struPoint
        Dim MaxX As Double = -1.0E+20, MaxY As Double = -1.0E+20
        Dim MinX As Double = 1.0E+20, MinY As Double = 1.0E+20
        For i As Int32 = 0 To UBound(Pts)
            MaxX = Math.Max(MaxX, Pts(i).X) : MaxY = Math.Max(MaxY, Pts(i).Y)
            MinX = Math.Min(MinX, Pts(i).X) : MinY = Math.Min(MinY, Pts(i).Y)
        Next
        If MinX < 0 Then MinX = 0
        If MaxX > screenLengthX Then MaxX = screenLengthX
        If MinY < 0 Then MinY = 0
        If MaxY > screenWidthY Then MaxY = screenWidthY

        Dim i1 As Int32 = Fix(MinX / dx)
        Dim i2 As Int32 = Fix((MaxX - 0.0001) / dx) + 1
        Dim i3 As Int32 = Fix(MinY / dy)
        Dim i4 As Int32 = Fix((MaxY - 0.0001) / dy) + 1
        tmpGridSizeX = (i2 - i1) * _resolution
        tmpGridSizeY = (i4 - i3) * _resolution
        tmpDx = dx / _resolution
        tmpDy = dy / _resolution

        Dim tmpBmp As New Bitmap(tmpGridSizeX, tmpGridSizeY)
        Dim tmpPnts(UBound(Pts)) As System.Drawing.Point
        For l As Int32 = 0 To UBound(Pts)
            tmpPnts(l).X = Fix((Pts(l).X - MinX) / tmpDx)
            tmpPnts(l).Y = Fix((Pts(l).Y - MinY) / tmpDy)
        Next
        Using g As Graphics = Graphics.FromImage(tmpBmp)
            g.FillPolygon(Brushes.Red, tmpPnts)
        End Using

        Dim sumA As Double = 0, sumB As Double = 0, tmpArea As Double = 0
        Dim tmpCount As Int32 = 0
        For row As Int32 = 0 To tmpGridSizeY - 1
            For col As Int32 = 0 To tmpGridSizeX - 1
                If tmpBmp.GetPixel(col, row).R = 255 Then
                    Dim cx As Int32 = Math.Min(UBound(A, 1), i1 + col \ _resolution)
                    Dim cy As Int32 = Math.Min(UBound(A, 2), i3 + row \ _resolution)
                    sumA += A(cx, cy) : sumB += B(cx, cy)
                    tmpCount += 1
                    tmpArea += tmpDx * tmpDy
                End If
            Next
        Next
        tmpBmp.Dispose()

        _Area = tmpArea
        ' No covered sub-cell gives NaN.
        Return New MathTool.struPoint(sumA / tmpCount, sumB / tmpCount)
    End Function
End Class
