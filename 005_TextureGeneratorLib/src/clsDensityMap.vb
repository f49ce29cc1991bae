''' <summary>
''' A grid of density cells whose widths and heights can differ, placed from an origin along chosen
''' axis directions. When effective density is on, each cell also gets a fitted polynomial, so the
''' density varies smoothly inside the cell.
''' </summary>
<Serializable()> _
Public Class clsDensityMap
    Private mShapeInfo As clsShapeInfo
    Private mDensityMap(,) As Double '----unit density within a cell area
    Private mDistributionType As DistributionTypes
    Private mName As String
    Private mMapSizeX, mMapSizeY As Double
    Private mOriginX As Double
    Private mOriginY As Double
    Private mDeleted As Boolean
    Private mYDirection As Ydirection
    Private mXDirection As Xdirection
    Private mUnitX, mUnitY As Double
    Private mVarID As Integer
    Private mUsingEffectiveDensity As Boolean
    ''' <summary>
    ''' Indexed (column, row, k). k runs 0..8 for the coefficients of x, y, x*y, x^2, y^2, x^2*y,
    ''' x*y^2, x^2*y^2 and the constant, in the order GetDensity uses them.
    ''' </summary>
    Private mDenCoei(,,) As Double   '---density coefficents array which is used to calculate effective density
    '-----mCellWdith and mCellHeight are not ConstCellWidth and ConstCellHeight
    '-----because the size of the last row and column of cells may not equal to ConstCellWidth and ConstCellHeight
    Private mCellWidth() As Double
    Private mCellHeight() As Double
    Enum DistributionTypes
        Grid = 0
        Hexagon
        Random
        StaggerGrid
        FixedPosition
        TextureFile
    End Enum

    ''' <summary>
    ''' These values multiply positions and sizes, so Leftward and Upward flip the sign of cell
    ''' offsets and rectangle sizes.
    ''' </summary>
    Public Enum Xdirection
        Leftward = -1
        Rightward = 1
    End Enum
    Public Enum Ydirection
        Upward = -1
        Downward = 1
    End Enum
    '-----For FPP type only
    Public Property FP_UnitX() As Double
        Get
            Return mUnitX
        End Get
        Set(ByVal Value As Double)
            mUnitX = Value
        End Set
    End Property
    '-----For FPP type only
    Public Property FP_UnitY() As Double
        Get
            Return mUnitY
        End Get
        Set(ByVal Value As Double)
            mUnitY = Value
        End Set
    End Property
    '-----For FPP type only
    Public Property FP_VarID() As Integer
        Get
            Return mVarID
        End Get
        Set(ByVal value As Integer)
            mVarID = value
        End Set
    End Property
    '-----For FPP type only
    Public Property TF_VarID() As Integer
        Get
            Return mVarID
        End Get
        Set(ByVal value As Integer)
            mVarID = value
        End Set
    End Property
    Public Property YAxisOrientation() As Ydirection
        Get
            Return mYDirection
        End Get
        Set(ByVal Value As Ydirection)
            mYDirection = Value
        End Set
    End Property
    Public Property XAxisOrientation() As Xdirection
        Get
            Return mXDirection
        End Get
        Set(ByVal Value As Xdirection)
            mXDirection = Value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property
    Public Property OriginX() As Double
        Get
            Return mOriginX
        End Get
        Set(ByVal Value As Double)
            mOriginX = Value
        End Set
    End Property
    Public Property OriginY() As Double
        Get
            Return mOriginY
        End Get
        Set(ByVal Value As Double)
            mOriginY = Value
        End Set
    End Property
    '-----map width might not equal to cell width * column in case of staggered array
    '-----Any changes of MapWidth will result in change of cellwidths
    Public Property MapWidth() As Double
        Get
            Return mMapSizeX
        End Get
        Set(ByVal Value As Double)
            Dim i, j As Integer
            Dim k As Double
            ' A map width of 0 counts as the first set, and the width is split equally. For
            ' example, width 12 with 3 columns gives 4 per column. Setting the width to 0 later
            ' makes the next set split equally again.
            If mMapSizeX = 0 Then
                '-----if this is the first time it is being set
                mMapSizeX = Value
                For i = 0 To mCellWidth.Length - 1
                    mCellWidth(i) = mMapSizeX / mCellWidth.Length
                Next
            Else
                ' All columns but the last are scaled by the ratio, and the last takes the
                ' remainder so the widths sum to MapWidth exactly. For example, 4,4,4 going from
                ' 12 to 18 gives k = 1.5, then 6,6 and a last column of 18 - 12 = 6.
                k = Value / mMapSizeX
                mMapSizeX = Value
                '-----the new MapWidth is big, so update the mCellWidth
                Dim SummedWidth As Double = 0
                For j = 0 To mCellWidth.Length - 2
                    mCellWidth(j) = mCellWidth(j) * k
                    SummedWidth += mCellWidth(j)
                Next
                '-----assign all the remining width to the last cell width
                mCellWidth(UBound(mCellWidth)) = mMapSizeX - SummedWidth
            End If
        End Set
    End Property
    Public Property CellWidth() As Double()
        Get
            Return mCellWidth
        End Get
        Set(ByVal Value As Double())
            ' The setter stores a copy, but the getter returns the internal array, so edits
            ' through the getter change the map. Lookups index this array by column, so its length
            ' is expected to be DensityMapDimX + 1.
            mCellWidth = Value.Clone
        End Set
    End Property
    Public Property CellHeight() As Double()
        Get
            Return mCellHeight
        End Get
        Set(ByVal Value As Double())
            mCellHeight = Value.Clone
        End Set
    End Property

    Public Property MapHeight() As Double
        Get
            Return mMapSizeY
        End Get
        Set(ByVal Value As Double)
            Dim i, j As Integer
            Dim k As Double
            ' The same first-set and rescaling rules as MapWidth apply here, per row.
            If mMapSizeY = 0 Then
                '-----if this is the first time it is being set
                mMapSizeY = Value
                For i = 0 To mCellHeight.Length - 1
                    mCellHeight(i) = mMapSizeY / mCellHeight.Length
                Next
            Else
                k = Value / mMapSizeY
                mMapSizeY = Value
                '-----the new MapHeight is big
                Dim SummedHeight As Double = 0
                For j = 0 To mCellHeight.Length - 2
                    mCellHeight(j) = mCellHeight(j) * k
                    SummedHeight += mCellHeight(j)
                Next
                '-----assign all the remining Height to the last cell Height
                mCellHeight(UBound(mCellHeight)) = mMapSizeY - SummedHeight
            End If
        End Set
    End Property

    Public Property DistributionType() As DistributionTypes
        Get
            Return mDistributionType
        End Get
        Set(ByVal Value As DistributionTypes)
            mDistributionType = Value
        End Set
    End Property

    ''' <summary>
    ''' This is the upper bound, not the count: a map with one column gives 0.
    ''' </summary>
    Public ReadOnly Property DensityMapDimX() As Integer
        Get
            Return UBound(mDensityMap, 1)
        End Get
    End Property

    Public ReadOnly Property DensityMapDimY() As Integer
        Get
            Return UBound(mDensityMap, 2)
        End Get
    End Property

    Public Property PatternShape() As clsShapeInfo.ShapeTypes
        Get
            Return mShapeInfo.ShapeType
        End Get
        Set(ByVal Value As clsShapeInfo.ShapeTypes)
            mShapeInfo.ShapeType = Value
        End Set
    End Property

    Public Property ShapeInfo() As clsShapeInfo
        Get
            Return mShapeInfo
        End Get
        Set(ByVal Value As clsShapeInfo)
            ' The reference is stored as is, so the caller's shape object is shared with this map.
            mShapeInfo = Value
        End Set
    End Property

    Public Property ShapeRadius() As Double
        Get
            Return mShapeInfo.Radius
        End Get
        Set(ByVal Value As Double)
            mShapeInfo.Radius = Value
        End Set
    End Property

    Public Property ShapeHeight() As Double
        Get
            Return mShapeInfo.Height
        End Get
        Set(ByVal Value As Double)
            mShapeInfo.Height = Value
        End Set
    End Property

    Public Property Deleted() As Boolean
        Get
            Return mDeleted
        End Get
        Set(ByVal value As Boolean)
            mDeleted = value
        End Set
    End Property

    Public Property UsingEffectiveDensityValue() As Boolean
        Get
            Return mUsingEffectiveDensity
        End Get
        Set(ByVal value As Boolean)
            mUsingEffectiveDensity = value
            '-----If the user change mUsingEffectiveDensity to true and the original
            '-----dimap exists then calculate the denmap coefficients for each cell
            If value = True AndAlso mDensityMap IsNot Nothing Then
                CalculateDensityFunction()
            End If
        End Set
    End Property

    Public Sub New()
        mOriginX = 0
        mOriginY = 0
        mDeleted = False
        mYDirection = Ydirection.Downward
        mXDirection = Xdirection.Rightward
        mUnitX = 1
        mUnitY = 1
        mVarID = 0
        mUsingEffectiveDensity = False
        mShapeInfo = New clsShapeInfo
        mShapeInfo.ShapeType = clsShapeInfo.ShapeTypes.Sphere
        mDistributionType = DistributionTypes.Grid
        mOriginX = 0
        mOriginY = 0
        '-----Subscript out of range error will occur if set functions of MapWidth,
        '-----MapHeight and CellHeight, CellWidth were called. Set the number of rows and columns
        '-----to 1 instead of 0
        ReDim mDensityMap(0, 0)
        mDeleted = False
        ReDim mCellWidth(0)
        ReDim mCellHeight(0)
    End Sub

    '-----fired when density map dialog is closed in DensityMapManager
    '-----not triggered by the remove, add or resize of dot
    Public Sub SetDensityMap(ByVal denMap As Double(,))
        '-----create the arrays
        Dim Dim1, Dim2 As Integer
        ' These are upper bounds. All cell widths and heights are reset to equal shares of the
        ' current MapWidth and MapHeight, which discards earlier uneven sizes. A map size of 0
        ' gives cells of size 0.
        Dim1 = UBound(denMap, 1)
        Dim2 = UBound(denMap, 2)
        ReDim mDensityMap(Dim1, Dim2)
        ReDim mCellWidth(Dim1)
        ReDim mCellHeight(Dim2)
        '-----Fill in values for the arrays
        Dim tWidth = mMapSizeX / (Dim1 + 1)
        Dim tHeight = mMapSizeY / (Dim2 + 1)
        Dim i, j As Integer
        For i = 0 To Dim1
            '-----in case dim1 = 0
            mCellWidth(i) = tWidth    '------assign default cell width
        Next
        For j = 0 To Dim2
            '-----in case dim2 = 0
            mCellHeight(j) = tHeight        '------assign default cell height
        Next
        '-----assign the density of each cell
        For i = 0 To Dim1
            For j = 0 To Dim2
                mDensityMap(i, j) = denMap(i, j)
            Next
        Next
        ' The fit reads mDensityMap, so it must run after the values are copied in.
        If mUsingEffectiveDensity = True Then
            CalculateDensityFunction()
        End If
    End Sub
    Public Function GetDensityMap() As Double(,)
        ' This returns the internal array. Writes through it do not rebuild the effective density
        ' coefficients.
        Return mDensityMap
    End Function
    Public Function GetSingleDensity(ByVal x As Integer, ByVal y As Integer) As Double
        ' With effective density on, the result is the fitted field averaged over the cell, not
        ' the stored cell value.
        If mUsingEffectiveDensity = True Then
            '-----returns the average of the effective density of the selected cell
            Return EquivelentDensity(x, y)
        Else
            Return mDensityMap(x, y)
        End If
    End Function
    Public Function GetXYDensity(ByVal Xpos As Double, ByVal Ypos As Double) As Double
        Dim dx, dy, Xorigin, yOrigin, SumWidth, SumHeight As Double
        Dim i, j As Integer
        Dim Xid, YId As Integer
        ' A point outside every cell gives index -1 and a density of 0.
        GetCellIDbyPosition(Xpos, Ypos, Xid, YId)
        If Xid < 0 OrElse Xid > UBound(mDensityMap, 1) OrElse YId < 0 OrElse YId > UBound(mDensityMap, 2) Then
            Return 0
        ElseIf mUsingEffectiveDensity = True Then
            '-----Get the array in which the particular point locates in 
            SumWidth = 0
            For i = 0 To Xid - 1
                SumWidth += mCellWidth(i)
            Next
            ' This finds the cell center, measured from the signed origin along the axis direction,
            ' as GetCellIDbyPosition does. The fitted polynomial uses offsets from the cell center,
            ' so dx and dy must be measured from there.
            SumWidth += 0.5 * mCellWidth(Xid)
            Xorigin = mXDirection * (mOriginX + SumWidth)
            SumHeight = 0
            For j = 0 To YId - 1
                SumHeight += mCellHeight(j)
            Next
            SumHeight += 0.5 * mCellHeight(YId)
            yOrigin = mYDirection * (mOriginY + SumHeight)
            dx = Xpos - Xorigin
            dy = Ypos - yOrigin
            '-----pass the coefficients to the density function
            Return GetDensity(Xid, YId, dx, dy)
        Else
            Return mDensityMap(Xid, YId)
        End If
    End Function

    Public Sub SetSingleDensity(ByVal x As Integer, ByVal y As Integer, ByVal denvalue As Double)
        ' Indexes above the map bounds leave the map unchanged. With effective density on, the
        ' whole map is refitted after every single change.
        If x <= UBound(mDensityMap, 1) And y <= UBound(mDensityMap, 2) Then
            mDensityMap(x, y) = denvalue
        End If
        If mUsingEffectiveDensity = True Then
            CalculateDensityFunction()
        End If
    End Sub

    ''' <summary>
    ''' The Hexagon type gives 4/3, and every other distribution type gives 1.
    ''' </summary>
    Public Function BumpAreaRatio() As Double
        Select Case mDistributionType
            Case DistributionTypes.Grid
                Return 1
            Case DistributionTypes.Hexagon
                Return 4 / 3
            Case Else
                Return 1
        End Select
    End Function

    Public Function GetLeftUpperCornerPosition(ByVal XID As Integer, ByVal YID As Integer) As PointF
        ' For a Leftward or Upward axis, the rectangle size is negative, so this location is the
        ' right or bottom edge of the cell.
        Return GetCellRectangle(XID, YID).Location()
    End Function

    '-----Make a deep copy of the density map
    Public Function Clone() As clsDensityMap
        Dim copy As clsDensityMap = CType(Me.MemberwiseClone(), clsDensityMap)
        If mShapeInfo IsNot Nothing Then
            copy.mShapeInfo = mShapeInfo.Clone
        End If
        If mDensityMap IsNot Nothing Then
            copy.mDensityMap = CType(mDensityMap.Clone, Double(,))
        End If
        If mDenCoei IsNot Nothing Then
            copy.mDenCoei = CType(mDenCoei.Clone, Double(,,))
        End If
        If mCellWidth IsNot Nothing Then
            copy.mCellWidth = CType(mCellWidth.Clone, Double())
        End If
        If mCellHeight IsNot Nothing Then
            copy.mCellHeight = CType(mCellHeight.Clone, Double())
        End If
        Return copy
    End Function

    '-----Calculate density coefficients as a continuous field from the discreted density cells
    '-----To compute the effective, accurate number of dots in a box. All the cells in a map will
    '-----be able to be represented as a f(x,y) independent function
    Private Sub CalculateDensityFunction()
        Dim i, j, k As Integer
        Dim DenFuncCell() As Double
        ' The third dimension holds the 9 coefficients of each cell.
        ReDim mDenCoei(DensityMapDimX, DensityMapDimY, 8)
        '-----Get the density coefficients for each cell
        For i = 0 To DensityMapDimX
            For j = 0 To DensityMapDimY
                DenFuncCell = CalculateDensityFunctionWithinCell(i, j)
                For k = 0 To 8
                    mDenCoei(i, j, k) = DenFuncCell(k)
                Next
            Next
        Next
    End Sub

    '-----input ARRAY position to calculate the density coefficent array in each cell
    Private Function CalculateDensityFunctionWithinCell(ByVal CellIDX As Integer, ByVal CellIDY As Integer) As Double()
        Dim DensityMatrix As MathTool.clsMatrix2D
        Dim DensityVector As MathTool.clsMatrix1D
        Dim den(8) As Double
        Dim g(,) As Double
        Dim SolutionVector() As Double
        Dim x(), y() As Double
        Dim i, j As Integer
        Dim dx, dy As Double
        ' The cell size is signed by the axis direction, so the sample points follow the same
        ' direction as the offsets in GetXYDensity.
        dx = XAxisOrientation * mCellWidth(CellIDX)
        dy = YAxisOrientation * mCellHeight(CellIDY)
        ReDim den(8)
        ReDim g(2, 2)
        '-----assign the density of the cells to the g array
        For i = -1 To +1
            For j = -1 To +1
                '-----set the value outside the range of density function to the 1,1 element (original index)
                If (CellIDX + i < 0 Or CellIDX + i > DensityMapDimX) And _
                    (CellIDY + j < 0 Or CellIDY + j > DensityMapDimY) Then
                    g(i + 1, j + 1) = mDensityMap(CellIDX, CellIDY)
                ElseIf CellIDX + i >= 0 And CellIDX + i <= DensityMapDimX AndAlso _
                    (CellIDY + j < 0 Or CellIDY + j > DensityMapDimY) Then
                    g(i + 1, j + 1) = mDensityMap(CellIDX + i, CellIDY)
                ElseIf (CellIDX + i < 0 Or CellIDX + i > DensityMapDimX) AndAlso _
                    CellIDY + j >= 0 And CellIDY + j <= DensityMapDimY Then
                    g(i + 1, j + 1) = mDensityMap(CellIDX, CellIDY + j)
                Else
                    g(i + 1, j + 1) = mDensityMap(CellIDX + i, CellIDY + j)
                End If
            Next
        Next
        '-----Caculate densities at 9 internal points within the cell
        For i = 0 To 1
            For j = 0 To 1
                '-----for point (0,0)
                den(3 * (2 * j) + 2 * i) = (g(i, j) + g(i + 1, j) + g(i, j + 1) _
                                            + g(i + 1, j + 1)) / 4
            Next
        Next
        '-----for point (0.5,0),(0,0.5),(1,0.5),(0.5,1)
        den(1) = (den(0) + den(2)) / 2
        den(3) = (den(0) + den(6)) / 2
        den(5) = (den(2) + den(8)) / 2
        den(7) = (den(6) + den(8)) / 2
        '-----for point (0.5,0.5)
        den(4) = g(1, 1)
        '-----Use these 9 density values to fit the density coefficients method, the size of cell is 8
        '-----Coefficients of x, y, x*y, x^2, y^2, x^2*y, x*y^2, x^2*y^2, and the constant term
        ReDim x(8)
        ReDim y(8)
        ' The sample points form a 3x3 grid at -d/2, 0 and +d/2, with index 3*row + column,
        ' matching the order of den.
        x(0) = -dx / 2
        y(0) = -dy / 2
        x(1) = 0
        y(1) = -dy / 2
        x(2) = dx / 2
        y(2) = -dy / 2
        x(3) = -dx / 2
        y(3) = 0
        x(4) = 0
        y(4) = 0
        x(5) = dx / 2
        y(5) = 0
        x(6) = -dx / 2
        y(6) = dy / 2
        x(7) = 0
        y(7) = dy / 2
        x(8) = dx / 2
        y(8) = dy / 2
        DensityMatrix = New MathTool.clsMatrix2D(8, 8)
        DensityVector = New MathTool.clsMatrix1D(8)
        ' Row k holds basis term k evaluated at sample point i. The row order must match the
        ' coefficient order in GetDensity.
        For i = 0 To 8
            DensityMatrix.Expression(0, i) = x(i)
            DensityMatrix.Expression(1, i) = y(i)
            DensityMatrix.Expression(2, i) = DensityMatrix.Expression(0, i) * DensityMatrix.Expression(1, i)
            DensityMatrix.Expression(3, i) = x(i) ^ 2
            DensityMatrix.Expression(4, i) = y(i) ^ 2
            DensityMatrix.Expression(5, i) = DensityMatrix.Expression(3, i) * DensityMatrix.Expression(1, i)
            DensityMatrix.Expression(6, i) = DensityMatrix.Expression(0, i) * DensityMatrix.Expression(4, i)
            DensityMatrix.Expression(7, i) = DensityMatrix.Expression(2, i) ^ 2
            DensityMatrix.Expression(8, i) = 1
        Next
        For i = 0 To 8
            DensityVector.Expression(i) = den(i)
        Next
        ' The coefficients are read back from DensityVector after the solve.
        DensityMatrix.LUSolveLE(DensityVector)
        ReDim SolutionVector(8)
        For i = 0 To 8
            SolutionVector(i) = DensityVector.Expression(i)
            '-----If the size of each cell is 4 mm, then the unit of coefficients are all
            '-----in dots/mm^2, while the units of the last three are in dots/mm^3, dots/mm^4 and dots/mm^4,
            '-----respectively.
        Next
        Return SolutionVector
    End Function

    '-----input ARRAY position to calculate the effective density values for the selected cell
    Private Function EquivelentDensity(ByVal CellIDX As Integer, ByVal CellIDY As Integer) As Double
        '-----Calculate the average number of dots per cell area
        Dim cellHeight, cellWidth, Xstep, Ystep, tXpos, tYpos As Double
        Dim j, k, Rperiod As Integer
        '-----rper is the rperiod of the integration of the overlapped density function. The 
        '-----accuracy increase with rper, yet, the computation time also increase with rper.
        Rperiod = 100
        cellWidth = mCellWidth(CellIDX)
        cellHeight = mCellHeight(CellIDY)
        Xstep = cellWidth / (Rperiod - 1)
        Ystep = cellHeight / (Rperiod - 1)
        EquivelentDensity = 0
        For j = 0 To Rperiod - 1
            For k = 0 To Rperiod - 1
                tXpos = (j + 0.5) * Xstep - cellWidth / 2
                '-----The equation is valid only within the current cell
                tYpos = (k + 0.5) * Ystep - cellHeight / 2
                EquivelentDensity += GetDensity(CellIDX, CellIDY, tXpos, tYpos)
            Next
        Next
        EquivelentDensity = EquivelentDensity / (Rperiod * Rperiod)
    End Function

    Private Function GetDensity(ByVal CellIDX As Integer, ByVal CellIDY As Integer, _
                                ByVal dx As Double, ByVal dy As Double) As Double
        ' dx and dy are offsets from the cell center, in the directions set by the axis
        ' orientations.
        GetDensity = mDenCoei(CellIDX, CellIDY, 0) * dx + mDenCoei(CellIDX, CellIDY, 1) * dy + _
                    mDenCoei(CellIDX, CellIDY, 2) * dx * dy + _
                    mDenCoei(CellIDX, CellIDY, 3) * dx ^ 2 + _
                    mDenCoei(CellIDX, CellIDY, 4) * dy ^ 2 + _
                    mDenCoei(CellIDX, CellIDY, 5) * dx ^ 2 * dy + _
                    mDenCoei(CellIDX, CellIDY, 6) * dx * dy ^ 2 + _
                    mDenCoei(CellIDX, CellIDY, 7) * dx ^ 2 * dy ^ 2 + _
                    mDenCoei(CellIDX, CellIDY, 8)
        '-----If the return value is negative, set the value to 0
        If GetDensity < 0 Then
            GetDensity = 0
        End If
    End Function


    ''' <summary>
    ''' The method walks the cells, adding up widths or heights from the origin. An index is -1 when
    ''' the point falls before the first cell or past the last one. Columns use &lt;=, so an edge
    ''' belongs to the left column, while rows use &lt;, so an edge belongs to the next row. For
    ''' example, with sizes 4 and 4, x=4 gives column 0 and y=4 gives row 1.
    ''' </summary>
    Public Sub GetCellIDbyPosition(ByVal XPos As Double, ByVal YPos As Double, ByRef XID As Integer, ByRef YID As Integer)
        Dim i, j, Xoffset As Double
        Dim IsFound As Boolean
        IsFound = False
        Xoffset = mXDirection * mOriginX
        i = mXDirection * (XPos - Xoffset)
        j = 0
        XID = 0
        '-----Determine x
        While IsFound = False
            '-----when there is only one column the if condition will always be true
            '-----so it will not go to else statment that set isFound = true
            If XID > UBound(mCellWidth) Then
                XID = -1
                IsFound = True
            ElseIf i >= j Then
                If i - j <= mCellWidth(XID) Then
                    IsFound = True
                Else
                    j += mCellWidth(XID)
                    XID += 1
                End If
            Else
                XID = -1
                IsFound = True
            End If
        End While
        '-----Determine y
        IsFound = False
        j = 0
        YID = 0
        Dim k, YOffset As Double
        YOffset = mYDirection * mOriginY
        k = mYDirection * (YPos - YOffset)
        While IsFound = False
            If YID > UBound(mCellHeight) Then
                YID = -1
                IsFound = True
            ElseIf k >= j Then
                '-----I am moving the actual testing point
                If k - j < mCellHeight(YID) Then
                    IsFound = True
                Else
                    j += mCellHeight(YID)
                    YID += 1
                End If
            Else
                YID = -1
                IsFound = True
            End If
        End While
    End Sub

    '-----Return a rectangular area with four parameters, 
    '----- (1) top left conrner x location (mm)
    '-----(2) topleft corner y location (mm)
    '-----(3) height of the rectangle (mm)
    '-----(4) width of the rectangle
    Public Function GetCellRectangle(ByVal CID As Integer, ByVal RID As Integer) As RectangleF
        Dim TopCornerX, TopCornerY As Double
        Dim CellRec As RectangleF
        '-----For the topleft corner, the maximum x or y location in the xaxis or y axis must
        '-----be used
        TopCornerX = 0
        Dim i, j As Integer
        For j = 1 To CID
            TopCornerX += mCellWidth(j - 1)
        Next
        '-----If mXDirection = -1, then the CID of the right area should be larger than that of the left area, If mXDirection = 1, then the CID of 
        '-----the left area should be larger than that of the right area
        If XAxisOrientation = Xdirection.Leftward Then
            TopCornerX = OriginX + MapWidth - TopCornerX
        Else
            TopCornerX = OriginX + TopCornerX
        End If
        TopCornerY = 0
        For i = 1 To RID
            TopCornerY += mCellHeight(i - 1)
        Next
        If YAxisOrientation = Ydirection.Upward Then
            TopCornerY = OriginY + MapHeight - TopCornerY
        Else
            TopCornerY = OriginY + TopCornerY
        End If
        CellRec.Location = New PointF(TopCornerX, TopCornerY)
        CellRec.Size = New SizeF(XAxisOrientation * mCellWidth(CID), YAxisOrientation * mCellHeight(RID))
        Return CellRec
    End Function

    '-----Returns the relative topleftcorner position and the cell width and cell height
    '-----with respect to the orgin of the density map
    Public Function GetCellRelativeRectangle(ByVal CID As Integer, ByVal RID As Integer) As RectangleF
        Dim TopCornerX, TopCornerY As Double
        Dim CellRec As RectangleF
        '-----For the topleft corner, the maximum x or y location in the xaxis or y axis must
        '-----be used
        TopCornerX = 0
        Dim i, j As Integer
        For j = 1 To CID
            TopCornerX += mCellWidth(j - 1)
        Next
        TopCornerY = 0
        For i = 1 To RID
            TopCornerY += mCellHeight(i - 1)
        Next
        CellRec.Location = New PointF(TopCornerX, TopCornerY)
        CellRec.Size = New SizeF(mCellWidth(CID), mCellHeight(RID))
        Return CellRec
    End Function

End Class
