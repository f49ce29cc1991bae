Imports System.Math

Partial Public Class clsTextureMap
    ''' <summary>
    ''' CH smoothing of one Grid or Hexagon cell: the cell is laid out again from rows and columns
    ''' of pitches that fill it edge to edge. With DynamicDensity False (CH_FixDensity) every pitch
    ''' follows the cell's own density. With True (CH_DynamicDensity) the density runs linearly from
    ''' the mean with the left (upper) neighbour at one edge, through the cell's own value at its
    ''' middle, to the mean with the right (lower) neighbour, so the pitch meets the neighbour's at
    ''' the border. Off-map neighbours count as the cell itself; a zero-density cell is kept.
    ''' </summary>
    Private Sub SmoothSingleCell(ByVal PatternID As Integer, ByVal XID As Integer, ByVal YID As Integer, ByVal DynamicDensity As Boolean)
        Dim dm As clsDensityMap = mDensityMaps(PatternID)
        Dim den As Double = dm.GetSingleDensity(XID, YID)
        If den = 0 Then Exit Sub

        Dim denL As Double = den, denR As Double = den, denT As Double = den, denB As Double = den
        If DynamicDensity Then
            If XID > 0 Then denL = (den + dm.GetSingleDensity(XID - 1, YID)) / 2
            If XID < dm.DensityMapDimX Then denR = (den + dm.GetSingleDensity(XID + 1, YID)) / 2
            If YID > 0 Then denT = (den + dm.GetSingleDensity(XID, YID - 1)) / 2
            If YID < dm.DensityMapDimY Then denB = (den + dm.GetSingleDensity(XID, YID + 1)) / 2
        End If

        ' One dot per pitch rectangle of area ShapeArea / density: square for Grid; for Hexagon the
        ' row pitch of HexDistribution, sqrt(4/3) times the square side, with columns 3/4 of it.
        Dim kx As Double = 1, ky As Double = 1
        If dm.DistributionType = clsDensityMap.DistributionTypes.Hexagon Then
            ky = Sqrt(4.0 / 3.0) : kx = 0.75 * ky
        End If
        Dim area As Double = dm.ShapeInfo.Area()
        Dim r As RectangleF = dm.GetCellRectangle(XID, YID)
        Dim d1() As Double = CellPitches(r.Width, denL, den, denR, kx, area)
        Dim d2() As Double = CellPitches(r.Height, denT, den, denB, ky, area)
        mPatterns(PatternID).GenerateSingleCellPatternByBumpArray(XID, YID, d1, d2, r.Width, r.Height, r.X, r.Y, dm.DistributionType, dm.ShapeInfo)
    End Sub

    ''' <summary>
    ''' Pitches along one cell side of signed length L. The density at a point is interpolated
    ''' between den0 (start), denC (middle) and den1 (end); the pitch there is k * sqrt(area /
    ''' density). Pitches are added while at least half the next one fits, then scaled to sum to
    ''' |L| exactly, and carry the sign of L.
    ''' </summary>
    Private Function CellPitches(ByVal L As Double, ByVal den0 As Double, ByVal denC As Double, ByVal den1 As Double, ByVal k As Double, ByVal area As Double) As Double()
        Dim pitches As New List(Of Double)
        Dim length As Double = Abs(L), pos As Double = 0
        Dim pitchAt = Function(x As Double) As Double
                          Dim t As Double = x / length
                          If t < 0.5 Then Return k * Sqrt(area / (den0 + (denC - den0) * 2 * t))
                          Return k * Sqrt(area / (denC + (den1 - denC) * (2 * t - 1)))
                      End Function
        Dim p As Double = pitchAt(0)
        Do
            pitches.Add(p)
            pos += p
            p = pitchAt(pos)
        Loop While length - pos >= p / 2
        Dim scale As Double = Sign(L) * length / pos
        For i As Integer = 0 To pitches.Count - 1
            pitches(i) *= scale
        Next
        Return pitches.ToArray()
    End Function
End Class
