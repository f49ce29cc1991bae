' Builds and holds a two-dimensional array of dot maps, one clsDotMap per density-map cell, and
' fills cells with dots whose count or size makes the covered area match the cell's density. The
' public generators do one of three things: rebuild the whole array from a clsDensityMap, grow the
' array to hold one more cell, or rebuild a single existing cell. Each picks a private layout
' routine (random scatter, rounded grid, hexagonal lattice, staggered columns, sine-shifted grid,
' explicit pitch arrays, or a centre-out expansion driven by a 3 × 3 block of densities) and hands
' the finished dot array to the cell's map. The whole-map build can queue cells on a
' SmartThreadPool, where one lock serializes random draws and the progress counter. Fixed-position
' dots are appended only after the cell maps exist. Clone copies the object by binary
' serialization.
Imports System.Drawing
Imports System.Threading
Imports System.Threading.Thread
Imports System.Math
Imports Amib.Threading
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary


''' <summary>
''' Serializable so Clone can copy it through BinaryFormatter. mDotPattern is indexed (x, y) by
''' density-map cell, and after a whole-map build its upper bounds equal the map's DensityMapDimX
''' and DensityMapDimY.
''' </summary>
<Serializable()> Public Class clsDotPattern

#Region " Class Properties "
    ''' <summary>
    ''' Raised by GenerateSingleCellByDensity once per finished cell as (done, total cells), and by
    ''' GenerateFixedPositionDots once per column as (column, column count). In the multithreaded
    ''' build, handlers therefore run on pool threads.
    ''' </summary>
    <NonSerialized()> Public Event PatternProgressUpdate(ByVal CurrentStep As Integer, ByVal TotalStep As Integer)

    Private mName As String

    ''' <summary>
    ''' Cell maps indexed (x, y). The array is Nothing until the dimensioned constructor, a
    ''' generator or AddDotinCell allocates it, and single entries may stay Nothing, for example
    ''' cells of unhandled types in the secondary-variable build.
    ''' </summary>
    Private mDotPattern(,) As clsDotMap = Nothing
    ''' <summary>
    ''' When True, the single-cell rebuild methods return without doing anything. Both
    ''' GenerateRandomDotsByDensity overloads and both GeneratePatternByDensity overloads set it
    ''' back to False.
    ''' </summary>
    Private mDeleted As Boolean
    Private mCurrentX As Integer
    Private mCurrentY As Integer
    ' Mono's Random is not serializable, so Clone skips it and the copy gets a fresh one.
    <NonSerialized()> Private mRand As Random
    ''' <summary>
    ''' mTotalSteps is the cell count of the current whole-map build, and mLeftSteps counts down
    ''' from it as cells finish. Decrements happen only under workerLocker.
    ''' </summary>
    Private mTotalSteps As Integer
    Private mLeftSteps As Integer
    ''' <summary>
    ''' GenerateSingleCellByDensity locks this object unconditionally, so that method may run only
    ''' while the field is set.
    ''' </summary>
    Private workerLocker As Object

    ''' <summary>
    ''' An upper bound, not a count: an array of 3 × 4 cells reports 2. mDotPattern must be
    ''' allocated before this is read.
    ''' </summary>
    ReadOnly Property DimX() As Integer
        Get
            Return UBound(mDotPattern, 1)
        End Get
    End Property

    ''' <summary>
    ''' Upper bound of the second index, with the same rule as DimX: 3 × 4 cells report 3.
    ''' </summary>
    ReadOnly Property DimY() As Integer
        Get
            Return UBound(mDotPattern, 2)
        End Get
    End Property

    Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property

    Property Deleted() As Boolean
        Get
            Return mDeleted
        End Get
        Set(ByVal value As Boolean)
            mDeleted = value
        End Set
    End Property

    ''' <summary>
    ''' Round-trips the whole object graph through a MemoryStream, so the cell maps, dots and other
    ''' referenced objects in the copy are new instances rather than shared ones.
    ''' </summary>
    Public Function Clone() As clsDotPattern
        Dim BinFormat As New BinaryFormatter
        Dim MemStream As New MemoryStream

        ' The event's handler list is not serialized, so the copy starts with no handlers
        ' attached.
        BinFormat.Serialize(MemStream, Me)
        ' Rewinds the stream so Deserialize reads from the start of what was just written; left at
        ' the end, the stream has nothing to read.
        MemStream.Position = 0

        ' Deserialize returns Object, and the implicit conversion to clsDotPattern compiles only
        ' with Option Strict off.
        Return BinFormat.Deserialize(MemStream)

    End Function

    ''' <summary>
    ''' Out-of-range indices and empty cells both return a new, empty clsDotMap that is not stored,
    ''' so edits to it never reach the pattern. For a filled cell the stored map itself is returned,
    ''' and edits to it do reach the pattern.
    ''' </summary>
    Public Function GetDotMap(ByVal x As Integer, ByVal y As Integer) As clsDotMap
        If x >= 0 And x <= UBound(mDotPattern, 1) Then
            If y >= 0 And y <= UBound(mDotPattern, 2) Then
                If mDotPattern(x, y) Is Nothing Then
                    Return New clsDotMap
                End If
                Return mDotPattern(x, y)
            End If
        End If
        Return New clsDotMap
    End Function

    ''' <summary>
    ''' Stores the result of newDotMap.Clone rather than the caller's instance. Indices outside the
    ''' current array are ignored without error, and the array is never grown here (AddDotinCell
    ''' grows it). newDotMap must not be Nothing.
    ''' </summary>
    Public Sub SetDotMap(ByVal x As Integer, ByVal y As Integer, ByVal newDotMap As clsDotMap)
        If x >= 0 And x <= UBound(mDotPattern, 1) Then
            If y >= 0 And y <= UBound(mDotPattern, 2) Then
                mDotPattern(x, y) = newDotMap.Clone
            End If
        End If
    End Sub
#End Region

#Region " Fill Patterns "
    ''' <summary>
    ''' Lays a lattice of FP_UnitX by FP_UnitY slots over the whole map, ignoring cell borders. Each
    ''' dot is sized to cover the slot area times the local density and appended to the cell that
    ''' contains its centre. Odd columns put rows at half-pitch offsets and even columns at
    ''' whole-pitch offsets, so neighbouring columns are shifted by half a slot.
    ''' </summary>
    Private Sub GenerateFixedPositionDots(ByVal denMap As clsDensityMap)
        Dim myX As Double

        Dim nRow As Integer, nCol As Integer
        Dim x0 As Double, y0 As Double
        Dim nRowCnt As Integer, nColCnt As Integer
        Dim x As Double, y As Double
        Dim newdot As clsDot
        Dim cellX As Integer, cellY As Integer
        Dim denvalue As Double

        ' A non-positive pitch would give a zero or negative count or a division by zero, so
        ' nothing is placed.
        If denMap.FP_UnitX <= 0 Then Return
        ' Fix truncates: MapWidth 10 with FP_UnitX 3 gives 3 columns and leaves 1 unit spare.
        nColCnt = Fix(denMap.MapWidth / denMap.FP_UnitX)

        If denMap.FP_UnitY <= 0 Then Return
        nRowCnt = Fix(denMap.MapHeight / denMap.FP_UnitY)

        ' Centres the lattice. With the numbers above, x0 = (10 − 9) / 2 = 0.5, so column centres
        ' sit 2, 5 and 8 from the origin. The extra half pitch in y0 leaves room for the even
        ' columns' shift: MapHeight 10 with FP_UnitY 3 gives y0 = −0.25, odd-column rows at 1.25,
        ' 4.25 and 7.25, and even-column rows at 2.75, 5.75 and 8.75.
        x0 = (denMap.MapWidth - nColCnt * denMap.FP_UnitX) / 2
        y0 = (denMap.MapHeight - (nRowCnt + 0.5) * denMap.FP_UnitY) / 2

        For nCol = 1 To nColCnt
            ' The orientation multiplies both the origin and the offset, so with XAxisOrientation
            ' −1 the columns run toward more negative x while the offset is still measured from
            ' OriginX.
            myX = denMap.XAxisOrientation * denMap.OriginX + denMap.XAxisOrientation * (x0 + (nCol - 0.5) * denMap.FP_UnitX)
            For nRow = 1 To nRowCnt
                Select Case (nCol Mod 2)
                    Case 1
                        y = denMap.YAxisOrientation * denMap.OriginY + denMap.YAxisOrientation * (y0 + (nRow - 0.5) * denMap.FP_UnitY)
                    Case Else
                        y = denMap.YAxisOrientation * denMap.OriginY + denMap.YAxisOrientation * (y0 + nRow * denMap.FP_UnitY)
                End Select

                ' Keeps only dots strictly between the origin and MapHeight along y. The first row
                ' outside ends this column, because later rows lie further from the origin.
                If Abs(y - denMap.YAxisOrientation * denMap.OriginY) < denMap.MapHeight And Abs(y - denMap.YAxisOrientation * denMap.OriginY) > 0 Then
                    ' cellX and cellY are filled ByRef. The append below needs that cell's map to
                    ' exist already.
                    denMap.GetCellIDbyPosition(myX, y, cellX, cellY)
                    newdot = New clsDot
                    newdot.X = myX : newdot.Y = y
                    newdot.ShapeInfo = denMap.ShapeInfo

                    ' Target covered area for this slot: 3 × 3 slots at density 0.2 give 1.8 area
                    ' units.
                    denvalue = denMap.FP_UnitX * denMap.FP_UnitY * denMap.GetSingleDensity(cellX, cellY)

                    ' Sphere dots are resized by FP_VarID: 0 sets the radius, 1 sets the height,
                    ' and any other value sets both to the circle radius of that area (1.8 gives
                    ' √(1.8/π) ≈ 0.757). ThinCone dots get a radius, and other shapes keep their
                    ' ShapeInfo size.
                    Select Case denMap.PatternShape
                        Case clsShapeInfo.ShapeTypes.Sphere
                            If denMap.FP_VarID = 0 Then
                                newdot.Radius = denMap.ShapeInfo.RadiusWithSpecifiedArea(denvalue)
                            ElseIf denMap.FP_VarID = 1 Then
                                newdot.Height = denMap.ShapeInfo.HeightWithSpecifiedArea(denvalue)
                            Else
                                newdot.Radius = Sqrt(denvalue / PI)
                                newdot.Height = newdot.Radius
                            End If
                        Case clsShapeInfo.ShapeTypes.ThinCone
                            newdot.Radius = denMap.ShapeInfo.RadiusWithSpecifiedArea(denvalue)
                        Case Else
                    End Select
                    mDotPattern(cellX, cellY).AppendDot(newdot)
                Else
                    Exit For
                End If
            Next
            ' Progress here counts columns of the lattice, not cells.
            RaiseEvent PatternProgressUpdate(nCol, nColCnt)
        Next
    End Sub

    ''' <summary>
    ''' Discards the current array, reallocates it to the density map's bounds and fills every cell
    ''' through RandomDot. With DotSorting a cell map is built with its corner and GroupingR;
    ''' otherwise the plain constructor is used. Runs on the caller's thread and raises no progress
    ''' events.
    ''' </summary>
    Public Sub GenerateRandomDotsByDensity(ByVal denMap As clsDensityMap, Optional ByVal DotSorting As Boolean = False, Optional ByVal GroupingR As Double = 1)
        Dim xRect As RectangleF
        Dim i As Integer, j As Integer
        Dim x0 As Double = 0, y0 As Double = 0

        ReDim mDotPattern(denMap.DensityMapDimX, denMap.DensityMapDimY)

        For i = 0 To denMap.DensityMapDimX
            For j = 0 To denMap.DensityMapDimY
                xRect = denMap.GetCellRectangle(i, j)
                x0 = xRect.X : y0 = xRect.Y
                If DotSorting Then
                    mDotPattern(i, j) = New clsDotMap(x0, y0, GroupingR)
                Else
                    mDotPattern(i, j) = New clsDotMap
                End If

                RandomDot(denMap.GetSingleDensity(i, j), x0, y0, xRect.Width, xRect.Height, denMap.ShapeInfo, mDotPattern(i, j))
            Next
        Next

        mDeleted = False
    End Sub

    ''' <summary>
    ''' Rebuilds the one cell at (XID, YID) with random dots, growing the array when the indices lie
    ''' beyond it. Existing bounds (2, 3) with XID 5 and YID 1 give a new array with bounds (5, 3).
    ''' Existing maps are carried over as the result of their Clone.
    ''' </summary>
    Public Sub GenerateRandomDotsByDensity(ByVal XID As Integer, ByVal YID As Integer, ByVal TargetDensityValue As Double, ByVal X0 As Double, ByVal Y0 As Double, ByVal CellWidth As Double, ByVal CellHeight As Double, ByVal ShapeInfo As clsShapeInfo, Optional ByVal DotSorting As Boolean = False, Optional ByVal GroupingR As Double = 1)
        Dim i As Integer, j As Integer
        Dim DimX As Integer, DimY As Integer

        ' A pattern with no array starts from a single-cell array so that UBound works below.
        If mDotPattern Is Nothing Then ReDim mDotPattern(0, 0)

        DimX = Max(UBound(mDotPattern, 1), XID)
        DimY = Max(UBound(mDotPattern, 2), YID)
        Dim newpattern(DimX, DimY) As clsDotMap
        For i = 0 To DimX
            For j = 0 To DimY
                ' An exception while copying a cell is swallowed, which leaves that entry Nothing
                ' instead of aborting the rebuild.
                Try
                    If i <= UBound(mDotPattern, 1) And j <= UBound(mDotPattern, 2) Then
                        If mDotPattern(i, j) IsNot Nothing Then newpattern(i, j) = mDotPattern(i, j).Clone
                    End If
                Catch ex As Exception
                End Try
            Next
        Next
        mDotPattern = newpattern

        ' The target cell is replaced whatever was copied into it.
        If DotSorting Then
            mDotPattern(XID, YID) = New clsDotMap(X0, Y0, GroupingR)
        Else
            mDotPattern(XID, YID) = New clsDotMap
        End If

        RandomDot(TargetDensityValue, X0, Y0, CellWidth, CellHeight, ShapeInfo, mDotPattern(XID, YID))

        mDeleted = False
    End Sub

    ''' <summary>
    ''' Whole-map build for Grid and Hexagon only. Each such cell gets a fixed-corner map, and its
    ''' dot height or radius is recomputed so the coverage achieved by the integer layout matches
    ''' the requested density. SecondaryVariableType selects height (0) or radius (1), and SVHiValue
    ''' and SVLoValue reach only the height calculation. No progress events are raised.
    ''' </summary>
    Public Sub GeneratePatternByDensity(ByVal denMap As clsDensityMap, ByVal SecondaryVariableType As Integer, ByVal SVHiValue As Double, ByVal SVLoValue As Double)
        Dim xRect As RectangleF
        Dim i As Integer, j As Integer
        Dim x0 As Double = 0, y0 As Double = 0

        ReDim mDotPattern(denMap.DensityMapDimX, denMap.DensityMapDimY)

        For i = 0 To denMap.DensityMapDimX
            For j = 0 To denMap.DensityMapDimY
                xRect = denMap.GetCellRectangle(i, j)

                Select Case denMap.DistributionType
                    Case clsDensityMap.DistributionTypes.Grid
                        x0 = xRect.X : y0 = xRect.Y
                        mDotPattern(i, j) = New clsDotMap(x0, y0)
                        GridDistribution(denMap.GetSingleDensity(i, j), x0, y0, xRect.Width, xRect.Height, denMap.ShapeInfo, mDotPattern(i, j), SecondaryVariableType, SVHiValue, SVLoValue)
                    Case clsDensityMap.DistributionTypes.Hexagon
                        x0 = xRect.X : y0 = xRect.Y
                        mDotPattern(i, j) = New clsDotMap(x0, y0)
                        HexDistribution(denMap.GetSingleDensity(i, j), x0, y0, xRect.Width, xRect.Height, 0, 0, denMap.ShapeInfo, mDotPattern(i, j), SecondaryVariableType, SVHiValue, SVLoValue)
                    Case Else
                        ' Moves to the next j and leaves this entry Nothing.
                        Continue For
                End Select
            Next
        Next

        mDeleted = False
    End Sub

    ''' <summary>
    ''' Builds every cell for the map's distribution type: Grid and Hexagon keep the map's dot
    ''' shape, StaggerGrid uses the column layout of HexDist, Random scatters dots, FixedPosition
    ''' lays its dots over the whole map once every cell map exists, and TextureFile keeps the dots
    ''' ImportSollaTorTextureFile loaded and resizes them to the cell density (TF_VarID 0 radius,
    ''' 1 height, 2 both). With MultiThread each cell is a work item on a SmartThreadPool. With
    ''' DotSorting the cell maps sort their dots in rings GroupingR wide.
    ''' </summary>
    Public Sub GeneratePatternByDensity(ByVal denMap As clsDensityMap, ByVal MultiThread As Boolean, ByVal DotSorting As Boolean, ByVal GroupingR As Double)
        ' A TextureFile map keeps the array loaded earlier so its dots can be resized. Other
        ' types, or a TextureFile map with nothing loaded, start from a freshly allocated array of
        ' Nothing entries.
        If denMap.DistributionType <> clsDensityMap.DistributionTypes.TextureFile Or mDotPattern Is Nothing Then
            ReDim mDotPattern(denMap.DensityMapDimX, denMap.DensityMapDimY)
        End If
        mDeleted = False
        ' One step per cell: bounds 3 and 4 give 4 × 5 = 20 steps.
        mTotalSteps = (denMap.DensityMapDimX + 1) * (denMap.DensityMapDimY + 1)
        mLeftSteps = mTotalSteps
        ' A plain Object cannot be serialized, so the lock exists only while cells are built and
        ' Clone keeps working.
        workerLocker = New Object

        ' A work item writes only its own element of mDotPattern, and the array is not reallocated
        ' while the pool runs. Random draws and the step counter are serialized through
        ' workerLocker.
        If MultiThread Then
            Dim pool As New SmartThreadPool()
            For i As Integer = 0 To denMap.DensityMapDimX
                For j As Integer = 0 To denMap.DensityMapDimY
                    ' A separate MTData per cell, because the queued item reads it later on a pool
                    ' thread; sharing one instance would let later loop iterations overwrite its
                    ' indices first.
                    Dim job As New MTData
                    job.XID = i : job.YID = j : job.DensityMap = denMap
                    job.DotSorting = DotSorting : job.GroupingR = GroupingR
                    pool.QueueWorkItem(AddressOf GenerateCellWorkItem, job)
                Next
            Next
            ' WaitForIdle blocks until all queued cells are done, so the pattern is complete
            ' before the lock is cleared and the fixed-position pass runs.
            pool.WaitForIdle()
            pool.Shutdown()
            pool.Dispose()
        Else
            For i As Integer = 0 To denMap.DensityMapDimX
                For j As Integer = 0 To denMap.DensityMapDimY
                    GenerateSingleCellByDensity(i, j, denMap, DotSorting, GroupingR)
                Next
            Next
        End If
        ' Cleared so the object can be serialized again. No cell work is pending at this point in
        ' either branch.
        workerLocker = Nothing

        ' Runs after the loops because GenerateSingleCellByDensity stores empty maps for
        ' FixedPosition cells, and this pass appends into them by cell index.
        If denMap.DistributionType = clsDensityMap.DistributionTypes.FixedPosition Then GenerateFixedPositionDots(denMap)
    End Sub

    ''' <summary>
    ''' Pool callback: unpacks the MTData state and builds that one cell. The return value is not
    ''' used.
    ''' </summary>
    Private Function GenerateCellWorkItem(ByVal state As Object) As Object
        Dim job As MTData = CType(state, MTData)
        GenerateSingleCellByDensity(job.XID, job.YID, job.DensityMap, job.DotSorting, job.GroupingR)
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds or resizes one cell and then reports progress. Because it locks workerLocker, it is
    ''' reached only from GeneratePatternByDensity's loops.
    ''' </summary>
    Private Sub GenerateSingleCellByDensity(ByVal XID As Integer, ByVal YID As Integer, ByVal denMap As clsDensityMap, ByVal DotSorting As Boolean, ByVal GroupingR As Double)
        Dim xRect As RectangleF = denMap.GetCellRectangle(XID, YID)
        Dim den As Double = denMap.GetSingleDensity(XID, YID)

        If denMap.DistributionType = clsDensityMap.DistributionTypes.TextureFile Then
            ' An imported texture may cover fewer cells than the density map; cells beyond its
            ' bounds are skipped but still counted as progress. TF_VarID values other than 0, 1
            ' and 2 leave the dots unchanged.
            If XID <= UBound(mDotPattern, 1) And YID <= UBound(mDotPattern, 2) Then
                Select Case denMap.TF_VarID
                    Case 0 : ModifyDotPatternRbyDensity(den, mDotPattern(XID, YID), xRect.Width, xRect.Height)
                    Case 1 : ModifyDotPatternHbyDensity(den, mDotPattern(XID, YID), xRect.Width, xRect.Height)
                    Case 2 : ModifyDotPatternRHbyDensity(den, mDotPattern(XID, YID), xRect.Width, xRect.Height)
                End Select
            End If
        Else
            ' The map is filled before it is stored, so the cell changes in one assignment.
            ' FixedPosition and other unlisted types store the map empty.
            Dim map As clsDotMap
            If DotSorting Then
                map = New clsDotMap(xRect.X, xRect.Y, GroupingR)
            Else
                map = New clsDotMap(xRect.X, xRect.Y)
            End If
            Select Case denMap.DistributionType
                Case clsDensityMap.DistributionTypes.Grid
                    GridDistribution(den, xRect.X, xRect.Y, xRect.Width, xRect.Height, denMap.ShapeInfo, map)
                Case clsDensityMap.DistributionTypes.Hexagon
                    HexDistribution(den, xRect.X, xRect.Y, xRect.Width, xRect.Height, 0, 0, denMap.ShapeInfo, map)
                Case clsDensityMap.DistributionTypes.StaggerGrid
                    HexDist(den, xRect.X, xRect.Y, xRect.Width, xRect.Height, denMap.ShapeInfo, map)
                Case clsDensityMap.DistributionTypes.Random
                    ' mRand is not thread-safe, so random cells draw one at a time.
                    SyncLock workerLocker
                        RandomDot(den, xRect.X, xRect.Y, xRect.Width, xRect.Height, denMap.ShapeInfo, map)
                    End SyncLock
            End Select
            mDotPattern(XID, YID) = map
        End If

        ' doneSteps is read inside the lock, so concurrent cells report distinct counts from 1 up
        ' to mTotalSteps. The event is raised after the lock is released, so a slow handler does
        ' not block other cells' locking.
        Dim doneSteps As Integer
        SyncLock workerLocker
            mLeftSteps -= 1
            doneSteps = mTotalSteps - mLeftSteps
        End SyncLock
        RaiseEvent PatternProgressUpdate(doneSteps, mTotalSteps)
    End Sub

    ''' <summary>
    ''' Rebuilds one existing cell with an explicit density, size and corner. mDotPattern must
    ''' already be allocated, and out-of-range indices or a Deleted pattern make the call a no-op.
    ''' The cell gets a plain clsDotMap; only Grid, Hexagon and Random are laid out, and other types
    ''' leave it empty.
    ''' </summary>
    Public Sub GenerateSingleCellPattern(ByVal XID As Integer, ByVal YID As Integer, ByVal DensityValue As Double, ByVal CellWidth As Double, ByVal CellHeight As Double, _
                                         ByVal X0 As Double, ByVal Y0 As Double, ByVal DistributionType As clsDensityMap.DistributionTypes, ByVal ShapeInfo As clsShapeInfo)
        If XID < 0 Or XID > UBound(mDotPattern, 1) Then Return
        If YID < 0 Or YID > UBound(mDotPattern, 2) Then Return
        If mDeleted Then Return

        mDotPattern(XID, YID) = New clsDotMap
        Select Case DistributionType
            Case clsDensityMap.DistributionTypes.Grid
                GridDistribution(DensityValue, X0, Y0, CellWidth, CellHeight, ShapeInfo, mDotPattern(XID, YID))
            Case clsDensityMap.DistributionTypes.Hexagon
                HexDistribution(DensityValue, X0, Y0, CellWidth, CellHeight, 0, 0, ShapeInfo, mDotPattern(XID, YID))
            Case clsDensityMap.DistributionTypes.Random
                RandomDot(DensityValue, X0, Y0, CellWidth, CellHeight, ShapeInfo, mDotPattern(XID, YID))
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds one cell from explicit pitches (signed like the cell's width and height), as the
    ''' smoothers compute them. Grid and Hexagon are laid out; other types leave the cell empty.
    ''' </summary>
    Public Sub GenerateSingleCellPatternByBumpArray(ByVal XID As Integer, ByVal YID As Integer, ByVal BumpX() As Double, ByVal BumpY() As Double, ByVal w As Double, ByVal h As Double, _
                                                    ByVal x0 As Double, ByVal y0 As Double, ByVal DistributionType As clsDensityMap.DistributionTypes, ByVal ShapeInfo As clsShapeInfo)
        ' Same guards as GenerateSingleCellPattern: mDotPattern must exist, and out-of-range
        ' indices or a Deleted pattern are ignored.
        If XID < 0 Or XID > UBound(mDotPattern, 1) Then Return
        If YID < 0 Or YID > UBound(mDotPattern, 2) Then Return
        If mDeleted Then Return

        mDotPattern(XID, YID) = New clsDotMap
        Select Case DistributionType
            Case clsDensityMap.DistributionTypes.Grid
                GridDistribution(BumpX, BumpY, x0, y0, w, h, ShapeInfo, mDotPattern(XID, YID))
            Case clsDensityMap.DistributionTypes.Hexagon
                HexDistribution(BumpX, BumpY, x0, y0, w, h, ShapeInfo, mDotPattern(XID, YID))
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds one cell as a sine-shifted grid through GridSinDistribution, with the same guards
    ''' as GenerateSingleCellPattern.
    ''' </summary>
    Public Sub GenerateSingleCellBySinSmooth(ByVal XID As Integer, ByVal YID As Integer, ByVal DensityValue As Double, ByVal CellWidth As Double, ByVal CellHeight As Double, _
                                         ByVal X0 As Double, ByVal Y0 As Double, ByVal ShapeInfo As clsShapeInfo)
        If XID < 0 Or XID > UBound(mDotPattern, 1) Then Return
        If YID < 0 Or YID > UBound(mDotPattern, 2) Then Return
        If mDeleted Then Return

        mDotPattern(XID, YID) = New clsDotMap
        GridSinDistribution(DensityValue, X0, Y0, CellWidth, CellHeight, ShapeInfo, mDotPattern(XID, YID))
    End Sub

    ''' <summary>
    ''' Scatters dots uniformly over the cell, inset from the edges by ProjectedRadius, in a number
    ''' that makes count × dot area equal cell area × density. The array is handed to
    ''' OutMap.ResetDotMaps. w and h may be negative; the centre is then still x0 + w / 2, y0 + h /
    ''' 2.
    ''' </summary>
    Private Sub RandomDot(ByVal Density As Double, ByVal x0 As Double, ByVal y0 As Double, ByVal w As Double, ByVal h As Double, ByVal Shapeinfo As clsShapeInfo, ByVal OutMap As clsDotMap)
        Dim A As Double, TotalArea As Double
        Dim TotalDotNum As Long, i As Integer
        Dim myX As Double, myY As Double
        Dim Dot() As clsDot
        Dim Xsign As Integer, Ysign As Integer

        ' A near-zero density returns before touching OutMap, leaving the map as its caller
        ' constructed it.
        If Abs(Density) <= 0.00000001 Then Return

        Dim MyApp As New Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

        A = Abs(w * h)
        TotalArea = A * Density
        ' Assigning to a Long rounds the quotient: a 10 × 10 cell at density 0.3 with dot area 2
        ' gives 100 × 0.3 / 2 = 15 dots. A result of 0 makes Dot an empty array.
        TotalDotNum = TotalArea / clsShapeInfo.Area(Shapeinfo)
        ReDim Dot(TotalDotNum - 1)

        For i = 1 To TotalDotNum
            ' DoEvents processes pending window messages between dots so a UI thread stays
            ' responsive during long loops; the other layout routines call it for the same reason.
            MyApp.DoEvents()
            ' NextDouble × 2 − 1 lies in [−1, 1), so each coordinate spans the cell centre plus or
            ' minus the half-size reduced by ProjectedRadius.
            myX = x0 + w / 2 + (mRand.NextDouble * 2 - 1) * (Abs(w / 2) - Shapeinfo.ProjectedRadius)
            myY = y0 + h / 2 + (mRand.NextDouble * 2 - 1) * (Abs(h / 2) - Shapeinfo.ProjectedRadius)
            Dot(i - 1) = New clsDot
            Dot(i - 1).X = myX : Dot(i - 1).Y = myY
            Dot(i - 1).ShapeInfo = Shapeinfo
        Next

        OutMap.ResetDotMaps(Dot)
    End Sub

    ''' <summary>
    ''' Places a rectangular grid of dots whose row and column counts have a product as close as
    ''' possible to the dot count the density calls for, while keeping the counts near the cell's
    ''' aspect ratio. Dots sit at the centres of w / columns by h / rows sub-rectangles, so the
    ''' achieved density differs slightly from the requested one.
    ''' </summary>
    Private Sub GridDistribution(ByVal Density As Double, ByVal x0 As Double, ByVal y0 As Double, ByVal w As Double, ByVal h As Double, ByVal ShapeInfo As clsShapeInfo, ByVal OutMap As clsDotMap)
        Dim A As Double, Area As Double
        Dim MyApp As New Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase
        Dim i As Integer
        Dim Dot() As clsDot
        Dim TotalDotNum As Long, nRow As Integer, nCol As Integer
        Dim myX As Double, myY As Double
        Dim dx As Double, dy As Double
        Dim ActualRowCnt As Long, ActualColCnt As Long
        Dim DotDensity As Double
        Dim ActualTotalDotNum As Long
        Dim ix As Integer, iy As Integer, BestDiffDotNum As Long, BestRowID As Long, BestColID As Long

        If Abs(Density) <= 0.00000001 Then Return

        A = Abs(w * h)

        'Initialization
        Area = A * Density
        TotalDotNum = Area / clsShapeInfo.Area(ShapeInfo)
        ' Starts from rows = √(h·N / w) and columns = rows·w / h, both rounded to whole numbers: N
        ' = 50 in a 10 × 5 cell gives 5 rows and 10 columns.
        ActualRowCnt = Sqrt(Abs(h * TotalDotNum / w))
        ActualColCnt = Abs(ActualRowCnt * w / h)
        ' The search below tries ±1 on both counts and keeps the product closest to N; ix moves
        ' the rows and iy the columns. The best difference starts at N, so a candidate must beat
        ' placing nothing, and ties keep the first one found. For N = 20 in a 10 × 10 cell, the
        ' start is 4 × 4 = 16 and the search settles on 4 columns by 5 rows = 20.
        BestDiffDotNum = TotalDotNum
        BestColID = ActualColCnt : BestRowID = ActualRowCnt

        'Calculate row and column number
        For iy = -1 To 1
            MyApp.DoEvents()
            For ix = -1 To 1
                Dim DiffDotNum As Long
                DiffDotNum = Abs(TotalDotNum - (ActualColCnt + iy) * (ActualRowCnt + ix))
                If DiffDotNum < BestDiffDotNum Then
                    BestColID = ActualColCnt + iy
                    BestRowID = ActualRowCnt + ix
                    BestDiffDotNum = DiffDotNum
                End If
            Next
        Next

        ActualColCnt = BestColID : ActualRowCnt = BestRowID

        ' Signed pitches, so a negative w or h lays the grid from x0, y0 toward smaller
        ' coordinates. With 4 columns and 5 rows in a 10 × 10 cell, dx = 2.5 and dy = 2, and the
        ' first dot sits at (x0 + 1.25, y0 + 1).
        dx = w / ActualColCnt
        dy = h / ActualRowCnt

        ReDim Dot(ActualColCnt * ActualRowCnt - 1)
        i = 0

        For nCol = 1 To ActualColCnt
            For nRow = 1 To ActualRowCnt
                myX = x0 + (nCol - 0.5) * dx
                myY = y0 + (nRow - 0.5) * dy

                ReDim Preserve Dot(i)
                Dot(i) = New clsDot
                Dot(i).X = myX : Dot(i).Y = myY
                Dot(i).ShapeInfo = ShapeInfo

                i += 1
            Next
        Next
        OutMap.ResetDotMaps(Dot)
    End Sub

    ''' <summary>
    ''' Same rounded grid as the overload above, followed by a secondary size change so the real
    ''' coverage matches the requested density despite the rounding.
    ''' </summary>
    Private Sub GridDistribution(ByVal Density As Double, ByVal x0 As Double, ByVal y0 As Double, ByVal w As Double, ByVal h As Double, ByVal ShapeInfo As clsShapeInfo, ByVal OutMap As clsDotMap, ByVal SecondaryVariableType As Integer, ByVal SVHiValue As Double, ByVal SVLoValue As Double)
        Dim A As Double, Area As Double
        Dim i As Integer
        Dim Dot() As clsDot
        Dim TotalDotNum As Long, nRow As Integer, nCol As Integer
        Dim myX As Double, myY As Double
        Dim dx As Double, dy As Double
        Dim ActualRowCnt As Long, ActualColCnt As Long, ActualDotNum As Double
        Dim BestDiffDotNum As Long, BestRowID As Long, BestColID As Long
        Dim DotDensity As Single    'This real dot density may be slightly different from the input density due to integer nature fo row and column numbers 
        Dim SecondaryVariable As Double
        Dim ix As Integer, iy As Integer

        If Abs(Density) <= 0.00000001 Then Return

        Dim MyApp As New Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

        A = Abs(w * h)

        'Initialization
        Area = A * Density
        TotalDotNum = Area / clsShapeInfo.Area(ShapeInfo)
        ActualRowCnt = Sqrt(Abs(h * TotalDotNum / w))
        ActualColCnt = Abs(ActualRowCnt * w / h)
        BestDiffDotNum = TotalDotNum
        BestColID = ActualColCnt : BestRowID = ActualRowCnt

        'Calculate row and column number
        For iy = -1 To 1
            For ix = -1 To 1
                Dim DiffDotNum As Long
                DiffDotNum = Abs(TotalDotNum - (ActualColCnt + iy) * (ActualRowCnt + ix))
                If DiffDotNum < BestDiffDotNum Then
                    BestColID = ActualColCnt + iy
                    BestRowID = ActualRowCnt + ix
                    BestDiffDotNum = DiffDotNum
                End If
            Next
        Next
        ActualColCnt = BestColID : ActualRowCnt = BestRowID

        'Actual Density
        ActualDotNum = ActualRowCnt * ActualColCnt * clsShapeInfo.Area(ShapeInfo) / A
        ' ActualDotNum is the coverage the grid achieves (count × dot area / cell area), and
        ' DotDensity is its ratio to the request. Achieving 0.22 for a requested 0.2 gives 1.1,
        ' and dividing the dot area by 1.1 below brings the total back to the request.
        DotDensity = ActualDotNum / Density

        'Calculate second variable
        Select Case SecondaryVariableType
            Case 0   'Height
                ' Height uses SVHiValue and SVLoValue; radius takes only the target area. Any
                ' other SecondaryVariableType leaves the dots' sizes untouched below.
                SecondaryVariable = ShapeInfo.HeightWithSpecifiedArea((ShapeInfo.Area / DotDensity), SVHiValue, SVLoValue)
            Case 1   'Radius
                SecondaryVariable = ShapeInfo.RadiusWithSpecifiedArea(ShapeInfo.Area / DotDensity)
        End Select

        dx = w / ActualColCnt
        dy = h / ActualRowCnt

        ReDim Dot(ActualColCnt * ActualRowCnt - 1)
        i = 0

        For nCol = 1 To ActualColCnt
            MyApp.DoEvents()
            For nRow = 1 To ActualRowCnt
                myX = x0 + (nCol - 0.5) * dx
                myY = y0 + (nRow - 0.5) * dy

                ReDim Preserve Dot(i)
                Dot(i) = New clsDot
                Dot(i).X = myX : Dot(i).Y = myY
                Dot(i).ShapeInfo = ShapeInfo
                Select Case SecondaryVariableType
                    Case 0
                        Dot(i).ShapeInfo.Height = SecondaryVariable
                    Case 1
                        Dot(i).ShapeInfo.Radius = SecondaryVariable
                End Select
                i += 1
            Next
        Next
        OutMap.ResetDotMaps(Dot)
    End Sub

    ''' <summary>
    ''' Places dots on a grid whose column widths and row heights come from BumpX and BumpY in
    ''' order. A dot is centred in its pitch interval, at the running sum minus half the current
    ''' pitch. A run stops once its sum is more than the cell size plus one dot radius from the
    ''' corner: BumpX {2, 2, 2} with w 5 and radius 0.5 has sums 2, 4, 6, so dots sit at x0 + 1 and
    ''' x0 + 3 only.
    ''' </summary>
    Private Sub GridDistribution(ByVal BumpX() As Double, ByVal BumpY() As Double, ByVal x0 As Double, ByVal y0 As Double, ByVal w As Double, ByVal h As Double, ByVal ShapeInfo As clsShapeInfo, ByVal OutMap As clsDotMap)
        Dim i As Integer, j As Integer
        Dim MyApp As New Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase
        Dim Dot(0) As clsDot, DotID As Integer
        Dim myX As Double, myY As Double

        DotID = 0
        myX = x0
        myY = y0

        For j = 0 To UBound(BumpY)
            myY += BumpY(j)
            If Abs(myY - y0) > Abs(h) + ShapeInfo.Radius Then Exit For
            myX = x0
            MyApp.DoEvents()
            For i = 0 To UBound(BumpX)
                myX += BumpX(i)
                If Abs(myX - x0) > Abs(w) + ShapeInfo.Radius Then
                    ' Setting the loop variable to its upper bound ends this row's column loop
                    ' after the current pass, so no later pitches are summed.
                    i = UBound(BumpX)
                Else
                    ReDim Preserve Dot(DotID)
                    Dot(DotID) = New clsDot
                    Dot(DotID).X = myX - BumpX(i) / 2 : Dot(DotID).Y = myY - BumpY(j) / 2
                    Dot(DotID).ShapeInfo = ShapeInfo
                    DotID += 1
                End If
            Next
        Next
        OutMap.ResetDotMaps(Dot)
    End Sub

    ''' <summary>
    ''' Builds the same rounded grid as GridDistribution, then moves a dot up to half a pitch along
    ''' x by a sine of its y, and then up to half a pitch along y by a sine of its new x. This turns
    ''' straight rows and columns into wavy ones.
    ''' </summary>
    Private Sub GridSinDistribution(ByVal Density As Double, ByVal x0 As Double, ByVal y0 As Double, ByVal w As Double, ByVal h As Double, ByVal ShapeInfo As clsShapeInfo, ByVal OutMap As clsDotMap)
        Dim A As Double, Area As Double
        Dim i As Integer
        Dim Dot() As clsDot
        Dim TotalDotNum As Long, nRow As Integer, nCol As Integer
        Dim myX As Double, myY As Double
        Dim dx As Double, dy As Double
        Dim ActualRowCnt As Long, ActualColCnt As Long
        Dim DotDensity As Double
        Dim ActualTotalDotNum As Long
        Dim ix As Integer, iy As Integer, BestDiffDotNum As Long, BestRowID As Long, BestColID As Long

        If Abs(Density) <= 0.00000001 Then Return

        Dim MyApp As New Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

        A = Abs(w * h)

        'Initialization
        Area = A * Density
        TotalDotNum = Area / clsShapeInfo.Area(ShapeInfo)
        ActualRowCnt = Sqrt(Abs(h * TotalDotNum / w))
        ActualColCnt = Abs(ActualRowCnt * w / h)
        BestDiffDotNum = TotalDotNum
        BestColID = ActualColCnt : BestRowID = ActualRowCnt

        'Calculate row and column number
        For iy = -1 To 1
            For ix = -1 To 1
                Dim DiffDotNum As Long
                DiffDotNum = Abs(TotalDotNum - (ActualColCnt + iy) * (ActualRowCnt + ix))
                If DiffDotNum < BestDiffDotNum Then
                    BestColID = ActualColCnt + iy
                    BestRowID = ActualRowCnt + ix
                    BestDiffDotNum = DiffDotNum
                End If
            Next
        Next

        ActualColCnt = BestColID : ActualRowCnt = BestRowID

        dx = w / ActualColCnt
        dy = h / ActualRowCnt

        ReDim Dot(ActualColCnt * ActualRowCnt - 1)
        i = 0

        For nCol = 1 To ActualColCnt
            MyApp.DoEvents()
            For nRow = 1 To ActualRowCnt
                myX = x0 + (nCol - 0.5) * dx
                myY = y0 + (nRow - 0.5) * dy

                ' The x shift must come first because the y shift reads the already shifted x. The
                ' sine arguments divide the dot's absolute coordinates, not its offset from x0,
                ' y0, by the cell size.
                myX += dx * 0.5 * Sin(Abs(myY / h) * 1.4 * PI)
                myY += dy * 0.5 * Sin(Abs(myX / w) * 1.6 * PI)

                ReDim Preserve Dot(i)
                Dot(i) = New clsDot
                Dot(i).X = myX : Dot(i).Y = myY
                Dot(i).ShapeInfo = ShapeInfo

                i += 1
            Next
        Next
        OutMap.ResetDotMaps(Dot)
    End Sub

    ''' <summary>
    ''' StaggerGrid layout. Finds the smallest rows × columns grid, grown one row or column at a
    ''' time toward the cell's aspect ratio, that holds at least N dots. It then randomly drops one
    ''' dot from some columns so the expected total is N, and shifts alternate columns a quarter row
    ''' interval up or down.
    ''' </summary>
    Private Sub HexDist(ByVal Den As Double, ByVal X0 As Double, ByVal Y0 As Double, _
                      ByVal W As Double, ByVal H As Double, ByVal ShapeInfo As clsShapeInfo, ByVal OutMap As clsDotMap)
        Dim Area As Double, A() As Boolean
        Dim AvgDensity As Double, i As Integer
        Dim Dot() As clsDot, DotNum As Integer, Intv As Double, x As Double, y As Double
        Dim ColNum As Integer, ColID As Integer, RowID As Integer, RowNum As Integer, nRow As Integer
        Dim yInterval As Double, myX As Double, myY As Double
        Dim TotalDotNum As Integer, RowRatio As Single, ColRatio As Single, RowWidth As Double
        Dim BestRow As Integer, BestCol As Integer, r As System.Random

        If Abs(Den) <= 0.00000001 Then Return

        Dim MyApp As New Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

        Area = Abs(W * H)
        ' Integer assignment rounds, and a count of 0 returns without touching OutMap.
        TotalDotNum = Area * Den / clsShapeInfo.Area(ShapeInfo)
        If TotalDotNum = 0 Then Return

        'Calculate the optimized number of rows and number of columns
        BestCol = 1 : BestRow = 1
        RowRatio = BestCol / BestRow
        ColRatio = Abs(W / H)
        ' Grows whichever dimension keeps columns / rows nearest |W / H|. For a square cell and N
        ' = 7 the sequence is 1 × 1, then 2 rows, 2 columns, 3 rows and 3 columns, stopping at 3 ×
        ' 3 = 9.
        Do Until BestRow * BestCol >= TotalDotNum
            If RowRatio >= ColRatio Then
                BestRow = BestRow + 1
            Else
                BestCol = BestCol + 1
            End If
            RowRatio = BestCol / BestRow
        Loop
        ReDim A(BestCol - 1)
        ' DotNum temporarily holds the surplus (9 − 7 = 2 above). Each column loses one row with
        ' probability surplus / columns = 2 / 3, so the expected number removed equals the
        ' surplus, but the actual total varies between calls.
        DotNum = BestCol * BestRow - TotalDotNum

        'Randomly insert a column holen according the the average hole density  
        For i = 0 To UBound(A)
            A(i) = False
        Next
        ' A new System.Random with its default seed, separate from mRand.
        r = New System.Random
        AvgDensity = DotNum / BestCol
        For i = 0 To UBound(A)
            If r.NextDouble <= AvgDensity Then A(i) = True
        Next

        'Insert holes
        ReDim Dot(0)
        DotNum = 0
        RowWidth = W / BestCol
        For ColID = 1 To BestCol
            myX = (ColID - 0.5) * RowWidth
            RowNum = BestRow
            If A(ColID - 1) Then RowNum = RowNum - 1
            ' A shortened column spreads its rows over the full height, so its interval is larger:
            ' H 10 gives 3.33 with 3 rows and 5 with 2.
            yInterval = H / RowNum
            MyApp.DoEvents()
            For nRow = 1 To RowNum
                ' (ColID Mod 2) × 2 − 1 is +1 for odd columns and −1 for even ones, so
                ' neighbouring columns sit half an interval apart. Positions are relative to the
                ' cell corner and carry the signs of W and H.
                myY = 1 * ((ColID Mod 2) * 2 - 1) * yInterval / 4 + (nRow - 0.5) * yInterval

                ReDim Preserve Dot(DotNum)
                Dot(DotNum) = New clsDot
                Dot(DotNum).X = X0 + myX : Dot(DotNum).Y = Y0 + myY
                Dot(DotNum).ShapeInfo = ShapeInfo
                DotNum = DotNum + 1
            Next
        Next
        OutMap.ResetDotMaps(Dot)
    End Sub

    ''' <summary>
    ''' Hexagonal lattice with columns 0.75·dx apart and alternate columns shifted half a row, so a
    ''' dot owns a 0.75·dx by dy area. Dimr solves 0.75·Dimr² = dot area / density, and dx and dy
    ''' are then adjusted so a whole number of pitches fits the cell. Only dots that pass
    ''' IsFullyInsideBox are kept.
    ''' </summary>
    Private Sub HexDistribution(ByVal Density As Double, ByVal x0 As Double, ByVal y0 As Double, ByVal w As Double, ByVal h As Double, ByVal ShiftX As Double, ByVal ShiftY As Double, ByVal ShapeInfo As clsShapeInfo, ByVal OutMap As clsDotMap)
        Dim A As Double, Area As Double
        Dim TotalDotNum As Integer, nRow As Integer, nCol As Integer
        Dim myX As Double, myY As Double, dx As Double, dy As Double
        Dim xcnt As Integer, ycnt As Integer, RowShift As Integer
        Dim stopflag As Boolean, MyDot As clsDot, Dot() As clsDot, i As Integer
        Dim Dimr As Double


        If Abs(Density) <= 0.00000001 Then Return

        Dim MyApp As New Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

        Area = clsShapeInfo.Area(ShapeInfo) / Density
        Dimr = Sqrt(Area * 4 / (3))
        ' Example: dot area 3 at density 0.25 gives 12 per dot and Dimr 4. With w 24 and h 20,
        ' xcnt = 4, dx = 24 / 4 / 1.5 = 4, ycnt = 5 and dy = 4, so columns are 3 apart and rows 4
        ' apart: 12 per dot.
        xcnt = Fix((Abs(w) - ShiftX) / (Dimr * 1.5))
        dx = (Sign(w) * (Abs(w) - ShiftX) / xcnt) / 1.5
        ycnt = Fix((Abs(h) - ShiftY) / Dimr)
        dy = Sign(h) * ((Abs(h) - ShiftY) / ycnt)

        nCol = 1 : nRow = 1 : TotalDotNum = 0 : stopflag = False
        MyDot = New clsDot
        ReDim Dot(0) : Dot(0) = New clsDot
        MyDot.ShapeInfo = ShapeInfo
        Do While Not stopflag
            MyApp.DoEvents()
            ' Odd column k sits at 0.5·dx + 1.5·dx·(k − 1)/2 and even column k at 1.5·dx·k/2 −
            ' 0.25·dx, giving centres at 0.5, 1.25, 2 and 2.75 times dx. Even columns put row n at
            ' n·dy, and odd columns at (n − 0.5)·dy.
            If (nCol Mod 2) = 0 Then
                RowShift = (nCol / 2)
                myX = ShiftX + x0 + RowShift * dx + (RowShift - 1) * dx / 2 + dx / 4
                myY = ShiftY + y0 + nRow * dy
            Else
                RowShift = ((nCol - 1) / 2)
                myX = ShiftX + x0 + RowShift * dx + RowShift * dx / 2 + dx / 2
                myY = ShiftY + y0 + nRow * dy - dy / 2
            End If
            MyDot.X = myX : MyDot.Y = myY

            ' A column is walked row by row until a dot fails the box test. A failure starts the
            ' next column, unless x has passed the cell width plus half a pitch, which ends the
            ' layout.
            If MyDot.IsFullyInsideBox(x0, y0, x0 + w, y0 + h) Then
                ReDim Preserve Dot(TotalDotNum) : Dot(TotalDotNum) = New clsDot
                Dot(TotalDotNum).X = myX : Dot(TotalDotNum).Y = myY
                Dot(TotalDotNum).ShapeInfo = ShapeInfo
                TotalDotNum = TotalDotNum + 1
                nRow += 1
            Else
                If Abs(myX - x0) >= Abs((w + dx / 2)) Then
                    stopflag = True
                Else
                    nRow = 1 : nCol += 1
                End If
            End If
        Loop
        OutMap.ResetDotMaps(Dot)
    End Sub

    ''' <summary>
    ''' Same lattice as the overload above, but it keeps dots accepted by IsPartiallyInsideBox, so
    ''' dots straddling the edges are included. It then resets the dots' height or radius so that
    ''' count × adjusted area matches the requested coverage, in the same way as GridDistribution's
    ''' secondary overload.
    ''' </summary>
    Private Sub HexDistribution(ByVal Density As Double, ByVal x0 As Double, ByVal y0 As Double, ByVal w As Double, ByVal h As Double, ByVal ShiftX As Double, ByVal ShiftY As Double, ByVal ShapeInfo As clsShapeInfo, _
                                ByVal OutMap As clsDotMap, ByVal SecondaryVariableType As Integer, ByVal SVHiValue As Double, ByVal SVLoValue As Double)
        Dim A As Double, Area As Double
        Dim TotalDotNum As Integer, nRow As Integer, nCol As Integer
        Dim myX As Double, myY As Double, dx As Double, dy As Double
        Dim xcnt As Integer, ycnt As Integer, RowShift As Integer
        Dim stopflag As Boolean, MyDot As clsDot, Dot() As clsDot, i As Integer
        Dim Dimr As Double, SecondaryVariable As Double
        Dim ActualDotNum As Double, DotDensity As Single

        If Abs(Density) <= 0.00000001 Then Return

        Dim MyApp As New Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

        Area = clsShapeInfo.Area(ShapeInfo) / Density

        'Initialization
        Dimr = Sqrt(Area * 4 / (3))
        xcnt = Fix((Abs(w) - ShiftX) / (Dimr * 1.5))
        dx = (Sign(w) * (Abs(w) - ShiftX) / xcnt) / 1.5
        ycnt = Fix((Abs(h) - ShiftY) / Dimr)
        dy = Sign(h) * ((Abs(h) - ShiftY) / ycnt)

        nCol = 1 : nRow = 1 : TotalDotNum = 0 : stopflag = False
        MyDot = New clsDot
        ReDim Dot(0) : Dot(0) = New clsDot
        MyDot.ShapeInfo = ShapeInfo
        Do While Not stopflag
            MyApp.DoEvents()
            If (nCol Mod 2) = 0 Then
                RowShift = (nCol / 2)
                myX = ShiftX + x0 + RowShift * dx + (RowShift - 1) * dx / 2 + dx / 4
                myY = ShiftY + y0 + nRow * dy
            Else
                RowShift = ((nCol - 1) / 2)
                myX = ShiftX + x0 + RowShift * dx + RowShift * dx / 2 + dx / 2
                myY = ShiftY + y0 + nRow * dy - dy / 2
            End If
            MyDot.X = myX : MyDot.Y = myY

            If MyDot.IsPartiallyInsideBox(x0, y0, x0 + w, y0 + h) Then
                ReDim Preserve Dot(TotalDotNum) : Dot(TotalDotNum) = New clsDot
                Dot(TotalDotNum).X = myX : Dot(TotalDotNum).Y = myY
                Dot(TotalDotNum).ShapeInfo = ShapeInfo
                TotalDotNum = TotalDotNum + 1
                nRow += 1
            Else
                If Abs(myX - x0) >= Abs((w + dx / 2)) Then
                    stopflag = True
                Else
                    nRow = 1 : nCol += 1
                End If
            End If
        Loop

        'Actual Density
        Area = Abs(w * h)
        ' Coverage achieved by the kept dots against |w·h|. DotDensity is its ratio to the request
        ' and is used below exactly as in the grid version.
        ActualDotNum = Dot.Length * clsShapeInfo.Area(ShapeInfo) / Area
        DotDensity = ActualDotNum / Density

        'Calculate second variable
        Select Case SecondaryVariableType
            Case 0   'Height
                SecondaryVariable = ShapeInfo.HeightWithSpecifiedArea((ShapeInfo.Area / DotDensity), SVHiValue, SVLoValue)
            Case 1   'Radius
                SecondaryVariable = ShapeInfo.RadiusWithSpecifiedArea((ShapeInfo.Area / DotDensity))
        End Select

        For i = 0 To UBound(Dot)
            Select Case SecondaryVariableType
                Case 0
                    Dot(i).Height = SecondaryVariable
                Case 1
                    Dot(i).Radius = SecondaryVariable
            End Select
        Next
        OutMap.ResetDotMaps(Dot)
    End Sub

    ''' <summary>
    ''' Places one dot per pair of BumpX and BumpY entries with no box test: BumpX of 3 entries and
    ''' BumpY of 4 give 12 dots. Column i sits in the middle of its x pitch. Even-indexed columns
    ''' put rows in the middle of their y pitch, and odd-indexed columns put them at the pitch end,
    ''' half a pitch further along.
    ''' </summary>
    Private Sub HexDistribution(ByVal BumpX() As Double, ByVal BumpY() As Double, ByVal X0 As Double, ByVal Y0 As Double, _
                                ByVal w As Double, ByVal h As Double, ByVal ShapeInfo As clsShapeInfo, ByRef OutMap As clsDotMap)
        Dim i As Integer, j As Integer
        Dim MyApp As New Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase
        Dim nRow As Integer, nCol As Integer, RowShift As Integer
        Dim stopflag As Boolean, MyDot As clsDot, Dot() As clsDot, DotID As Integer
        Dim myX As Double, myY As Double

        nCol = 1 : nRow = 1 : DotID = 0 : stopflag = False
        MyDot = New clsDot : ReDim Dot(0)
        Dot(0) = New clsDot : MyDot.ShapeInfo = ShapeInfo

        myX = X0
        myY = Y0

        For i = 0 To UBound(BumpX)
            myX += BumpX(i)
            myY = Y0
            MyApp.DoEvents()
            For j = 0 To UBound(BumpY)
                myY += BumpY(j)
                MyDot.X = myX - BumpX(i) / 2
                If (i Mod 2) = 0 Then
                    MyDot.Y = myY - BumpY(j) / 2
                Else
                    MyDot.Y = myY
                End If
                ReDim Preserve Dot(DotID) : Dot(DotID) = New clsDot
                Dot(DotID).X = MyDot.X : Dot(DotID).Y = MyDot.Y
                Dot(DotID).ShapeInfo = ShapeInfo
                DotID = DotID + 1
            Next
        Next
        OutMap.ResetDotMaps(Dot)
    End Sub

    ''' <summary>
    ''' Returns the horizontal dot pitch a density implies. For Grid it is w / columns from the
    ''' initial rounded estimate, without the ±1 search GridDistribution performs: a 10 × 10 cell at
    ''' density 0.2 with dot area 1 gives N 20, 4 rows, 4 columns and 2.5. For Hexagon it is Dimr
    ''' from the hexagonal relation. Zero density returns cellheight, and other types fall through
    ''' and return 0.
    ''' </summary>
    Public Function CalculatePixelWidth(ByVal DistributionType As clsDensityMap.DistributionTypes, ByVal densityvalue As Double, ByVal cellwidth As Double, ByVal cellheight As Double, ByVal ShapeInfo As clsShapeInfo) As Double
        Select Case DistributionType
            Case clsDensityMap.DistributionTypes.Grid
                If Abs(densityvalue) <= 0.00000001 Then Return cellheight

                Dim Area As Double, TotalArea As Double
                Dim TotalDotNum As Long, ActualRowCnt As Long, ActualColCnt As Long
                Dim dx As Double
                Dim DiffDotNum As Long, BestDiffDotNum As Long, BestRowID As Long, BestColID As Long


                Area = cellwidth * cellheight
                TotalArea = Area * densityvalue
                TotalDotNum = TotalArea / clsShapeInfo.Area(ShapeInfo)

                ActualRowCnt = Sqrt(cellheight * TotalDotNum / cellwidth)
                ActualColCnt = ActualRowCnt * cellwidth / cellheight
                dx = cellwidth / ActualColCnt
                Return dx
            Case clsDensityMap.DistributionTypes.Hexagon
                Dim Area As Double
                Dim Dimr As Double

                If Abs(densityvalue) <= 0.00000001 Then Return cellheight

                Area = clsShapeInfo.Area(ShapeInfo) / densityvalue
                Dimr = Sqrt(Area * 4 / (3))
                Return Dimr
            Case Else
        End Select
    End Function

    ''' <summary>
    ''' Rebuilds one cell so dot density changes smoothly toward its neighbours. DenArr is a 3 × 3
    ''' block of densities indexed (x, y), with this cell at (1, 1). One dot of side DimR goes at
    ''' the cell centre, and arms of dots along ±x and ±y grow toward the neighbour densities. The
    ''' four quadrants between the arms are filled by FillDotInSubCell_1 to _4, and XSign and Ysign
    ''' give the direction from X0, Y0 into the cell.
    ''' </summary>
    Public Sub GenerateSingleCellPatternByAdvancedCentralExpansionAlgo(ByVal XID As Integer, ByVal YID As Integer, ByVal DenArr(,) As Double, ByVal CellWidth As Double, ByVal CellHeight As Double, _
                                         ByVal X0 As Double, ByVal Y0 As Double, ByVal DistributionType As clsDensityMap.DistributionTypes, ByVal ShapeInfo As clsShapeInfo, ByVal XSign As Integer, ByVal Ysign As Integer)
        Dim DotMapList() As clsDot, DotMapList_1() As clsDot, DotMapList_2() As clsDot
        Dim DotMapList_3() As clsDot, DotMapList_4() As clsDot
        Dim dx As Double, dy As Double, dxNeg As Double, dyNeg As Double, cx As Double, cy As Double
        Dim BestNx As Integer, BestNy As Integer

        If XID < 0 Or XID > UBound(mDotPattern, 1) Then Return
        If YID < 0 Or YID > UBound(mDotPattern, 2) Then Return
        If mDeleted Then Return

        ' The cell is emptied first. If any of the four arm expansions has no solution, the nested
        ' Ifs stop and the cell stays empty.
        mDotPattern(XID, YID) = New clsDotMap

        Dim CellArea As Double = ShapeInfo.Area()
        ' DimR is the side of the square one dot owns at the centre density: dot area 2 at density
        ' 0.5 gives DimR = 2.
        Dim DimR As Double = Sqrt(CellArea / DenArr(1, 1))
        ' cx, cy is the corner of the centre square, half a DimR before the cell centre, so a
        ' single dot of width DimR lands exactly at X0 + XSign·CellWidth/2.
        cx = X0 + XSign * (CellWidth / 2 - DimR / 2)
        cy = Y0 + Ysign * (CellHeight / 2 - DimR / 2)
        FillInDotXdir(cx, cy, DimR, DimR, 1, 0, XSign, Ysign, DotMapList, ShapeInfo, DimR) 'Expand the space from the center towards (+/-1,0) direction
        ' Width a dot of height DimR needs at the +x neighbour's density. The arm widths form an
        ' arithmetic series from DimR to this value, covering half the cell plus half the centre
        ' square. With DimR 2, LastDimX 4 and CellWidth 10: n = 2·6 / (2 + 4) = 2 and dx = 2, and
        ' the one remaining dot of width 4 fills the 4 units from the centre square to the edge.
        Dim LastDimX As Double = CellArea / DenArr(2, 1) / DimR
        If SolveExpansionEquation(DimR, LastDimX, (CellWidth + DimR) / 2, BestNx, dx) Then
            cx = X0 + XSign * (CellWidth / 2 + DimR / 2)
            cy = Y0 + Ysign * (CellHeight / 2 - DimR / 2)
            FillInDotXdir(cx, cy, DimR, DimR + dx, BestNx - 1, dx, XSign, Ysign, DotMapList, ShapeInfo, (CellWidth - DimR) / 2)
            LastDimX = CellArea / DenArr(0, 1) / DimR
            If SolveExpansionEquation(DimR, LastDimX, (CellWidth + DimR) / 2, BestNx, dxNeg) Then
                cx = X0
                cy = Y0 + Ysign * (CellHeight / 2 - DimR / 2)
                ' The −x arm starts at the cell edge X0 with the neighbour-sized dot and a
                ' negative step, so widths shrink toward the centre square.
                FillInDotXdir(cx, cy, DimR, LastDimX, BestNx - 1, -dxNeg, XSign, Ysign, DotMapList, ShapeInfo, (CellWidth - DimR) / 2)

                Dim LastDimY As Double = CellArea / DenArr(1, 2) / DimR
                If SolveExpansionEquation(DimR, LastDimY, (CellHeight + DimR) / 2, BestNy, dy) Then
                    cx = X0 + XSign * (CellWidth / 2 - DimR / 2)
                    cy = Y0 + Ysign * (CellHeight / 2 + DimR / 2)
                    FillInDotYdir(cx, cy, DimR, DimR + dy, BestNy - 1, dy, XSign, Ysign, DotMapList, ShapeInfo, (CellHeight - DimR) / 2)
                    LastDimY = CellArea / DenArr(1, 0) / DimR
                    If SolveExpansionEquation(DimR, LastDimY, (CellHeight + DimR) / 2, BestNy, dyNeg) Then
                        cx = X0 + XSign * (CellWidth / 2 - DimR / 2)
                        cy = Y0
                        FillInDotYdir(cx, cy, DimR, LastDimY, BestNy - 1, -dyNeg, XSign, Ysign, DotMapList, ShapeInfo, (CellHeight - DimR) / 2)

                        ' The arm dots are passed to ResetDotMaps first, and the quadrant lists
                        ' are appended after. The overlap checks inside a quadrant routine see
                        ' only that quadrant's own list.
                        mDotPattern(XID, YID).ResetDotMaps(DotMapList)

                        'Calculate Quadrant 1
                        cx = X0 + XSign * (CellWidth / 2 + DimR / 2)
                        cy = Y0
                        ' Quadrant 1 lies on the +x side toward Y0. Its first pitches continue the
                        ' arms it touches: DimR + dx along x and DimR + dyNeg along y.
                        FillDotInSubCell_1(cx, cy, (CellWidth - DimR) / 2, (CellHeight - DimR) / 2, DimR + dx, DimR + dyNeg, ShapeInfo, CellWidth, CellHeight, DenArr, DotMapList_1, XSign, Ysign)
                        mDotPattern(XID, YID).AppendDotMaps(DotMapList_1)

                        'Calculate Quadrant 2
                        cx = X0
                        cy = Y0
                        FillDotInSubCell_2(cx, cy, (CellWidth - DimR) / 2, (CellHeight - DimR) / 2, DimR + dxNeg, DimR + dyNeg, ShapeInfo, CellWidth, CellHeight, DenArr, DotMapList_2, XSign, Ysign)
                        mDotPattern(XID, YID).AppendDotMaps(DotMapList_2)

                        'Calculate Quadrant 3
                        cx = X0
                        cy = Y0 + Ysign * (CellHeight + DimR) / 2
                        FillDotInSubCell_3(cx, cy, (CellWidth - DimR) / 2, (CellHeight - DimR) / 2, DimR + dxNeg, DimR + dy, ShapeInfo, CellWidth, CellHeight, DenArr, DotMapList_3, XSign, Ysign)
                        mDotPattern(XID, YID).AppendDotMaps(DotMapList_3)

                        'Calculate Quadrant 4
                        cx = X0 + XSign * (CellWidth + DimR) / 2
                        cy = Y0 + Ysign * (CellHeight + DimR) / 2
                        FillDotInSubCell_4(cx, cy, (CellWidth - DimR) / 2, (CellHeight - DimR) / 2, DimR + dx, DimR + dy, ShapeInfo, CellWidth, CellHeight, DenArr, DotMapList_4, XSign, Ysign)
                        mDotPattern(XID, YID).AppendDotMaps(DotMapList_4)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Density at the quadrant's far x edge, interpolated linearly between the side neighbour
    ''' (ShiftY 0, level with the cell centre) and the corner neighbour (ShiftY half the cell
    ''' height). Quadrant 1 with Den(2,1) 0.2, Den(2,0) 0.4, CellHeight 10 and ShiftY 2.5 gives 0.2
    ''' + 0.2 / 5 × 2.5 = 0.3. A quadrant outside 1 to 4 returns 0.
    ''' </summary>
    Private Function DestinationDensityX(ByVal Quadrant As Integer, ByVal Den As Double(,), ByVal ShiftY As Double, ByVal CellHeight As Double) As Double
        Select Case Quadrant
            Case 1
                Return (Den(2, 0) - Den(2, 1)) / (CellHeight / 2) * ShiftY + Den(2, 1)
            Case 2
                Return (Den(0, 0) - Den(0, 1)) / (CellHeight / 2) * ShiftY + Den(0, 1)
            Case 3
                Return (Den(0, 2) - Den(0, 1)) / (CellHeight / 2) * ShiftY + Den(0, 1)
            Case 4
                Return (Den(2, 2) - Den(2, 1)) / (CellHeight / 2) * ShiftY + Den(2, 1)
        End Select
    End Function

    ''' <summary>
    ''' Same interpolation along the far y edge, from the y neighbour Den(1,0) or Den(1,2) at ShiftX
    ''' 0 to the corner at half the cell width.
    ''' </summary>
    Private Function DestinationDensityY(ByVal Quadrant As Integer, ByVal Den As Double(,), ByVal ShiftX As Double, ByVal CellWidth As Double) As Double
        Select Case Quadrant
            Case 1
                Return (Den(2, 0) - Den(1, 0)) / (CellWidth / 2) * ShiftX + Den(1, 0)
            Case 2
                Return (Den(0, 0) - Den(1, 0)) / (CellWidth / 2) * ShiftX + Den(1, 0)
            Case 3
                Return (Den(0, 2) - Den(1, 2)) / (CellWidth / 2) * ShiftX + Den(1, 2)
            Case 4
                Return (Den(2, 2) - Den(1, 2)) / (CellWidth / 2) * ShiftX + Den(1, 2)
        End Select
    End Function

    ''' <summary>
    ''' Treats X1 … Xn as an arithmetic series whose sum should equal TotalLength: n = 2·TotalLength
    ''' / (X1 + Xn), rounded to an Integer, and dx is the common step. It fails when fewer than two
    ''' terms fit or dx is NaN. Because n is rounded, the sum only approximates TotalLength; X1 2,
    ''' Xn 4 and length 7 give n 2 and a sum of 6, which the fill routines rescale.
    ''' </summary>
    Private Function SolveExpansionEquation(ByVal X1 As Double, ByVal Xn As Double, ByVal TotalLength As Double, ByRef n As Integer, ByRef dx As Double) As Boolean
        'Returns true if there is solution

        n = 2 * TotalLength / (X1 + Xn)
        ' Computed before the n check, so n = 1 divides by zero here in Double arithmetic but is
        ' rejected just after.
        dx = (Xn - X1) / (n - 1)

        If n <= 1 Then Return False
        If Double.IsNaN(dx) Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Places n dots in a row whose widths are X1, X1 + dx, … scaled by a common factor so they sum
    ''' exactly to TotalLength. A dot is centred in its width and sits H / 2 from StartY. A
    ''' candidate within two radii of a dot already in dotlist is skipped. dotlist is grown in place
    ''' and may start as Nothing.
    ''' </summary>
    Private Sub FillInDotXdir(ByVal StartX As Double, ByVal StartY As Double, ByVal H As Double, ByVal X1 As Double, ByVal n As Integer, ByVal dx As Double, ByVal Xsign As Integer, ByVal Ysign As Integer, ByRef dotlist() As clsDot, ByVal shapeinfo As clsShapeInfo, ByVal TotalLength As Double)
        Dim TotalX As Double, i As Integer
        Dim PrevDotX As Double, CurrentDotX As Double, x As Double, y As Double
        Dim tempDot As clsDot

        ' Series sum before scaling; ex stretches it to TotalLength. Widths 4 and 6 (sum 10) over
        ' a length of 12 become 4.8 and 7.2.
        TotalX = (2 * X1 + (n - 1) * dx) * n / 2
        Dim ex As Double = TotalLength / TotalX

        TotalX = 0
        For i = 1 To n
            CurrentDotX = (X1 + (i - 1) * dx) * ex
            TotalX += CurrentDotX
            ' Centre of the current dot: the running sum minus half its width, measured from
            ' StartX in the XSign direction.
            x = StartX + Xsign * (TotalX - CurrentDotX / 2)
            y = StartY + Ysign * H / 2

            If dotlist Is Nothing Then
                ReDim dotlist(0) : dotlist(0) = New clsDot
                dotlist(0).ShapeInfo = shapeinfo
                dotlist(0).X = x : dotlist(0).Y = y
            Else
                tempDot = New clsDot
                tempDot.ShapeInfo = shapeinfo
                tempDot.X = x : tempDot.Y = y

                ' An overlapping candidate is dropped, so fewer than n dots may be added.
                If IsOverlapped(tempDot, dotlist) Then Continue For

                ReDim Preserve dotlist(UBound(dotlist) + 1)
                dotlist(UBound(dotlist)) = tempDot
            End If
        Next
    End Sub

    ''' <summary>
    ''' Column counterpart of FillInDotXdir: widths run along y and the dots are centred W / 2
    ''' across.
    ''' </summary>
    Private Sub FillInDotYdir(ByVal StartX As Double, ByVal StartY As Double, ByVal W As Double, ByVal Y1 As Double, ByVal n As Integer, ByVal dy As Double, ByVal Xsign As Integer, ByVal Ysign As Integer, ByRef dotlist() As clsDot, ByVal shapeinfo As clsShapeInfo, ByVal TotalLength As Double)
        Dim TotalY As Double, i As Integer
        Dim PrevDotY As Double, CurrentDotY As Double, x As Double, y As Double
        Dim tempDot As clsDot

        ' Returns without placing anything when the first height exceeds twice the available
        ' length.
        If Y1 > 2 * TotalLength Then Exit Sub

        TotalY = (2 * Y1 + (n - 1) * dy) * n / 2
        Dim ey As Double = TotalLength / TotalY

        TotalY = 0
        For i = 1 To n
            CurrentDotY = (Y1 + (i - 1) * dy) * ey
            TotalY += CurrentDotY
            x = StartX + Xsign * W / 2
            y = StartY + Ysign * (TotalY - CurrentDotY / 2)

            If dotlist Is Nothing Then
                ReDim dotlist(0) : dotlist(0) = New clsDot
                dotlist(0).ShapeInfo = shapeinfo
                dotlist(0).X = x : dotlist(0).Y = y
            Else
                tempDot = New clsDot
                tempDot.ShapeInfo = shapeinfo
                tempDot.X = x : tempDot.Y = y

                If IsOverlapped(tempDot, dotlist) Then Continue For

                ReDim Preserve dotlist(UBound(dotlist) + 1)
                dotlist(UBound(dotlist)) = tempDot
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills quadrant 1 ring by ring outward from the corner next to the cell centre. A pass places
    ''' the ring's corner dot when it still fits, then a row of growing widths toward the far x
    ''' edge, then a column of sizes running from the outer Y0 edge back toward the centre. It then
    ''' advances the offsets by the current pitches. A direction is marked exhausted once its series
    ''' has no solution or the next pitch no longer fits, and the loop ends when both directions
    ''' are.
    ''' </summary>
    Private Sub FillDotInSubCell_1(ByVal LeftTopX As Double, ByVal LeftTopY As Double, ByVal SubCellW As Double, ByVal SubCellH As Double, _
                                   ByVal x1 As Double, ByVal y1 As Double, ByVal ShapeInfo As clsShapeInfo, ByVal CellWidth As Double, ByVal CellHeight As Double, ByVal DenMap As Double(,), _
                                   ByRef DotList() As clsDot, ByVal XSign As Integer, ByVal Ysign As Integer)
        Dim Finish As Boolean = False
        Dim TotalOffsetX As Double, TotalOffsetY As Double
        Dim X2 As Double, Y2 As Double, dx As Double, dy As Double
        Dim nx As Integer, ny As Integer
        Dim xExhauseFlag As Boolean, yExhauseFlag As Boolean
        Dim TotalDotSpanX As Double = -1, TotalDotSpanY As Double = -1

        ' When both first pitches are larger than the quadrant, nothing fits and the loop never
        ' runs.
        If x1 > SubCellW And y1 > SubCellH Then Finish = True

        Do Until Finish
            'Fill in Row
            If SubCellW - TotalOffsetX >= x1 And SubCellH - TotalOffsetY >= y1 Then
                ' A single dot of exactly x1 by y1, the corner of the current ring.
                FillInDotXdir(LeftTopX + XSign * TotalOffsetX, LeftTopY + Ysign * (SubCellH - TotalOffsetY - y1), y1, x1, 1, 0, XSign, Ysign, DotList, ShapeInfo, x1)
            End If
            ' ShiftY evaluates to DimR/2 + TotalOffsetY + y1/2, the distance from the cell's
            ' centre line to the middle of this row, because SubCellH is (CellHeight − DimR)/2.
            X2 = DestinationDensityX(1, DenMap, CellHeight / 2 - SubCellH + TotalOffsetY + y1 / 2, CellHeight)
            ' The target width at the far edge is what a dot of height y1 needs there: dot area /
            ' density / y1.
            If SolveExpansionEquation(x1, ShapeInfo.Area / X2 / y1, SubCellW - TotalOffsetX, nx, dx) Then
                FillInDotXdir(LeftTopX + XSign * (TotalOffsetX + x1), LeftTopY + Ysign * (SubCellH - TotalOffsetY - y1), y1, x1 + dx, nx - 1, dx, XSign, Ysign, DotList, ShapeInfo, SubCellW - TotalOffsetX - x1)
            Else
                xExhauseFlag = True
            End If

            'Fill in Column
            Y2 = DestinationDensityY(1, DenMap, CellWidth / 2 - SubCellW + TotalOffsetX + x1 / 2, CellWidth)
            ' Y2 is the density at the far y edge for this column's position. The column starts at
            ' that edge with the matching height, and its negative step shrinks the heights toward
            ' the ring corner.
            If SolveExpansionEquation(y1, ShapeInfo.Area / x1 / Y2, SubCellH - TotalOffsetY, ny, dy) Then
                FillInDotYdir(LeftTopX + XSign * TotalOffsetX, LeftTopY, x1, ShapeInfo.Area / x1 / Y2, ny - 1, -dy, XSign, Ysign, DotList, ShapeInfo, SubCellH - TotalOffsetY - y1)
            Else
                yExhauseFlag = True
            End If

            ' Only a direction that is still active advances: its offset moves past the strip just
            ' placed, and its pitch grows by the series step so the next ring continues the
            ' gradient.
            If xExhauseFlag = False Then TotalOffsetX += x1 : x1 += dx
            If yExhauseFlag = False Then TotalOffsetY += y1 : y1 += dy

            ' Exhaustion is never cleared once set, and an exhausted direction keeps its last
            ' offset and pitch.
            If x1 > SubCellW - TotalOffsetX Then xExhauseFlag = True
            If y1 > SubCellH - TotalOffsetY Then yExhauseFlag = True
            If xExhauseFlag And yExhauseFlag Then Finish = True
        Loop
    End Sub

    ''' <summary>
    ''' Quadrant 2, on the −x side toward Y0, follows the same ring loop. The corner dot sits at the
    ''' inner corner, the row starts at the outer edge X0 with the far-edge width, and the column
    ''' runs from Y0 back toward the centre.
    ''' </summary>
    Private Sub FillDotInSubCell_2(ByVal LeftTopX As Double, ByVal LeftTopY As Double, ByVal SubCellW As Double, ByVal SubCellH As Double, _
                                   ByVal x1 As Double, ByVal y1 As Double, ByVal ShapeInfo As clsShapeInfo, ByVal CellWidth As Double, ByVal CellHeight As Double, ByVal DenMap As Double(,), _
                                   ByRef DotList() As clsDot, ByVal XSign As Integer, ByVal Ysign As Integer)
        Dim Finish As Boolean = False
        Dim TotalOffsetX As Double, TotalOffsetY As Double
        Dim X2 As Double, Y2 As Double, dx As Double, dy As Double
        Dim nx As Integer, ny As Integer
        Dim xExhauseFlag As Boolean, yExhauseFlag As Boolean
        Dim TotalDotSpanX As Double = -1, TotalDotSpanY As Double = -1

        If x1 > SubCellW And y1 > SubCellH Then Finish = True

        Do Until Finish
            'Fill in Row
            If SubCellW - TotalOffsetX >= x1 And SubCellH - TotalOffsetY >= y1 Then
                FillInDotXdir(LeftTopX + XSign * (SubCellW - TotalOffsetX - x1), LeftTopY + Ysign * (SubCellH - TotalOffsetY - y1), y1, x1, 1, 0, XSign, Ysign, DotList, ShapeInfo, x1)
            End If
            X2 = DestinationDensityX(2, DenMap, CellHeight / 2 - SubCellH + TotalOffsetY + y1 / 2, CellHeight)
            If SolveExpansionEquation(x1, ShapeInfo.Area / X2 / y1, SubCellW - TotalOffsetX, nx, dx) Then
                FillInDotXdir(LeftTopX, LeftTopY + Ysign * (SubCellH - TotalOffsetY - y1), y1, ShapeInfo.Area / X2 / y1, nx - 1, dx, XSign, Ysign, DotList, ShapeInfo, SubCellW - TotalOffsetX - x1)
            Else
                xExhauseFlag = True
            End If

            'Fill in Column
            Y2 = DestinationDensityY(2, DenMap, CellWidth / 2 - SubCellW + TotalOffsetX + x1 / 2, CellWidth)
            If SolveExpansionEquation(y1, ShapeInfo.Area / x1 / Y2, SubCellH - TotalOffsetY, ny, dy) Then
                FillInDotYdir(LeftTopX + XSign * (SubCellW - TotalOffsetX - x1), LeftTopY, x1, ShapeInfo.Area / x1 / Y2, ny - 1, -dy, XSign, Ysign, DotList, ShapeInfo, SubCellH - TotalOffsetY - y1)
            Else
                yExhauseFlag = True
            End If

            If xExhauseFlag = False Then TotalOffsetX += x1 : x1 += dx
            If yExhauseFlag = False Then TotalOffsetY += y1 : y1 += dy

            If x1 > SubCellW - TotalOffsetX Then xExhauseFlag = True
            If y1 > SubCellH - TotalOffsetY Then yExhauseFlag = True
            If xExhauseFlag And yExhauseFlag Then Finish = True
        Loop
    End Sub

    ''' <summary>
    ''' Quadrant 3, on the −x side away from Y0, starts its rings at the inner y edge LeftTopY. The
    ''' row starts at the outer edge X0 with the far-edge width, and the column grows outward from
    ''' the ring corner with height y1 + dy.
    ''' </summary>
    Private Sub FillDotInSubCell_3(ByVal LeftTopX As Double, ByVal LeftTopY As Double, ByVal SubCellW As Double, ByVal SubCellH As Double, _
                                   ByVal x1 As Double, ByVal y1 As Double, ByVal ShapeInfo As clsShapeInfo, ByVal CellWidth As Double, ByVal CellHeight As Double, ByVal DenMap As Double(,), _
                                   ByRef DotList() As clsDot, ByVal XSign As Integer, ByVal Ysign As Integer)
        Dim Finish As Boolean = False
        Dim TotalOffsetX As Double, TotalOffsetY As Double
        Dim X2 As Double, Y2 As Double, dx As Double, dy As Double
        Dim nx As Integer, ny As Integer
        Dim xExhauseFlag As Boolean, yExhauseFlag As Boolean
        Dim TotalDotSpanX As Double = -1, TotalDotSpanY As Double = -1

        If x1 > SubCellW And y1 > SubCellH Then Finish = True

        Do Until Finish
            'Fill in Row
            If SubCellW - TotalOffsetX >= x1 And SubCellH - TotalOffsetY >= y1 Then
                FillInDotXdir(LeftTopX + XSign * (SubCellW - TotalOffsetX - x1), LeftTopY + Ysign * TotalOffsetY, y1, x1, 1, 0, XSign, Ysign, DotList, ShapeInfo, x1)
            End If
            X2 = DestinationDensityX(3, DenMap, CellHeight / 2 - SubCellH + TotalOffsetY + y1 / 2, CellHeight)
            If SolveExpansionEquation(x1, ShapeInfo.Area / X2 / y1, SubCellW - TotalOffsetX, nx, dx) Then
                FillInDotXdir(LeftTopX, LeftTopY + Ysign * TotalOffsetY, y1, ShapeInfo.Area / X2 / y1, nx - 1, dx, XSign, Ysign, DotList, ShapeInfo, SubCellW - TotalOffsetX - x1)
            Else
                xExhauseFlag = True
            End If

            'Fill in Column
            Y2 = DestinationDensityY(3, DenMap, CellWidth / 2 - SubCellW + TotalOffsetX + x1 / 2, CellWidth)
            If SolveExpansionEquation(y1, ShapeInfo.Area / x1 / Y2, SubCellH - TotalOffsetY, ny, dy) Then
                FillInDotYdir(LeftTopX + XSign * (SubCellW - TotalOffsetX - x1), LeftTopY + Ysign * (TotalOffsetY + y1), x1, y1 + dy, ny - 1, dy, XSign, Ysign, DotList, ShapeInfo, SubCellH - TotalOffsetY - y1)
            Else
                yExhauseFlag = True
            End If

            If xExhauseFlag = False Then TotalOffsetX += x1 : x1 += dx
            If yExhauseFlag = False Then TotalOffsetY += y1 : y1 += dy

            If x1 > SubCellW - TotalOffsetX Then xExhauseFlag = True
            If y1 > SubCellH - TotalOffsetY Then yExhauseFlag = True
            If xExhauseFlag And yExhauseFlag Then Finish = True
        Loop
    End Sub

    ''' <summary>
    ''' Quadrant 4, on the +x side away from Y0, has both runs growing outward from the inner
    ''' corner. The row starts at x1 + dx and the column at y1 + dy, each stepping toward the far
    ''' edges.
    ''' </summary>
    Private Sub FillDotInSubCell_4(ByVal LeftTopX As Double, ByVal LeftTopY As Double, ByVal SubCellW As Double, ByVal SubCellH As Double, _
                                   ByVal x1 As Double, ByVal y1 As Double, ByVal ShapeInfo As clsShapeInfo, ByVal CellWidth As Double, ByVal CellHeight As Double, ByVal DenMap As Double(,), _
                                   ByRef DotList() As clsDot, ByVal XSign As Integer, ByVal Ysign As Integer)
        Dim Finish As Boolean = False
        Dim TotalOffsetX As Double, TotalOffsetY As Double
        Dim X2 As Double, Y2 As Double, dx As Double, dy As Double
        Dim nx As Integer, ny As Integer
        Dim xExhauseFlag As Boolean, yExhauseFlag As Boolean
        Dim TotalDotSpanX As Double = -1, TotalDotSpanY As Double = -1

        If x1 > SubCellW And y1 > SubCellH Then Finish = True

        Do Until Finish
            'Fill in Row
            If SubCellW - TotalOffsetX >= x1 And SubCellH - TotalOffsetY >= y1 Then
                FillInDotXdir(LeftTopX + XSign * TotalOffsetX, LeftTopY + Ysign * TotalOffsetY, y1, x1, 1, 0, XSign, Ysign, DotList, ShapeInfo, x1)
            End If
            X2 = DestinationDensityX(4, DenMap, CellHeight / 2 - SubCellH + TotalOffsetY + y1 / 2, CellHeight)
            If SolveExpansionEquation(x1, ShapeInfo.Area / X2 / y1, SubCellW - TotalOffsetX, nx, dx) Then
                FillInDotXdir(LeftTopX + XSign * (TotalOffsetX + x1), LeftTopY + Ysign * TotalOffsetY, y1, x1 + dx, nx - 1, dx, XSign, Ysign, DotList, ShapeInfo, SubCellW - TotalOffsetX - x1)
            Else
                xExhauseFlag = True
            End If

            'Fill in Column
            Y2 = DestinationDensityY(4, DenMap, CellWidth / 2 - SubCellW + TotalOffsetX + x1 / 2, CellWidth)
            If SolveExpansionEquation(y1, ShapeInfo.Area / x1 / Y2, SubCellH - TotalOffsetY, ny, dy) Then
                FillInDotYdir(LeftTopX + XSign * TotalOffsetX, LeftTopY + Ysign * (TotalOffsetY + y1), x1, y1 + dy, ny - 1, dy, XSign, Ysign, DotList, ShapeInfo, SubCellH - TotalOffsetY - y1)
            Else
                yExhauseFlag = True
            End If

            If xExhauseFlag = False Then TotalOffsetX += x1 : x1 += dx
            If yExhauseFlag = False Then TotalOffsetY += y1 : y1 += dy

            If x1 > SubCellW - TotalOffsetX Then xExhauseFlag = True
            If y1 > SubCellH - TotalOffsetY Then yExhauseFlag = True
            If xExhauseFlag And yExhauseFlag Then Finish = True
        Loop
    End Sub

    ''' <summary>
    ''' Counts two dots as overlapping when their centres are closer than twice the candidate's
    ''' radius, so both are taken to have the candidate's size. dotlist must hold at least one
    ''' element; both callers reach this only after the list exists.
    ''' </summary>
    Private Function IsOverlapped(ByVal Dot As clsDot, ByVal dotlist() As clsDot) As Boolean
        Dim i As Integer, DotDistance As Double

        For i = 0 To UBound(dotlist)
            DotDistance = Sqrt((Dot.X - dotlist(i).X) ^ 2 + (Dot.Y - dotlist(i).Y) ^ 2)
            If DotDistance < Dot.Radius * 2 Then Return True
        Next
        Return False
    End Function
