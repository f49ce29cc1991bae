Imports MathTool
Imports TextureGeneratorLib

Partial Public Class clsMDSmooth

    ''' <summary>
    ''' One smoothing step for the dots of one cell (state is the cell as a Point). Each dot is pushed
    ''' away from the dots of this and the eight neighbouring cells that lie within Rcut, as they stood
    ''' at the end of the last pass (mDotPatternCopy); the push is averaged over the neighbours when
    ''' UsingAveragedForce, and the density force is added when InnerSmooth or AlwaysApplyDenseForce.
    ''' The dot then moves by force × SimTimeInterval, in units of the mean dot spacing of the cell
    ''' (Rcut / RcutFactor), and is reflected back into its cell.
    ''' </summary>
    Private Function DoWork(ByVal state As Object) As Object
        Dim cell As Point = CType(state, Point)
        Dim i As Integer = cell.X, j As Integer = cell.Y
        Dim rec As RectangleF = mDensityMap.GetCellRectangle(i, j)
        Dim xl As Double = rec.X, xr As Double = rec.X + rec.Width
        Dim yu As Double = rec.Y, yd As Double = rec.Y + rec.Height
        Dim cx As Double = (xl + xr) / 2, cy As Double = (yu + yd) / 2
        Dim Rc As Double = Rcut(mDensityMap.GetSingleDensity(i, j), mDensityMap.ShapeInfo, Math.Abs(rec.Width * rec.Height))
        Dim Fc As Double = ForceControlParameter(Rc)

        Dim neighbours As New List(Of clsDot)
        For ii As Integer = i - 1 To i + 1
            For jj As Integer = j - 1 To j + 1
                Dim all() As clsDot = mDotPatternCopy.GetDotMap(ii, jj).GetAllDots()
                If all IsNot Nothing Then neighbours.AddRange(all)
            Next
        Next

        Dim dots() As clsDot = mTexture.GetPattern(0).GetDotMap(i, j).GetAllDots()
        If dots Is Nothing Then Return Nothing
        Dim paths(dots.Length - 1) As struVector
        For n As Integer = 0 To dots.Length - 1
            Dim f As New struVector(0, 0, 0)
            Dim cnt As Integer = 0
            For Each r As clsDot In neighbours
                Dim d As Double = Math.Sqrt((dots(n).X - r.X) ^ 2 + (dots(n).Y - r.Y) ^ 2)
                ' d = 0 is the dot itself (its copy) or a dot on the same spot: no direction.
                If d > 0.000000001 AndAlso d <= Rc Then
                    f = f + ForceWithAssignedFc(dots(n), r, Fc)
                    cnt += 1
                End If
            Next
            If mAveragedForce AndAlso cnt > 0 Then f = (1.0 / cnt) * f
            If (mInnerSmooth Or mAlwaysApplyDenseForce) AndAlso DerivativeDensityFunction(i, j, dots(n).X - cx, dots(n).Y - cy).Length > 0 Then
                f = f + CalculateDensityForce(i, j, dots(n).X - cx, dots(n).Y - cy)
            End If
            paths(n) = (mSimTimeInterval * Rc / mRcutFactor) * f
        Next
        For n As Integer = 0 To dots.Length - 1
            If InBox(New struVector(dots(n).X, dots(n).Y, 0), xl, xr, yu, yd) Then
                WallReflection(dots(n), paths(n), xl, xr, yu, yd)
            End If
        Next
        RaiseEvent SingleCellSmoothed(i, j)
        Return Nothing
    End Function
End Class