#End Region

#Region " Only used for Pattern Customization "
    ''' <summary>
    ''' Per-cell work order for the thread pool: the cell indices, the density map and the sorting
    ''' settings passed on to GenerateSingleCellByDensity.
    ''' </summary>
    <Serializable()> Private Class MTData 'Multi-thread data class
        Public XID As Integer
        Public YID As Integer
        Public DensityMap As clsDensityMap
        Public DotSorting As Boolean
        Public GroupingR As Double

        ''' <summary>
        ''' Copies the job through binary serialization, which also copies the referenced density
        ''' map, so that map's type must be serializable for this to work.
        ''' </summary>
        Public Function Clone() As MTData
            Dim BinFormat As New BinaryFormatter
            Dim MemStream As New MemoryStream

            BinFormat.Serialize(MemStream, Me)
            MemStream.Position = 0

            Return BinFormat.Deserialize(MemStream)
        End Function

    End Class
    ''' <summary>
    ''' Appends one dot to cell (XID, YID), growing the array when needed and creating the cell map
    ''' if it is Nothing. When the array grows, existing maps are moved into it by reference, not
    ''' cloned.
    ''' </summary>
    Public Sub AddDotinCell(ByVal XID As Integer, ByVal YID As Integer, ByVal Dot As clsDot)
        If mDotPattern Is Nothing Then
            ReDim mDotPattern(XID, YID)
        Else
            ' ReDim Preserve can change only the last dimension, so growing the first dimension
            ' copies the maps into a new array by hand. Both dimensions can grow in one call:
            ' bounds (2, 2) with XID 4 and YID 5 end at (4, 5).
            If XID > UBound(mDotPattern, 1) Then
                Dim temp(XID, UBound(mDotPattern, 2)) As clsDotMap
                For j = 0 To UBound(mDotPattern, 2)
                    For i = 0 To UBound(mDotPattern, 1)
                        If mDotPattern(i, j) IsNot Nothing Then temp(i, j) = mDotPattern(i, j)
                    Next
                Next
                mDotPattern = temp
            End If
            ' The second dimension is the last one, so ReDim Preserve can extend it in place.
            If YID > UBound(mDotPattern, 2) Then
                ReDim Preserve mDotPattern(UBound(mDotPattern, 1), YID)
            End If
        End If

        If mDotPattern(XID, YID) Is Nothing Then mDotPattern(XID, YID) = New clsDotMap
        mDotPattern(XID, YID).AppendDot(Dot)
    End Sub

    ''' <summary>
    ''' Leaves mDotPattern Nothing. DimX, DimY, GetDotMap and the single-cell rebuilds need a
    ''' generator, AddDotinCell or the dimensioned constructor to allocate it first.
    ''' </summary>
    Public Sub New()
        mRand = New Random(My.Computer.Clock.TickCount)
    End Sub

    ''' <summary>
    ''' Runs after deserialization. The seed comes from the tick count, so instances created or
    ''' deserialized within the same tick draw identical random sequences.
    ''' </summary>
    <System.Runtime.Serialization.OnDeserialized()> Private Sub RenewRandom(ByVal context As System.Runtime.Serialization.StreamingContext)
        mRand = New Random(My.Computer.Clock.TickCount)
    End Sub

    ''' <summary>
    ''' Xdim and Ydim are upper bounds: New(2, 3) allocates 3 × 4 cells, all Nothing until they are
    ''' generated or added.
    ''' </summary>
    Public Sub New(ByVal Xdim As Integer, ByVal Ydim As Integer)
        mRand = New Random(My.Computer.Clock.TickCount)

        ReDim mDotPattern(Xdim, Ydim)
        mDeleted = False
        mCurrentX = 0
        mCurrentY = 0
    End Sub

    ''' <summary>
    ''' Resizes the dots already in a cell, keeping their positions, so that count × dot area equals
    ''' cell area × density. The radius comes from the first dot's ShapeInfo and is written to every
    ''' dot. The array from GetAllDots is never written back, so the method relies on it holding the
    ''' map's own dot objects. Density and size arrive as Single, narrowed from the caller's Double.
    ''' </summary>
    Private Sub ModifyDotPatternRbyDensity(ByVal denvalue As Single, ByRef OriginDotMap As clsDotMap, ByVal CellWidth As Single, ByVal CellHeight As Single)
        If OriginDotMap Is Nothing Then Exit Sub

        Dim TotalArea As Double, InitialRadius As Double, targetDotRadius As Double
        Dim TotalDotNum As Long, i As Integer
        Dim CellArea As Double
        Dim Dot() As clsDot
        Dim targetDotArea As Double

        TotalDotNum = OriginDotMap.GetTotalDotNum
        If TotalDotNum = 0 Then Exit Sub

        Dot = OriginDotMap.GetAllDots

        CellArea = Abs(CellWidth * CellHeight)
        TotalArea = CellArea * denvalue
        ' Area per dot: a 10 × 10 cell at density 0.3 with 50 dots gives 0.6.
        targetDotArea = TotalArea / TotalDotNum
        targetDotRadius = Dot(0).ShapeInfo.RadiusWithSpecifiedArea(targetDotArea)

        'Modify the dot size
        For i = 0 To UBound(Dot)
            Dot(i).Radius = targetDotRadius
        Next
    End Sub

    ''' <summary>
    ''' Height counterpart of ModifyDotPatternRbyDensity. A cell whose first dot is a ThinCone is
    ''' left unchanged.
    ''' </summary>
    Private Sub ModifyDotPatternHbyDensity(ByVal denvalue As Single, ByRef OriginDotMap As clsDotMap, ByVal CellWidth As Single, ByVal CellHeight As Single)
        If OriginDotMap Is Nothing Then Exit Sub

        Dim TotalArea As Double, InitialRadius As Double, targetDotHeight As Double
        Dim TotalDotNum As Long, i As Integer
        Dim CellArea As Double
        Dim Dot() As clsDot
        Dim targetDotArea As Double

        TotalDotNum = OriginDotMap.GetTotalDotNum
        If TotalDotNum = 0 Then Exit Sub

        Dot = OriginDotMap.GetAllDots
        ' Judged by the first dot only, so the cell is taken to hold a single shape type.
        If Dot(0).ShapeInfo.ShapeType = clsShapeInfo.ShapeTypes.ThinCone Then Exit Sub

        CellArea = Abs(CellWidth * CellHeight)
        TotalArea = CellArea * denvalue
        targetDotArea = TotalArea / TotalDotNum
        targetDotHeight = Dot(0).ShapeInfo.HeightWithSpecifiedArea(targetDotArea)

        'Modify the dot size
        For i = 0 To UBound(Dot)
            Dot(i).Height = targetDotHeight
        Next
    End Sub

    ''' <summary>
    ''' Sets radius and height together. ThinCone cells are left unchanged, as in the height
    ''' version.
    ''' </summary>
    Private Sub ModifyDotPatternRHbyDensity(ByVal denvalue As Single, ByRef OriginDotMap As clsDotMap, ByVal CellWidth As Single, ByVal CellHeight As Single)
        If OriginDotMap Is Nothing Then Exit Sub

        Dim TotalArea As Double, InitialRadius As Double, targetDotHeight As Double
        Dim TotalDotNum As Long, i As Integer
        Dim CellArea As Double
        Dim Dot() As clsDot
        Dim targetDotArea As Double
        Dim targetDotRadius As Double

        TotalDotNum = OriginDotMap.GetTotalDotNum
        If TotalDotNum = 0 Then Exit Sub

        Dot = OriginDotMap.GetAllDots
        If Dot(0).ShapeInfo.ShapeType = clsShapeInfo.ShapeTypes.ThinCone Then Exit Sub

        CellArea = Abs(CellWidth * CellHeight)
        TotalArea = CellArea * denvalue
        targetDotArea = TotalArea / TotalDotNum
        ' The radius of a circle with the target area is used for both radius and height: 0.6 per
        ' dot gives √(0.6/π) ≈ 0.437.
        targetDotRadius = Sqrt(targetDotArea / PI)

        'Modify the dot size
        For i = 0 To UBound(Dot)
            Dot(i).Radius = targetDotRadius
            Dot(i).Height = targetDotRadius
        Next
    End Sub
#End Region

End Class
