' Loads a gridded map of irradiance, true-colour RGB or CIE chromaticity values, either from a
' text export or from in-memory arrays, and places it on a plane in 3D space using its four
' corners. It then computes statistics over polygonal regions and errors against target profiles.
' Each constructor fills the corner array, the unit axes mVx and mVy, the cell sizes dx and dy and
' the plane equation, and every later call relies on these. StartCal projects 3D points onto the
' plane as relative X/Y coordinates and StartCalRelPolygon dispatches on the loaded map type. The
' area calculators rasterise the polygon into a bitmap mask to pick the cells inside it and leave
' their results in fields read through the properties. For profile comparison, AddTargetProfiles
' collects profiles, CompareMode and CompareFactor choose the scaling, and ProfilesCompare sums
' the CompareOne errors into ErrValue.
Option Explicit On

Imports System.Windows.Forms

<Serializable()> Partial Public Class clsMapcalculate
    ''' <summary>
    ''' Corners and sides of one grid cell; GetCoveringAreaRatioOfSingleCell picks one cell corner
    ''' or a pair of corners from it. The four corner names come first, then the four side names.
    ''' </summary>
    Public Enum FourQuadrant
        UpLeft
        UpRight
        DownLeft
        DownRight
        Up
        Down
        Left
        Right
    End Enum
    ''' <summary>
    ''' Kind of data held. The file constructor sets it from the header and from later keyword
    ''' lines, and the array constructors fix it to IrradianceMap or TrueColor. The calculations and
    ''' point accessors branch on it.
    ''' </summary>
    Public Enum MapTypes
        None = 0
        IrradianceMap = 1
        TrueColor = 2
        CIExy = 3
        CIEuv = 4
    End Enum

    ''////Map information
    ''Map width
    Private screenWidthY As Double
    ''Map height
    Private screenLengthX As Double
    ''Grid size
    Private mGridSize As Int32
    ''Max. illuminance value
    Private mMaxIll As Double
    ''Min. illuminance value
    Private mMinIll As Double


    ''Current total flux
    Private mFiledTotalFlux As Double
    ''Current data accuracy
    Private mFiledDataSmoothed As Boolean = False

    ''Model information
    Private mSimulationModelPath As String
    ''Stores map count
    Private mMapCount As Int32
    ''Total number of rays
    Private mTotalRays As Int32

    ''Data cell width
    Private mDataCellWidth As Double
    ''' <summary>
    ''' Path of the export file read by the file constructor.
    ''' </summary>
    Private filePathInput As String

    ''Flux unit
    Private mFluxUnit As String

    ''Map type
    Private mLoadedMapType As MapTypes = MapTypes.None

    ''Data
    Private dataMatrix As Double(,)
    ''' <summary>
    ''' Colour grids indexed (column, row). The constructors and the ColorData setter keep the R, G
    ''' and B arrays equal to the components of mColor.
    ''' </summary>
    Private mRValue As Int32(,)
    Private mGValue As Int32(,)
    Private mBValue As Int32(,)
    Private mColor As System.Drawing.Color(,)
    ''' <summary>
    ''' Chromaticity grids indexed (column, row). The x/y pair is filled for CIExy maps and the u/v
    ''' pair for CIEuv maps.
    ''' </summary>
    Private mCIEx As Single(,)
    Private mCIEy As Single(,)
    Private mCIEu As Single(,)
    Private mCIEv As Single(,)

    ''Temporary data source 
    Private tmpdataMatrix As Double(,)
    ''' <summary>
    ''' Working grid left by the latest area calculation: the cell size after subdivision by the
    ''' resolution, and the grid's dimensions. Every constructor resets them to the source grid at
    ''' resolution 1.
    ''' </summary>
    Private tmpDx As Double
    Private tmpDy As Double
    Private tmpGridSizeX As Int32
    Private tmpGridSizeY As Int32 ''Unit is different between creatimage and DataMatrix
    ''' <summary>
    ''' Top-left corner in 3D, copied from mapCornerPos(0). The profile code measures profile X and
    ''' Y from it.
    ''' </summary>
    Private LT As MathTool.struVector
    ''' <summary>
    ''' Offset of the working grid's origin along the unit axes, built from the clamped bounding-box
    ''' minima of the last irradiance polygon.
    ''' </summary>
    Private tmpLT As MathTool.struVector

    ''grid resolution
    Private dx As Double
    ''' <summary>
    ''' dx and dy are the width and height of one source cell: the map's edge lengths divided by
    ''' GridSize.
    ''' </summary>
    Private dy As Double
    ''' <summary>
    ''' Subdivision factor: each source cell becomes _resolution by _resolution working cells in the
    ''' area calculations.
    ''' </summary>
    Private _resolution As Int32

    ''array grid
    Private mygridSize As Int32

    ''Calculated information
    Private _min As Double
    Private _max As Double
    Private _Average As Double
    Private _TotalFlux As Double
    Private _Area As Double
    Private _RMS As Double

    ''Profile Comparison
    Private mapCornerPos(3) As MathTool.struVector
    ''' <summary>
    ''' Starts with one empty slot; mProfileNbr counts the profiles actually stored.
    ''' </summary>
    Private mProfile(0) As Profile
    Private mProfileNbr As Int32
    Private mProfileCompareMode As ProfileCompareModes
    Private mFactor As Double
    Private _ErrValue As Double

    ''Map plane equation paramters
    Private mVx As MathTool.struVector
    ''' <summary>
    ''' mVx and mVy are unit vectors from the top-left corner toward the top-right and bottom-left
    ''' corners. Points on the map satisfy Nx*x + Ny*y + Nz*z + D = 0.
    ''' </summary>
    Private mVy As MathTool.struVector
    Private mMapEqNx As Double
    Private mMapEqNy As Double
    Private mMapEqNz As Double
    Private mMapEqD As Double

    ''True color calculation result
    Private mTrueColorDominantColor As System.Drawing.Color
    Private mTrueColorAverageColor As System.Drawing.Color

    ''CIE xy calculation result
    Private mCIExyDominantColor As MathTool.struPoint
    Private mCIExyAverageColor As MathTool.struPoint

    ''CIE uv calculation result
    Private mCIEuvDominantColor As MathTool.struPoint
    Private mCIEuvAverageColor As MathTool.struPoint

    Private mNormalizationMode As Int32 = 0
    Private mEmittedFlux As Double = 0.0R
    ''' <summary>
    ''' Average value read from the header's min/max line, set only when the number parsed after
    ''' "release:" is at least 700.
    ''' </summary>
    Private mAve As Double = 0.0R

    ''' <summary>
    ''' Setting rounds the value with CInt and recomputes dx and dy from the corner distances
    ''' divided by GridSize, which gives the same cell sizes the constructors produce. The new
    ''' factor is applied by the next area calculation; for example, 3 splits each cell into 9
    ''' working cells.
    ''' </summary>
    Public Property Resolution() As Double
        Get
            Return _resolution
        End Get
        Set(ByVal Value As Double)
            _resolution = CInt(Value)
            dx = MathTool.struVector.Length(mapCornerPos(1) - mapCornerPos(0)) / GridSize
            dy = MathTool.struVector.Length(mapCornerPos(3) - mapCornerPos(0)) / GridSize
        End Set
    End Property
    Public ReadOnly Property AveragedTrueColor() As System.Drawing.Color
        Get
            ' Any other map type gives black.
            If mLoadedMapType = MapTypes.TrueColor Then Return mTrueColorAverageColor
            Return System.Drawing.Color.FromArgb(0, 0, 0)
        End Get
    End Property
    ''' <summary>
    ''' A map of any other type gives the point (0, 0).
    ''' </summary>
    Public ReadOnly Property AveragedCIExy() As MathTool.struPoint
        Get
            If mLoadedMapType = MapTypes.CIExy Then Return mCIExyAverageColor
            Dim tmpCIExy As New MathTool.struPoint(0.0R, 0.0R)
            Return tmpCIExy
        End Get
    End Property
    ''' <summary>
    ''' A map of any other type gives the point (0, 0).
    ''' </summary>
    Public ReadOnly Property AveragedCIEuv() As MathTool.struPoint
        Get
            If mLoadedMapType = MapTypes.CIEuv Then Return mCIEuvAverageColor
            Dim tmpCIEuv As New MathTool.struPoint(0.0R, 0.0R)
            Return tmpCIEuv
        End Get
    End Property
    Public ReadOnly Property MinValue() As Double
        Get
            Return _min
        End Get
    End Property
    Public ReadOnly Property MaxValue() As Double
        Get
            Return _max
        End Get
    End Property
    ''' <summary>
    ''' Sum of the scaled working-cell values inside the polygon, from the latest irradiance
    ''' calculation.
    ''' </summary>
    Public ReadOnly Property TotalFlux() As Double
        Get
            Return _TotalFlux
        End Get
    End Property
    ''' <summary>
    ''' Set by both the irradiance and the true-colour calculation: the count of working cells
    ''' inside the polygon times the working cell area.
    ''' </summary>
    Public ReadOnly Property Area() As Double
        Get
            Return _Area
        End Get
    End Property
    Public ReadOnly Property Average() As Double
        Get
            Return _Average
        End Get
    End Property
    Public ReadOnly Property RMS() As Double
        Get
            Return _RMS
        End Get
    End Property
    Public ReadOnly Property ErrValue() As Double
        Get
            Return _ErrValue
        End Get
    End Property
    ''' <summary>
    ''' Scale applied to every profile value in FixedScaling mode. ProfilesCompare turns 0 into 1
    ''' before comparing.
    ''' </summary>
    Public Property CompareFactor() As Double
        Get
            Return mFactor
        End Get
        Set(ByVal Value As Double)
            mFactor = Value
        End Set
    End Property
    Public Property CompareMode() As ProfileCompareModes
        Get
            Return mProfileCompareMode
        End Get
        Set(ByVal Value As ProfileCompareModes)
            mProfileCompareMode = Value
        End Set
    End Property
    Public ReadOnly Property LeftTopCorner() As MathTool.struVector
        Get
            Return mapCornerPos(0)
        End Get
    End Property
    Public ReadOnly Property TopRightCorner() As MathTool.struVector
        Get
            Return mapCornerPos(1)
        End Get
    End Property
    Public ReadOnly Property BottomLeftCorner() As MathTool.struVector
        Get
            Return mapCornerPos(3)
        End Get
    End Property
    ''' <summary>
    ''' Index 2 holds the bottom-right point, following the ordering of mapCornerPos.
    ''' </summary>
    Public ReadOnly Property BottomRightCorner() As MathTool.struVector
        Get
            Return mapCornerPos(2)
        End Get
    End Property
    ''' <summary>
    ''' Length of the top edge, from the top-left to the top-right corner.
    ''' </summary>
    Public ReadOnly Property MapWidth() As Double
        Get
            Return screenLengthX
        End Get
    End Property
    ''' <summary>
    ''' Length of the left edge, from the top-left to the bottom-left corner.
    ''' </summary>
    Public ReadOnly Property MapHeight() As Double
        Get
            Return screenWidthY
        End Get
    End Property
    ''' <summary>
    ''' Properties prefixed Filed report values read from the export header. For maps built from
    ''' arrays, only min, max, grid size and map count are filled in.
    ''' </summary>
    Public ReadOnly Property FiledTotalFlux() As Double
        Get
            Return mFiledTotalFlux
        End Get
    End Property
    Public ReadOnly Property FiledDataSmoothing() As Boolean
        Get
            Return mFiledDataSmoothed
        End Get
    End Property
    Public ReadOnly Property FiledMapCount() As Int32
        Get
            Return mMapCount
        End Get
    End Property
    Public ReadOnly Property ModelPath() As String
        Get
            Return mSimulationModelPath
        End Get
    End Property
    Public ReadOnly Property FiledTotalRays() As Int32
        Get
            Return mTotalRays
        End Get
    End Property
    Public ReadOnly Property FiledMaxValue() As Double
        Get
            Return mMaxIll
        End Get
    End Property
    Public ReadOnly Property FiledMinValue() As Double
        Get
            Return mMinIll
        End Get
    End Property
    Public ReadOnly Property GridSize() As Int32
        Get
            Return mGridSize
        End Get
    End Property
    Public ReadOnly Property DataCellWidth() As Double
        Get
            Return mDataCellWidth
        End Get
    End Property
    ''' <summary>
    ''' The getter returns the internal array, so writes through it change the map. The setter
    ''' stores a copy, so later changes to the caller's array do not.
    ''' </summary>
    Public Property MapData() As Double(,)
        Get
            Return dataMatrix
        End Get
        Set(ByVal Value As Double(,))
            dataMatrix = CType(Value.Clone, Double(,))
        End Set
    End Property
    Public Property RData() As Int32(,)
        Get
            Return mRValue
        End Get
        Set(ByVal Value As Int32(,))
            mRValue = CType(Value.Clone, Int32(,))
        End Set
    End Property
    Public Property GData() As Int32(,)
        Get
            Return mGValue
        End Get
        Set(ByVal Value As Int32(,))
            mGValue = CType(Value.Clone, Int32(,))
        End Set
    End Property
    Public Property BData() As Int32(,)
        Get
            Return mBValue
        End Get
        Set(ByVal Value As Int32(,))
            mBValue = CType(Value.Clone, Int32(,))
        End Set
    End Property
    Public Property CIEx() As Single(,)
        Get
            Return mCIEx
        End Get
        Set(ByVal Value As Single(,))
            mCIEx = CType(Value.Clone, Single(,))
        End Set
    End Property
    Public Property CIEy() As Single(,)
        Get
            Return mCIEy
        End Get
        Set(ByVal Value As Single(,))
            mCIEy = CType(Value.Clone, Single(,))
        End Set
    End Property
    Public Property CIEu() As Single(,)
        Get
            Return mCIEu
        End Get
        Set(ByVal Value As Single(,))
            mCIEu = CType(Value.Clone, Single(,))
        End Set
    End Property
    Public Property CIEv() As Single(,)
        Get
            Return mCIEv
        End Get
        Set(ByVal Value As Single(,))
            mCIEv = CType(Value.Clone, Single(,))
        End Set
    End Property
    ''' <summary>
    ''' Besides copying the colours, rebuilds the R, G and B arrays to the new array's bounds so
    ''' they stay in step with mColor.
    ''' </summary>
    Public Property ColorData() As System.Drawing.Color(,)
        Get
            Return mColor
        End Get
        Set(ByVal Value As System.Drawing.Color(,))
            mColor = CType(Value.Clone, System.Drawing.Color(,))
            ReDim mRValue(UBound(Value, 1), UBound(Value, 2))
            ReDim mGValue(UBound(Value, 1), UBound(Value, 2))
            ReDim mBValue(UBound(Value, 1), UBound(Value, 2))
            Dim i, j As Int32
            For i = 0 To UBound(mRValue, 1)
                For j = 0 To UBound(mRValue, 2)
                    mRValue(i, j) = Value(i, j).R
                    mGValue(i, j) = Value(i, j).G
                    mBValue(i, j) = Value(i, j).B
                Next j
            Next i
        End Set
    End Property
    Public ReadOnly Property FluxUnit() As String
        Get
            Return mFluxUnit
        End Get
    End Property
    Public ReadOnly Property MapType() As MapTypes
        Get
            Return mLoadedMapType
        End Get
    End Property

    ''' <summary>
    ''' Grows the array to mProfileNbr + 1 slots and stores a clone, so later changes to the
    ''' caller's profile do not affect the comparison. After ClearTargetProfiles, the ReDim Preserve
    ''' also shrinks the array back.
    ''' </summary>
    Public Sub AddTargetProfiles(ByVal newProfile As Profile)
        ReDim Preserve mProfile(mProfileNbr)
        mProfile(mProfileNbr) = newProfile.Clone()
        mProfileNbr += 1
    End Sub
    ''' <summary>
    ''' Resets the count only. The array keeps its length until the next add resizes it, and
    ''' ProfilesCompare ignores slots beyond the count.
    ''' </summary>
    Public Sub ClearTargetProfiles()
        mProfileNbr = 0
        mProfile(0) = Nothing
    End Sub

    ''' <summary>
    ''' Sums the CompareOne error of each stored profile into ErrValue; with no profiles the result
    ''' is 0. A factor of 0 is first replaced by 1, so FixedScaling never multiplies the profile by
    ''' zero.
    ''' </summary>
    Public Sub ProfilesCompare()
        If mFactor = 0 Then mFactor = 1.0#
        Dim tmpErr As Double = 0
        Dim i As Int32
        For i = 0 To mProfileNbr - 1
            tmpErr += CompareOne(mProfile(i))
        Next i
        _ErrValue = tmpErr
    End Sub

    ''' <summary>
    ''' Takes 3D polygon vertices and refuses the whole call if any vertex is off the map plane.
    ''' Each vertex is then converted to X/Y distances from the top-left corner along the unit axes
    ''' before delegating.
    ''' </summary>
    Public Sub StartCal(ByVal Pnts() As MathTool.struVector) 'Vector-based coordinates
        ''Checking whether points is on mapplane 
        Dim i As Int32
        For i = 0 To UBound(Pnts)
            If Not IsPntOnMap(Pnts(i)) Then
                Throw New Exception("Not on map plane")
            End If
        Next i

        Dim RelativePnts(UBound(Pnts)) As MathTool.struPoint
        Dim j As Int32
        For j = 0 To UBound(Pnts)
            Dim v0 As MathTool.struVector = Pnts(j) - mapCornerPos(0)
            ' The product of the offset with a unit axis, assigned to a Double, is the distance
            ' along that axis. For example, with mVx along +x and the top-left corner at x = -5, a
            ' point at x = -2 gets X = 3.
            Dim x As Double = v0 * mVx
            Dim y As Double = v0 * mVy
            RelativePnts(j).X = x
            RelativePnts(j).Y = y
        Next j

        StartCalRelPolygon(RelativePnts)

    End Sub
    ''' <summary>
    ''' Dispatches on the loaded map type; for MapTypes.None nothing runs and the result fields keep
    ''' their earlier values. Points are relative to the top-left corner, with X along the top edge
    ''' and Y along the left edge.
    ''' </summary>
    Public Sub StartCalRelPolygon(ByVal pts() As MathTool.struPoint)
        Select Case mLoadedMapType
            Case MapTypes.IrradianceMap
                Dim rect As New Drawing.RectangleF
                Dim point As New System.Drawing.PointF(pts(0).X, pts(0).Y)
                rect.Location = point
                rect.Width = pts(1).X - pts(0).X
                rect.Height = pts(3).Y - pts(1).Y
                CalculateIrradianceMapData(pts)
            Case MapTypes.TrueColor
                CalculateTrueColorMapData(pts)
            Case MapTypes.CIExy
                CalculateCIExyMapData(pts)
            Case MapTypes.CIEuv
                CalculateCIEuvMapData(pts)
        End Select

    End Sub

    ''' <summary>
    ''' Calculates over the whole map by passing its rectangle as the polygon, corners in the same
    ''' top-left, top-right, bottom-right, bottom-left order as mapCornerPos.
    ''' </summary>
    Public Sub StartCal()
        Dim pts(3) As MathTool.struPoint
        pts(0).SetVec(0.0R, 0.0R)
        pts(1).SetVec(screenLengthX, 0.0R)
        pts(2).SetVec(screenLengthX, screenWidthY)
        pts(3).SetVec(0.0R, screenWidthY)
        StartCalRelPolygon(pts)
    End Sub
    ''' <summary>
    ''' Computes area, total, min, max, mean and the RMS field over the cells inside the polygon. It
    ''' builds a working grid covering the polygon's bounding box at the current resolution and
    ''' draws the polygon as a red mask on a bitmap of the same size. It then aggregates only the
    ''' working cells whose mask pixel is red.
    ''' </summary>
    Private Sub CalculateIrradianceMapData(ByVal Pts() As MathTool.struPoint)
        Dim ix As Int32
        ' These four hold the bounding box: tmpMaxIllu the largest X, tmpMinIllu the largest Y,
        ' tmpMin the smallest X and tmpMax the smallest Y.
        Dim tmpMaxIllu As Double = -1.0E+20
        Dim tmpMinIllu As Double = -1.0E+20
        Dim tmpMin As Double = 1.0E+20
        Dim tmpMax As Double = 1.0E+20
        For ix = 0 To UBound(Pts)
            tmpMaxIllu = Math.Max(tmpMaxIllu, Pts(ix).X)
            tmpMinIllu = Math.Max(tmpMinIllu, Pts(ix).Y)
            tmpMin = Math.Min(tmpMin, Pts(ix).X)
            tmpMax = Math.Min(tmpMax, Pts(ix).Y)
        Next
        ' Clamping keeps the box on the map, so the cell indices below stay within the data grid.
        If tmpMin < 0 Then tmpMin = 0
        If tmpMaxIllu > screenLengthX Then tmpMaxIllu = screenLengthX
        If tmpMax < 0 Then tmpMax = 0
        If tmpMinIllu > screenWidthY Then tmpMinIllu = screenWidthY


        ' i1 and i3 are the first source column and row touched, and i2 and i4 are one past the
        ' last. Subtracting 0.0001 stops an edge lying exactly on a cell border from adding a
        ' cell: with dx = 1 and largest X = 5, i2 = Fix(4.9999) + 1 = 5, so columns 0 to 4 are
        ' used.
        Dim i1 As Int32 = Fix(tmpMin / (dx))
        Dim i2 As Int32 = Fix(((tmpMaxIllu - 0.0001) / dx)) + 1
        Dim i3 As Int32 = Fix((tmpMax) / (dy))
        Dim i4 As Int32 = Fix((tmpMinIllu - 0.0001) / dy) + 1

        ' With i1 = 0, i2 = 5 and resolution 2, the first dimension has 10 elements, indices 0 to
        ' 9.
        ReDim tmpdataMatrix(((i2 - i1) * _resolution) - 1, ((i4 - i3) * _resolution) - 1)

        Dim JJ As Int32
        Dim II As Int32
        Dim x0 As Int32
        Dim y0 As Int32

        For II = 0 To UBound(tmpdataMatrix, 1)
            For JJ = 0 To UBound(tmpdataMatrix, 2)
                ' Maps each working cell back to its source cell. The result is clamped to the
                ' last index, so the far edge cannot read past the data.
                x0 = i1 + Fix(II / _resolution)
                y0 = i3 + Fix(JJ / _resolution)

                If x0 > UBound(dataMatrix, 1) Then x0 = UBound(dataMatrix, 1)
                If y0 > UBound(dataMatrix, 2) Then y0 = UBound(dataMatrix, 2)

                ' The source value is scaled by the square of mDataCellWidth times 0.001 and
                ' divided by the square of the resolution, so the subcells of one source cell add
                ' up to its scaled value. With resolution 2, each subcell gets a quarter.
                tmpdataMatrix(II, JJ) = CDbl(dataMatrix(x0, y0) * ((mDataCellWidth * 0.001) ^ 2)) / _resolution ^ 2
            Next
        Next


        ' The Int64 lengths are narrowed to Int32 for the bitmap size, and tmpDx and tmpDy become
        ' the working cell size.
        tmpGridSizeX = tmpdataMatrix.GetLongLength(0)
        tmpGridSizeY = tmpdataMatrix.GetLongLength(1)
        tmpDx = dx / _resolution
        tmpDy = dy / _resolution
        tmpLT = (tmpMin * mVx + tmpMax * mVy)
        ' A new bitmap starts with every pixel zero, so after FillPolygon only pixels covered by
        ' the polygon have a red component of 255.
        Dim tmpBmp As Bitmap = New Bitmap(tmpGridSizeX, tmpGridSizeY)

        Dim tmpGraphic As Graphics = Graphics.FromImage(tmpBmp)
        Dim tmpPnts(UBound(Pts)) As System.Drawing.Point
        Dim i As Int32
        For i = 0 To UBound(Pts)
            ' Vertices are shifted by the box's smallest X and Y and divided by the working cell
            ' size to become pixel coordinates; Fix truncates toward zero.
            tmpPnts(i).X = Fix((Pts(i).X - tmpMin) / tmpDx)
            tmpPnts(i).Y = Fix((Pts(i).Y - tmpMax) / tmpDy)
        Next
        tmpGraphic.FillPolygon(Brushes.Red, tmpPnts)

        Dim rect As System.Drawing.Rectangle
        Dim bmpData As System.Drawing.Imaging.BitmapData
        Dim length As Int32

        rect = New System.Drawing.Rectangle(0, 0, tmpGridSizeX, tmpGridSizeY)
        ' Format32bppArgb stores four bytes per pixel in blue, green, red, alpha order. That is
        ' why the pixel offset below is col * 4 and the red byte sits at offset 2.
        bmpData = tmpBmp.LockBits(rect, Imaging.ImageLockMode.ReadWrite, Imaging.PixelFormat.Format32bppArgb)


        'Get the address of the first line
        Dim ptr As IntPtr = bmpData.Scan0
        'Declare an array to hold the bytes of the bitmap
        length = tmpGridSizeY * bmpData.Stride
        ' Copies the whole locked image, Stride bytes per row, so the bits can be unlocked before
        ' the scan.
        Dim rgbValues(length - 1) As Byte
        'copy RGB values into the array.
        System.Runtime.InteropServices.Marshal.Copy(ptr, rgbValues, 0, length)

        tmpBmp.UnlockBits(bmpData)


        Dim pixelRef As Int32


        Dim col As Int32
        Dim row As Int32 = 0 ' //  loop variables


        Dim tmpBuffer As Double = 0
        tmpMaxIllu = -1.0E+20

        tmpMinIllu = 1.0E+20
        Dim tmpSqrt As Double = 0
        Dim tmpTotalIllu As Double = 0
        Dim tmpTotalArea As Double = 0
        Dim tmpCount As Int32 = 0

        For row = 0 To tmpGridSizeY - 1
            For col = 0 To tmpGridSizeX - 1
                ' Stride can include padding at the end of each row, so rows are addressed by
                ' Stride rather than by width times 4.
                pixelRef = (col * 4) + (row * bmpData.Stride)

                If rgbValues(pixelRef + 2) = 255 Then
                    tmpCount += 1
                    ' The working grid is indexed (column, row) like the bitmap's (x, y), so the
                    ' mask and the data line up cell for cell.
                    tmpBuffer = tmpdataMatrix(col, row)
                    tmpSqrt += tmpBuffer * tmpBuffer
                    tmpMinIllu = Math.Min(tmpMinIllu, tmpBuffer)
                    tmpMaxIllu = Math.Max(tmpMaxIllu, tmpBuffer)
                    tmpTotalIllu += tmpBuffer
                    tmpTotalArea += tmpDx * tmpDy
                End If
            Next
        Next

        _Area = tmpTotalArea
        _TotalFlux = tmpTotalIllu
        _min = tmpMinIllu
        _max = tmpMaxIllu

        ' With no cell inside the polygon, tmpCount is 0, the Double division gives NaN, and min
        ' and max keep their starting values. _RMS holds the mean of squares minus the square of
        ' the mean: values 1 and 3 give 5 - 4 = 1.
        _Average = tmpTotalIllu / tmpCount
        _RMS = tmpSqrt / tmpCount - (_Average ^ 2)

    End Sub


    ''' <summary>
    ''' Returns the value of the cell containing the rectangle's first point times the fraction of
    ''' one cell covered by the rectangle spanned by points 0, 1 and 3. The cell is found as the
    ''' first column and row whose far edge lies past the point. For example, dx = dy = 2, value 8
    ''' and a 1 by 1 rectangle give 8 * 1 * 1 / 4 = 2.
    ''' </summary>
    Private Function GetCoveringAreaRatioMultipyIrrOfSingleCell(ByVal RectPnt() As MathTool.struPoint)
        Dim Id As Drawing.Point
        Dim ix As Int32
        Dim iy As Int32
        For ix = 0 To UBound(dataMatrix, 1) + 1
            If RectPnt(0).X < ix * dx Then
                Id.X = ix - 1
                Exit For
            End If
        Next ix
        For iy = 0 To UBound(dataMatrix, 2) + 1
            If RectPnt(0).Y < iy * dy Then
                Id.Y = iy - 1
                Exit For
            End If
        Next iy
        Return dataMatrix(Id.X, Id.Y) * (RectPnt(1).X - RectPnt(0).X) * (RectPnt(3).Y - RectPnt(0).Y) / dx / dy
    End Function
    ''' <summary>
    ''' True only when the point lies strictly inside the bounding box of the four points; a point
    ''' on an edge gives False.
    ''' </summary>
    Private Function PointInRect(ByVal pt As MathTool.struPoint, ByVal RectPt() As MathTool.struPoint) As Boolean
        Dim tmpMax As Double = Math.Max(Math.Max(Math.Max(RectPt(0).X, RectPt(1).X), RectPt(2).X), RectPt(3).X)
        Dim tmpMaxY As Double = Math.Max(Math.Max(Math.Max(RectPt(0).Y, RectPt(1).Y), RectPt(2).Y), RectPt(3).Y)
        Dim tmpMin As Double = Math.Min(Math.Min(Math.Min(RectPt(0).X, RectPt(1).X), RectPt(2).X), RectPt(3).X)
        Dim tmpMinY As Double = Math.Min(Math.Min(Math.Min(RectPt(0).Y, RectPt(1).Y), RectPt(2).Y), RectPt(3).Y)
        If pt.X >= tmpMax Then Return False
        If pt.X <= tmpMin Then Return False
        If pt.Y >= tmpMaxY Then Return False
        If pt.Y <= tmpMinY Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Returns the area between CornerPt and the chosen cell corner as a fraction of the cell area.
    ''' The side cases add the areas to both corners of that side. For example, dx = dy = 1, cell
    ''' (0, 0), UpLeft and CornerPt (0.25, 0.5) give 0.125.
    ''' </summary>
    Private Function GetCoveringAreaRatioOfSingleCell(ByVal Quadrant As FourQuadrant, ByVal CornerPt As MathTool.struPoint, ByVal CellId As Drawing.Point)
        Dim Pt1 As MathTool.struPoint, Pt2 As MathTool.struPoint
        Dim tmpRatio As Double
        Dim Double2Pnt As Boolean = False
        Select Case Quadrant
            Case FourQuadrant.UpLeft
                Pt1 = New MathTool.struPoint(CellId.X * dx, CellId.Y * dy)
            Case FourQuadrant.UpRight
                Pt1 = New MathTool.struPoint(CellId.X * dx + dx, CellId.Y * dy)
            Case FourQuadrant.DownLeft
                Pt1 = New MathTool.struPoint(CellId.X * dx, CellId.Y * dy + dy)
            Case FourQuadrant.DownRight
                Pt1 = New MathTool.struPoint(CellId.X * dx + dx, CellId.Y * dy + dy)
            Case FourQuadrant.Up
                Pt1 = New MathTool.struPoint(CellId.X * dx, CellId.Y * dy)
                Pt2 = New MathTool.struPoint(((CellId.X * dx) + dx), CellId.Y * dy)
                Double2Pnt = True
            Case FourQuadrant.Down
                Pt1 = New MathTool.struPoint(CellId.X * dx, CellId.Y * dy + dy)
                Pt2 = New MathTool.struPoint(((CellId.X * dx) + dx), CellId.Y * dy + dy)
                Double2Pnt = True
            Case FourQuadrant.Left
                Pt1 = New MathTool.struPoint(CellId.X * dx, CellId.Y * dy)
                Pt2 = New MathTool.struPoint(CellId.X * dx, CellId.Y * dy + dy)
                Double2Pnt = True
            Case FourQuadrant.Right
                Pt1 = New MathTool.struPoint(((CellId.X * dx) + dx), CellId.Y * dy)
                Pt2 = New MathTool.struPoint(((CellId.X * dx) + dx), CellId.Y * dy + dy)
                Double2Pnt = True
        End Select
        ' Math.Abs makes the result independent of which side of the corner CornerPt lies on.
        tmpRatio = Math.Abs((CornerPt.X - Pt1.X) * (CornerPt.Y - Pt1.Y) / dx / dy)
        If Double2Pnt Then
            tmpRatio += Math.Abs((CornerPt.X - Pt2.X) * (CornerPt.Y - Pt2.Y) / dx / dy)
        End If
        Return tmpRatio
    End Function

    ''' <summary>
    ''' Averages the RGB colour over the cells inside the polygon and sets the area. It uses the
    ''' same bounding box, subdivision and red-mask scan as the irradiance calculation.
    ''' </summary>
    Private Sub CalculateTrueColorMapData(ByVal Pts() As MathTool.struPoint) 'Deal with "Map" 
        Dim MaxX As Double = -1.0E+20
        Dim MaxY As Double = -1.0E+20
        Dim MinX As Double = 1.0E+20
        Dim MinY As Double = 1.0E+20
        Dim i As Int32
        For i = 0 To UBound(Pts)
            MaxX = Math.Max(MaxX, Pts(i).X)
            MaxY = Math.Max(MaxY, Pts(i).Y)
            MinX = Math.Min(MinX, Pts(i).X)
            MinY = Math.Min(MinY, Pts(i).Y)
        Next
        If MinX < 0 Then MinX = 0
        If MaxX > screenLengthX Then MaxX = screenLengthX
        If MinY < 0 Then MinY = 0
        If MaxY > screenWidthY Then MaxY = screenWidthY

        Dim i1 As Int32 = Fix(MinX / (dx))
        ' The same border guard as the irradiance calculation, here with 0.001 on the X edge and
        ' 0.0001 on the Y edge.
        Dim i2 As Int32 = Fix(((MaxX - 0.001) / dx)) + 1
        Dim i3 As Int32 = Fix((MinY) / (dy))
        Dim i4 As Int32 = Fix((MaxY - 0.0001) / dy) + 1
        Dim tmpColor(((i2 - i1) * _resolution) - 1, ((i4 - i3) * _resolution) - 1) As System.Drawing.Color

        Dim j, k As Int32
        Dim jjj, kkk As Int32

        For j = 0 To UBound(tmpColor, 1)
            For k = 0 To UBound(tmpColor, 2)
                jjj = i1 + Fix(j / _resolution)
                kkk = i3 + Fix(k / _resolution)
                ' Clamping to the last column and row keeps the far edge inside mColor.
                jjj = Math.Min(UBound(mColor, 1), jjj)
                kkk = Math.Min(UBound(mColor, 2), kkk)
                tmpColor(j, k) = mColor(jjj, kkk)
            Next
        Next

        tmpGridSizeX = tmpColor.GetLongLength(0)
        tmpGridSizeY = tmpColor.GetLongLength(1)
        tmpDx = dx / (_resolution)
        tmpDy = dy / (_resolution)

        ' Only the mask bitmap is tested below, so colours in the map itself, red ones included,
        ' do not change which cells count.
        Dim tmpBmp As Bitmap = New Bitmap(tmpGridSizeX, tmpGridSizeY)
        Dim tmpGraphic As Graphics = Graphics.FromImage(tmpBmp)
        Dim tmpPnts(UBound(Pts)) As System.Drawing.Point
        Dim l As Int32
        For l = 0 To UBound(Pts)
            tmpPnts(l).X = Fix((Pts(l).X - MinX) / (tmpDx))
            tmpPnts(l).Y = Fix((Pts(l).Y - MinY) / (tmpDy))
        Next
        tmpGraphic.FillPolygon(Brushes.Red, tmpPnts)

        Dim rect As System.Drawing.Rectangle
        Dim bmpData As System.Drawing.Imaging.BitmapData
        Dim length As Int32

        rect = New System.Drawing.Rectangle(0, 0, tmpGridSizeX, tmpGridSizeY)
        bmpData = tmpBmp.LockBits(rect, Imaging.ImageLockMode.ReadWrite, Imaging.PixelFormat.Format32bppArgb)

        'Get the address of the first line
        Dim ptr As IntPtr = bmpData.Scan0
        'Declare an array to hold the bytes of the bitmap
        length = tmpGridSizeY * bmpData.Stride
        Dim rgbValues(length - 1) As Byte
        'copy RGB values into the array.
        System.Runtime.InteropServices.Marshal.Copy(ptr, rgbValues, 0, length)

        tmpBmp.UnlockBits(bmpData)


        Dim pixelRef As Int32
        Dim col As Int32
        Dim row As Int32 = 0
        Dim tmpR As Int32 = 0
        Dim tmpG As Int32 = 0
        Dim tmpB As Int32 = 0
        Dim tmpArea As Double = 0
        Dim tmpCount As Int32 = 0

        For row = 0 To tmpGridSizeY - 1
            For col = 0 To tmpGridSizeX - 1
                pixelRef = (col * 4) + (row * bmpData.Stride)
                If rgbValues(pixelRef + 2) = 255 Then
                    tmpCount += 1
                    tmpR += tmpColor(col, row).R
                    tmpG += tmpColor(col, row).G
                    tmpB += tmpColor(col, row).B
                    tmpArea += tmpDx * tmpDy
                End If

            Next
        Next

        _Area = tmpArea
        ' Channel sums are divided by the cell count and the Double quotients converted to Int32,
        ' rounding half to even: red values 100 and 201 average 150.5, which becomes 150. With no
        ' cell inside, the quotients are NaN and the conversion throws.
        mTrueColorAverageColor = System.Drawing.Color.FromArgb(tmpR / tmpCount, tmpG / tmpCount, tmpB / tmpCount)

    End Sub


    ''' <summary>
    ''' The cell index is the position divided by the cell size: width 100, GridSize 50 and Xpos 13
    ''' give column 6. Data is indexed (column, row).
    ''' </summary>
    Public Function GetRelativeXYIrradianceData(ByVal Xpos As Double, ByVal Ypos As Double) As Double
        ' Xpos and Ypos are relative to the top-left corner and must lie in [0, MapWidth) and [0,
        ' MapHeight). Map types other than IrradianceMap and TrueColor return 0.
        Dim tmpID As Int32 = Fix(Xpos / (screenLengthX / GridSize))
        Dim tmpJD As Int32 = Fix(Ypos / (screenWidthY / GridSize))
        Select Case mLoadedMapType
            Case MapTypes.IrradianceMap
                Return dataMatrix(tmpID, tmpJD)
            Case MapTypes.TrueColor
                Throw New Exception("No data")
        End Select
    End Function

    Public Function GetRelativeXYColor(ByVal Xpos As Double, ByVal Ypos As Double) As System.Drawing.Color
        ' Map types other than TrueColor return an empty Color.
        Dim tmpID As Int32 = Fix(Xpos / (screenLengthX / GridSize))
        Dim tmpJD As Int32 = Fix(Ypos / (screenWidthY / GridSize))
        Select Case mLoadedMapType
            Case MapTypes.TrueColor
                Return mColor(tmpID, tmpJD)
        End Select
    End Function

    Public Function GetRelativeXYCIExyData(ByVal Xpos As Double, ByVal Ypos As Double) As MathTool.struPoint
        ' Map types other than TrueColor and CIExy return a default struPoint.
        Dim tmpID As Int32 = Fix(Xpos / (screenLengthX / GridSize))
        Dim tmpJD As Int32 = Fix(Ypos / (screenWidthY / GridSize))
        Select Case mLoadedMapType
            Case MapTypes.CIExy
                Dim tmpxy As New MathTool.struPoint(mCIEx(tmpID, tmpJD), mCIEy(tmpID, tmpJD))
                Return tmpxy
            Case MapTypes.TrueColor
                Throw New Exception("No data")
        End Select
    End Function

    Public Function GetRelativeXYCIEuvData(ByVal Xpos As Double, ByVal Ypos As Double) As MathTool.struPoint
        ' Map types other than TrueColor and CIEuv return a default struPoint.
        Dim tmpID As Int32 = Fix(Xpos / (screenLengthX / GridSize))
        Dim tmpJD As Int32 = Fix(Ypos / (screenWidthY / GridSize))
        Select Case mLoadedMapType
            Case MapTypes.CIEuv
                Dim tmpuv As New MathTool.struPoint(mCIEu(tmpID, tmpJD), mCIEv(tmpID, tmpJD))
                Return tmpuv
            Case MapTypes.TrueColor
                Throw New Exception("No data")
        End Select
    End Function

    ''' <summary>
    ''' Reads, in order, the header, the corner block, the keyword lines up to the data, and then
    ''' GridSize tab-separated rows, and finally derives the axes, cell sizes and plane equation. If
    ''' the file cannot be opened on either try, or the marker is missing from the first five lines,
    ''' it returns early with the type still None and no geometry.
    ''' </summary>
    Public Sub New(ByVal IrradianceFilePath As String)
        filePathInput = IrradianceFilePath

        Dim s As String
        Dim tmpDataSource As System.IO.StreamReader
        Try
            tmpDataSource = New System.IO.StreamReader(filePathInput)
        Catch ex As Exception
            ' A failed open is retried once after a three-second pause; a second failure leaves
            ' the object unloaded.
            Wait(3)
            Try
                tmpDataSource = New System.IO.StreamReader(filePathInput)
            Catch ex2 As Exception
                Exit Sub
            End Try
        End Try
        Dim ReadyToDataSection As Boolean = False

        ''Search header information
        Dim tmpTotalRays As Int32 = 0
        Dim LineNbr As Int32
        ' Only the first five lines are searched for the marker text. The line after the marker
        ' names the map type and the model path.
        For LineNbr = 1 To 5
            s = tmpDataSource.ReadLine
            If InStr(LCase(s), "sollator") = 0 Then Continue For
            Dim ReleasePosition As Int32 = InStr(LCase(s), "release:")
            If ReleasePosition > 0 Then
                ' The words after "release:" are read as decimal digits, most significant first:
                ' "1 2 3" gives 1*100 + 2*10 + 3 = 123. The total decides which columns the
                ' min/max line is read from.
                Dim tmpTotalRayString As String = Mid(s, ReleasePosition + 8)
                Dim tmpStringArray() As String = Split(Trim(tmpTotalRayString), " ")
                Dim i As Int32
                For i = 0 To UBound(tmpStringArray)
                    tmpTotalRays += CDbl(tmpStringArray(i)) * (10 ^ (UBound(tmpStringArray) - i))
                Next
            End If
            s = tmpDataSource.ReadLine
            Dim ForPosition As Int32 = InStr(LCase(s), "for")
            ' Illuminance and irradiance headers both load as IrradianceMap; any unrecognised type
            ' line throws.
            If InStr(LCase(s), "illuminance map data") > 0 OrElse InStr(LCase(s), "irradiance map data") > 0 Then
                mLoadedMapType = MapTypes.IrradianceMap
            ElseIf InStr(LCase(s), LCase("True Color Map Data")) > 0 Then
                mLoadedMapType = MapTypes.TrueColor
            ElseIf InStr(LCase(s), LCase("CIE Color Map Data")) > 0 Then
                mLoadedMapType = MapTypes.CIExy
            Else
                Throw New Exception("Unrecognized file format")
            End If
            ' The model path is the text starting four characters after "for", which skips the
            ' word and one separator.
            mSimulationModelPath = Mid(s, ForPosition + 4)
            ReadyToDataSection = True
            Exit For
        Next LineNbr
        If Not ReadyToDataSection Then Exit Sub

        ''Search variables
        ReadyToDataSection = False
        ' Skips ahead to the line containing "projected plane". The four corner lines follow it
        ' directly. A file that ends first is refused.
        Do Until ReadyToDataSection
            s = tmpDataSource.ReadLine
            If s Is Nothing Then Throw New Exception("Unrecognized file format")
            If InStr(LCase(s), "projected plane") = 0 Then Continue Do
            ReadyToDataSection = True
        Loop


        Dim index1, index2 As Int32
        Dim index4 As Int32

        Dim varPosY() As String
        Dim varPosVal() As String
        Dim varTmp As String
        ' Each corner line holds "(x, y, z)": the text between the first "(" and the next ")" is
        ' split on commas. The first two lines give the top-left and top-right corners.
        For index1 = 0 To 1
            Dim TmpString As String = (tmpDataSource.ReadLine)
            varPosY = TmpString.Split(CChar("("))
            varPosVal = varPosY(1).Split(CChar(")"))
            varTmp = varPosVal(0)
            varPosY = varTmp.Split(CChar(","))
            mapCornerPos(index1).X = CDbl(varPosY(0))
            mapCornerPos(index1).Y = (CDbl(varPosY(1)))
            mapCornerPos(index1).Z = (CDbl(varPosY(2)))
        Next

        ' The next two lines are bottom-left and then bottom-right, stored at indices 3 and 2 so
        ' the array runs around the rectangle.
        For index2 = 3 To 2 Step -1
            Dim TmpString As String = (tmpDataSource.ReadLine)
            varPosY = TmpString.Split(CChar("("))
            varPosVal = varPosY(1).Split(CChar(")"))
            varTmp = varPosVal(0)
            varPosY = varTmp.Split(CChar(","))
            mapCornerPos(index2).X = CDbl(varPosY(0))
            mapCornerPos(index2).Y = (CDbl(varPosY(1)))
            mapCornerPos(index2).Z = (CDbl(varPosY(2)))
        Next

        ''Show convergence values
        ReadyToDataSection = False
        ' Reads keyword lines until the "data cells are" line. The ElseIf order decides which
        ' branch takes a line: a line with "total" and "rays" never reaches the total-flux branch,
        ' and any line with both "min" and "max" goes to the min/max branch. Values are picked by
        ' position after splitting on single spaces.
        Do Until ReadyToDataSection
            s = tmpDataSource.ReadLine
            If s Is Nothing Then Throw New Exception("Unrecognized file format")
            If InStr(LCase(s), "total") > 0 And InStr(LCase(s), "rays") > 0 Then
                varPosY = Split(s, ":")
                mTotalRays = CInt(varPosY(1))
            ElseIf InStr(LCase(s), "min") > 0 And InStr(LCase(s), "max") > 0 Then
                ' Each "?" becomes a space, so it ends a token instead of being part of one.
                s = Replace(s, "?", " ")
                varPosY = Split(s, " ")
                ' At 700 or more, min, max and average are the second, fourth and sixth tokens.
                ' Otherwise min and max are the third and sixth tokens and mAve stays unset.
                If tmpTotalRays >= 700 Then
                    mMinIll = CDbl(varPosY(1))
                    mMaxIll = CDbl(varPosY(3))
                    mAve = CDbl(varPosY(5))
                Else
                    mMinIll = (CDbl(varPosY(2)))
                    mMaxIll = (CDbl(varPosY(5)))
                End If

            ElseIf InStr(LCase(s), "total flux") > 0 Then
                ''Added on 2010/5/19
                Dim tmpFluxPos As Int32 = InStr(LCase(s), "total flux")
                If tmpFluxPos > 0 Then
                    Dim tmpString As String = Mid(s, tmpFluxPos)
                    Dim varY() As String = Split(tmpString, ":")
                    Dim varX() As String = Split(varY(1), " ")
                    ' After the colon, token 1 is the flux value and token 2 its unit.
                    mFiledTotalFlux = CDbl(varX(1))
                    mFluxUnit = CStr(varX(2))
                End If
            ElseIf InStr(LCase(s), "smoothing") > 0 Then
                ''Added on 2010/5/19
                varPosY = Split(s, " ")
                ' The fourth space-separated word switches smoothing on when it is "on" in any
                ' letter case.
                If LCase(varPosY(3)) = "on" Then
                    mFiledDataSmoothed = True
                Else
                    mFiledDataSmoothed = False
                End If
            ElseIf InStr(LCase(s), "grid size") > 0 Then
                varPosY = Split(s, " ")
                ' The sixth space-separated word is GridSize, which sizes every data array and
                ' sets how many rows are read.
                mGridSize = CInt(varPosY(5))
            ElseIf InStr(LCase(s), "map count") > 0 Then
                varPosY = Split(s, " ")
                mMapCount = CInt(varPosY(2))
            ElseIf (InStr(LCase(s), "data cells are")) <> 0 Then
                varPosY = Split(s, " ")
                mDataCellWidth = CDbl(varPosY(3))
                ' This line ends the loop. The line after it is read and discarded, so the next
                ' read is the first data row.
                ReadyToDataSection = True
                s = tmpDataSource.ReadLine
            ElseIf InStr(LCase(s), "u'v'") > 0 Then
                ' Lines naming the colour space override the type taken from the header, but only
                ' when they appear before the "data cells are" line.
                mLoadedMapType = MapTypes.CIEuv
            ElseIf InStr(LCase(s), "cie data is in xy coordinates") > 0 Then
                mLoadedMapType = MapTypes.CIExy
            ElseIf InStr(LCase(s), "cie data is in true color") > 0 Then
                mLoadedMapType = MapTypes.TrueColor
            End If
        Loop

        ''Allocate and initiate Data variable
        Select Case mLoadedMapType
            ' Each grid is GridSize by GridSize; only the arrays for the loaded type are
            ' allocated.
            Case MapTypes.IrradianceMap
                ReDim dataMatrix(GridSize - 1, GridSize - 1)
            Case MapTypes.TrueColor
                ReDim mRValue(GridSize - 1, GridSize - 1)
                ReDim mGValue(GridSize - 1, GridSize - 1)
                ReDim mBValue(GridSize - 1, GridSize - 1)
                ReDim mColor(GridSize - 1, GridSize - 1)
            Case MapTypes.CIEuv
                ReDim mCIEu(GridSize - 1, GridSize - 1)
                ReDim mCIEv(GridSize - 1, GridSize - 1)
            Case MapTypes.CIExy
                ReDim mCIEx(GridSize - 1, GridSize - 1)
                ReDim mCIEy(GridSize - 1, GridSize - 1)
        End Select

        ''Load data
        Dim tmpDataResultStr(), tmpRGBstr(), tmpCIExy(), tmpCIEuv() As String
        Dim ix As Int32

        ' Each of the GridSize lines is one row and its tab-separated fields are the columns, so
        ' the field index becomes the first array index and the line index the second.
        For ix = 0 To GridSize - 1
            s = tmpDataSource.ReadLine
            tmpDataResultStr = Split(s, Chr(9))
            Select Case mLoadedMapType
                Case MapTypes.IrradianceMap
                    For index4 = 0 To GridSize - 1
                        dataMatrix(index4, ix) = CDbl(tmpDataResultStr(index4))
                    Next index4
                Case MapTypes.CIEuv
                    For index4 = 0 To GridSize - 1
                        ' Parentheses are stripped and the pair split on the comma: "(0.21,0.47)"
                        ' gives u 0.21 and v 0.47.
                        tmpDataResultStr(index4) = Replace(tmpDataResultStr(index4), "(", "")
                        tmpDataResultStr(index4) = Replace(tmpDataResultStr(index4), ")", "")
                        tmpCIEuv = Split(tmpDataResultStr(index4), ",")
                        mCIEu(index4, ix) = CSng(tmpCIEuv(0))
                        mCIEv(index4, ix) = CSng(tmpCIEuv(1))
                    Next index4
                Case MapTypes.CIExy
                    For index4 = 0 To GridSize - 1
                        tmpDataResultStr(index4) = Replace(tmpDataResultStr(index4), "(", "")
                        tmpDataResultStr(index4) = Replace(tmpDataResultStr(index4), ")", "")
                        tmpCIExy = Split(tmpDataResultStr(index4), ",")
                        mCIEx(index4, ix) = CSng(tmpCIExy(0))
                        mCIEy(index4, ix) = CSng(tmpCIExy(1))
                    Next index4
                Case MapTypes.TrueColor
                    For index4 = 0 To GridSize - 1
                        tmpDataResultStr(index4) = Replace(tmpDataResultStr(index4), "(", "")
                        tmpDataResultStr(index4) = Replace(tmpDataResultStr(index4), ")", "")
                        tmpRGBstr = Split(tmpDataResultStr(index4), ",")
                        ' Colour fields list blue, green, red: "(10,20,30)" gives blue 10, green
                        ' 20 and red 30.
                        mBValue(index4, ix) = CInt(tmpRGBstr(0))
                        mGValue(index4, ix) = CInt(tmpRGBstr(1))
                        mRValue(index4, ix) = CInt(tmpRGBstr(2))
                        mColor(index4, ix) = System.Drawing.Color.FromArgb(mRValue(index4, ix), mGValue(index4, ix), mBValue(index4, ix))
                    Next index4
            End Select
        Next ix


        tmpDataSource.Close()

        ' Geometry is derived only after the corners are read. The edges from top-left to
        ' top-right and to bottom-left give width and height, then the unit axes, the cell sizes
        ' and the plane equation.
        LT = mapCornerPos(0)
        mVx = mapCornerPos(1) - mapCornerPos(0)
        mVy = mapCornerPos(3) - mapCornerPos(0)
        screenWidthY = MathTool.struVector.Length(mVy)
        screenLengthX = MathTool.struVector.Length(mVx)
        mVx.Normalize()
        mVy.Normalize()

        dx = screenLengthX / GridSize
        dy = screenWidthY / GridSize

        ' The working grid starts as the source grid at resolution 1.
        tmpDx = dx
        tmpDy = dy
        tmpGridSizeX = GridSize
        tmpGridSizeY = GridSize
        _resolution = 1
        tmpLT = LT

        CalculateMapPlanarEquation()

    End Sub
    ''' <summary>
    ''' Builds the map centred on the origin in the z = 0 plane, with the top-left corner at (-W/2,
    ''' H/2), so the map's Y axis runs toward negative y. GridSize comes from the first dimension,
    ''' so dx and dy assume a square grid.
    ''' </summary>
    Public Sub New(ByVal MapWidth As Double, ByVal MapHeight As Double, ByVal Data(,) As Double)
        ''Only works with IrrMap. Creates a Map instance from input parameters
        mLoadedMapType = MapTypes.IrradianceMap
        mapCornerPos(0).X = -MapWidth / 2.0R
        mapCornerPos(0).Y = MapHeight / 2.0R
        mapCornerPos(0).Z = 0.0R

        mapCornerPos(1).X = MapWidth / 2.0R
        mapCornerPos(1).Y = MapHeight / 2.0R
        mapCornerPos(1).Z = 0.0R

        mapCornerPos(2).X = MapWidth / 2.0R
        mapCornerPos(2).Y = -MapHeight / 2.0R
        mapCornerPos(2).Z = 0.0R

        mapCornerPos(3).X = -MapWidth / 2.0R
        mapCornerPos(3).Y = -MapHeight / 2.0R
        mapCornerPos(3).Z = 0.0R


        mMinIll = 1.0E+20
        mMaxIll = -1.0E+20
        Dim i, j As Int32
        For i = 0 To UBound(Data, 1) ' Defines Min & Max
            For j = 0 To UBound(Data, 2)
                mMinIll = Math.Min(mMinIll, Data(i, j))
                mMaxIll = Math.Max(mMaxIll, Data(i, j))
            Next
        Next
        mGridSize = Data.GetLength(0)
        mMapCount = Data.GetLength(0)
        ' MapWidth 10 with 5 columns gives a cell width of 2, and dx is also 2.
        mDataCellWidth = (MapWidth / Data.GetLength(0))
        ' Stores the caller's array itself, unlike the MapData setter, so later changes to it show
        ' in the map.
        dataMatrix = Data

        LT = mapCornerPos(0)
        mVx = mapCornerPos(1) - mapCornerPos(0)
        mVy = mapCornerPos(3) - mapCornerPos(0)
        screenWidthY = MathTool.struVector.Length(mVy)
        screenLengthX = MathTool.struVector.Length(mVx)
        mVx.Normalize()
        mVy.Normalize()

        dx = screenLengthX / GridSize
        dy = screenWidthY / GridSize
        tmpDx = dx
        tmpDy = dy
        tmpGridSizeX = GridSize
        tmpGridSizeY = GridSize
        _resolution = 1
        tmpLT = LT

        CalculateMapPlanarEquation()
    End Sub

    ''' <summary>
    ''' Uses the same geometry as the irradiance constructor, copying the colours into mColor and
    ''' splitting them into R, G and B arrays. mMinIll and mMaxIll are not set here.
    ''' </summary>
    Public Sub New(ByVal MapWidth As Double, ByVal MapHeight As Double, ByVal Data(,) As Drawing.Color)
        ''Only works with TrueColorMap. Creates a Map instance from input parameters
        mLoadedMapType = MapTypes.TrueColor
        mapCornerPos(0).X = -MapWidth / 2.0R
        mapCornerPos(0).Y = MapHeight / 2.0R
        mapCornerPos(0).Z = 0.0R

        mapCornerPos(1).X = MapWidth / 2.0R
        mapCornerPos(1).Y = MapHeight / 2.0R
        mapCornerPos(1).Z = 0.0R

        mapCornerPos(2).X = MapWidth / 2.0R
        mapCornerPos(2).Y = -MapHeight / 2.0R
        mapCornerPos(2).Z = 0.0R

        mapCornerPos(3).X = -MapWidth / 2.0R
        mapCornerPos(3).Y = -MapHeight / 2.0R
        mapCornerPos(3).Z = 0.0R


        mGridSize = Data.GetLength(0)
        mMapCount = Data.GetLength(0)
        mDataCellWidth = (MapWidth / Data.GetLength(0))
        ReDim mRValue(UBound(Data, 1), UBound(Data, 2))
        ReDim mGValue(UBound(Data, 1), UBound(Data, 2))
        ReDim mBValue(UBound(Data, 1), UBound(Data, 2))
        ReDim mColor(UBound(Data, 1), UBound(Data, 2))
        Dim i, j As Int32
        For i = 0 To UBound(Data, 1)
            For j = 0 To UBound(Data, 2)
                mRValue(i, j) = Data(i, j).R
                mGValue(i, j) = Data(i, j).G
                mBValue(i, j) = Data(i, j).B
                mColor(i, j) = Data(i, j)
            Next
        Next

        LT = mapCornerPos(0)
        mVx = mapCornerPos(1) - mapCornerPos(0)
        mVy = mapCornerPos(3) - mapCornerPos(0)
        screenWidthY = MathTool.struVector.Length(mVy)
        screenLengthX = MathTool.struVector.Length(mVx)
        mVx.Normalize()
        mVy.Normalize()

        dx = screenLengthX / GridSize
        dy = screenWidthY / GridSize
        tmpDx = dx
        tmpDy = dy
        tmpGridSizeX = GridSize
        tmpGridSizeY = GridSize
        _resolution = 1
        tmpLT = LT

        CalculateMapPlanarEquation()

    End Sub
    ''' <summary>
    ''' Linear interpolation between two points: (0, 10) to (2, 20) evaluated at 1 gives 15. Equal
    ''' StartX and EndX divide by zero.
    ''' </summary>
    Private Function LinePoint(ByVal StartX As Double, ByVal EndX As Double, ByVal StartValue As Double, ByVal EndValue As Double, ByVal Xpos As Double) As Double
        Dim K As Double
        K = (EndValue - StartValue) / (EndX - StartX)
        Return StartValue + (Xpos - StartX) * K
    End Function
    ''' <summary>
    ''' Returns the square root of the summed squared differences between the map cells along one
    ''' row or column and the profile interpolated at each grid index, multiplied by ratio. The row
    ''' comes from the profile's Y measured down from the top-left corner: LT.Y = 5, dy = 1 and
    ''' profile Y 2.5 give row 2.
    ''' </summary>
    Private Function ErrValueOne(ByVal OneProfile As Profile, ByVal ratio As Double) As Double
        Dim val1 As Double
        Dim ix, iy As Int32
        ix = Fix((OneProfile.X - LT.X) / dx)
        iy = Fix((LT.Y - OneProfile.Y) / dy)
        Dim errValue As Double
        Select Case OneProfile.View
            Case ViewModes.Horizontal
                Dim StartPntIndex As Int32 = 0
                Dim tmpStart As Int32 = Fix(OneProfile.ratioXY(0) * GridSize)
                Dim i, j As Int32
                ' The segment search resumes at the last matching segment because i only grows. An
                ' i that fits no segment adds nothing, including one equal to the last ratio times
                ' GridSize: ratios 0 to 1 with GridSize 10 compare columns 0 to 9.
                For i = tmpStart To Fix(OneProfile.ratioXY(UBound(OneProfile.ratioXY)) * GridSize)
                    For j = StartPntIndex To UBound(OneProfile.ratioXY) - 1
                        If ((OneProfile.ratioXY(j) * GridSize <= i) AndAlso (i < OneProfile.ratioXY(j + 1) * GridSize)) Then
                            StartPntIndex = j
                            val1 = LinePoint(OneProfile.ratioXY(j) * GridSize, OneProfile.ratioXY(j + 1) * GridSize, OneProfile.mZ(j), OneProfile.mZ(j + 1), i)
                            errValue += (val1 * ratio - dataMatrix(i, iy)) ^ 2
                            Exit For
                        End If
                    Next j
                Next i
            Case ViewModes.Vertical
                Dim StartPntIndex As Int32 = 0
                ' Ratio 0 maps to the bottom row: position i along the profile is row GridSize - 1
                ' - i. For example, ratio 0.2 with GridSize 10 gives row 7.
                Dim tmpStart As Int32 = Fix(OneProfile.ratioXY(0) * GridSize)
                Dim i, j As Int32
                For i = tmpStart To Fix(OneProfile.ratioXY(UBound(OneProfile.ratioXY)) * GridSize)
                    For j = StartPntIndex To UBound(OneProfile.ratioXY) - 1
                        If ((OneProfile.ratioXY(j) * GridSize <= i) AndAlso (i < OneProfile.ratioXY(j + 1) * GridSize)) Then
                            StartPntIndex = j
                            val1 = LinePoint(OneProfile.ratioXY(j) * GridSize, OneProfile.ratioXY(j + 1) * GridSize, OneProfile.mZ(j), OneProfile.mZ(j + 1), i)
                            errValue += (val1 * ratio - dataMatrix(ix, GridSize - 1 - i)) ^ 2
                            Exit For
                        End If
                    Next j
                Next i
        End Select

        Return Math.Sqrt(errValue)
    End Function


    ''' <summary>
    ''' Busy-waits for Sec seconds, measured in TickCount milliseconds, while pumping window
    ''' messages; 3 waits 3000 ms.
    ''' </summary>
    Private Sub Wait(ByVal Sec As Double)
        Dim lStart As Int32 = My.Computer.Clock.TickCount

        Do Until My.Computer.Clock.TickCount - lStart >= (Sec * 1000)
            Application.DoEvents()
        Loop
    End Sub
    ''' <summary>
    ''' Returns one profile's error under the current compare mode. The MaxValue, MinValue,
    ''' CentralValue and TotalArea modes derive a ratio that scales the profile onto the map before
    ''' ErrValueOne measures the difference. FixedScaling uses the stored factor, and Automatic uses
    ''' a correlation instead.
    ''' </summary>
    Private Function CompareOne(ByVal OneProfile As Profile) As Double
        Dim ErrValue As Double = 0
        Dim ix, jy As Int32
        ' Column and row of the profile line, computed as in ErrValueOne.
        ix = Fix((OneProfile.X - LT.X) / dx)
        jy = Fix((LT.Y - OneProfile.Y) / dy)

        Select Case mProfileCompareMode
            Case ProfileCompareModes.FixedScaling
                ErrValue = ErrValueOne(OneProfile, mFactor)

            ' Scales by the largest map value along the span, clipped to the last index, divided
            ' by the largest profile value: a map maximum of 50 and a profile maximum of 10 scale
            ' the profile by 5.
            Case ProfileCompareModes.MaxValue
                Dim tmpMax As Double = -1.0E+20
                Dim tmpProfileMax As Double = -1.0E+20
                Dim i, j, k, l As Int32
                Dim tmpZval As Double
                Select Case OneProfile.View
                    Case ViewModes.Horizontal
                        For i = Fix(OneProfile.ratioXY(0) * GridSize) To Math.Min(Fix(OneProfile.ratioXY(UBound(OneProfile.ratioXY)) * GridSize), GridSize - 1)
                            tmpZval = dataMatrix(i, jy)
                            tmpMax = Math.Max(tmpMax, tmpZval)
                        Next i
                        For j = 0 To UBound(OneProfile.ratioXY)
                            tmpProfileMax = Math.Max(tmpProfileMax, OneProfile.mZ(j))
                        Next j
                    Case ViewModes.Vertical
                        For k = Fix(OneProfile.ratioXY(0) * GridSize) To Math.Min(Fix(OneProfile.ratioXY(UBound(OneProfile.ratioXY)) * GridSize), GridSize - 1)
                            tmpZval = dataMatrix(ix, GridSize - 1 - k)
                            tmpMax = Math.Max(tmpMax, tmpZval)
                        Next k
                        For l = 0 To UBound(OneProfile.ratioXY)
                            tmpProfileMax = Math.Max(tmpProfileMax, OneProfile.mZ(l))
                        Next l
                End Select
                ErrValue = ErrValueOne(OneProfile, tmpMax / tmpProfileMax)

            ' Same as MaxValue, using the minima instead.
            Case ProfileCompareModes.MinValue
                Dim tmpMin As Double = 1.0E+20
                Dim tmpProfileMin As Double = 1.0E+20
                Dim i, j, k, l As Int32
                Dim tmpZval As Double
                Select Case OneProfile.View
                    Case ViewModes.Horizontal
                        For i = Fix(OneProfile.ratioXY(0) * GridSize) To Math.Min(Fix(OneProfile.ratioXY(UBound(OneProfile.ratioXY)) * GridSize), GridSize - 1)
                            tmpZval = dataMatrix(i, jy)
                            tmpMin = Math.Min(tmpMin, tmpZval)
                        Next i
                        For j = 0 To UBound(OneProfile.ratioXY)
                            tmpProfileMin = Math.Min(tmpProfileMin, OneProfile.mZ(j))
                        Next j
                    Case ViewModes.Vertical
                        For k = Fix(OneProfile.ratioXY(0) * GridSize) To Math.Min(Fix(OneProfile.ratioXY(UBound(OneProfile.ratioXY)) * GridSize), GridSize - 1)
                            tmpZval = dataMatrix(ix, GridSize - 1 - k)
                            tmpMin = Math.Min(tmpMin, tmpZval)
                        Next k
                        For l = 0 To UBound(OneProfile.ratioXY)
                            tmpProfileMin = Math.Min(tmpProfileMin, OneProfile.mZ(l))
                        Next l
                End Select
                ErrValue = ErrValueOne(OneProfile, tmpMin / tmpProfileMin)

            ' Scales by the mean map value over the clipped span divided by the mean of the
            ' profile points. Ratios 0 to 0.5 with GridSize 10 average cells 0 to 5, so the
            ' divisor is 6.
            Case ProfileCompareModes.CentralValue
                Dim tmpCentral As Double = 0
                Dim tmpProfileCentral As Double = 0
                Dim i, j, k, l As Int32
                Select Case OneProfile.View
                    Case ViewModes.Horizontal
                        For i = Fix(OneProfile.ratioXY(0) * GridSize) To Math.Min(Fix(OneProfile.ratioXY(UBound(OneProfile.ratioXY)) * GridSize), GridSize - 1)
                            tmpCentral += dataMatrix(i, jy)
                        Next i
                        For j = 0 To UBound(OneProfile.ratioXY)
                            tmpProfileCentral += OneProfile.mZ(j)
                        Next j
                    Case ViewModes.Vertical
                        For k = Fix(OneProfile.ratioXY(0) * GridSize) To Math.Min(Fix(OneProfile.ratioXY(UBound(OneProfile.ratioXY)) * GridSize), GridSize - 1)
                            tmpCentral += dataMatrix(ix, GridSize - 1 - k)
                        Next k
                        For l = 0 To UBound(OneProfile.ratioXY)
                            tmpProfileCentral += OneProfile.mZ(l)
                        Next l
                End Select
                tmpCentral /= Math.Min(Fix(OneProfile.ratioXY(UBound(OneProfile.ratioXY)) * GridSize), GridSize - 1) - Fix(OneProfile.ratioXY(0) * GridSize) + 1
                tmpProfileCentral /= OneProfile.ratioXY.Length
                ErrValue = ErrValueOne(OneProfile, tmpCentral / tmpProfileCentral)

            ' Scales by the ratio of two trapezoid-rule areas: one under the map values along the
            ' span with step dx or dy, and one under the profile over its ratio steps.
            Case ProfileCompareModes.TotalArea
                Dim tmpArea As Double = 0
                Dim tmpProfileArea As Double = 0
                Dim FirstZval, SecondZval, FirstIrrData, SecondIrrData, tmpx, tmpy As Double
                Dim i, j, k, l As Int32

                ' Width of the whole map. Profile ratio steps are scaled by it, so a step of
                ' 1 / GridSize covers one cell, as each step of the map's own sum does.
                tmpx = GridSize * dx
                tmpy = GridSize * dy
                Select Case OneProfile.View
                    Case ViewModes.Horizontal
                        FirstZval = OneProfile.mZ(0)
                        FirstIrrData = dataMatrix(Fix(OneProfile.ratioXY(0) * GridSize), jy)
                        ' The first value is the start ratio's cell and the trapezoids begin one
                        ' past it: ratio 0.25 with GridSize 10 takes cell 2 first and then starts
                        ' the loop at cell 3.
                        For i = Fix((OneProfile.ratioXY(0) - 0.000000001) * GridSize) + 1 To Math.Min(Fix(OneProfile.ratioXY(UBound(OneProfile.ratioXY)) * GridSize), GridSize - 1)
                            SecondIrrData = dataMatrix(i, jy)
                            tmpArea += (FirstIrrData + SecondIrrData) * dx / 2.0#
                            FirstIrrData = SecondIrrData
                        Next i
                        For j = 1 To UBound(OneProfile.ratioXY)
                            SecondZval = OneProfile.mZ(j)
                            tmpProfileArea += (FirstZval + SecondZval) * (OneProfile.ratioXY(j) - OneProfile.ratioXY(j - 1)) * tmpx / 2.0#
                            FirstZval = SecondZval
                        Next j
                        ErrValue = ErrValueOne(OneProfile, tmpArea / tmpProfileArea)
                    Case ViewModes.Vertical
                        FirstZval = OneProfile.mZ(0)
                        FirstIrrData = dataMatrix(ix, GridSize - 1 - Fix(OneProfile.ratioXY(0) * GridSize))
                        For k = Fix((OneProfile.ratioXY(0) - 0.000000001) * GridSize) + 1 To Math.Min(Fix(OneProfile.ratioXY(UBound(OneProfile.ratioXY)) * GridSize), GridSize - 1)
                            SecondIrrData = dataMatrix(ix, GridSize - 1 - k)
                            tmpArea += (FirstIrrData + SecondIrrData) * dy / 2.0#
                            FirstIrrData = SecondIrrData
                        Next k
                        For l = 1 To UBound(OneProfile.ratioXY)
                            SecondZval = OneProfile.mZ(l)
                            tmpProfileArea += (FirstZval + SecondZval) * (OneProfile.ratioXY(l) - OneProfile.ratioXY(l - 1)) * tmpy / 2.0#
                            FirstZval = SecondZval
                        Next l
                        ErrValue = ErrValueOne(OneProfile, tmpArea / tmpProfileArea)
                End Select

            ' Samples the map along the profile line at GridSize cell-centre positions in a frame
            ' running from -0.5 to 0.5. It samples the profile at the same positions, normalises
            ' both by their maxima and scores their correlation coefficient.
            Case ProfileCompareModes.Automatic
                Dim xRecord, Perr As Double
                Dim XArray(,) As Double
                Dim XArrayX(GridSize - 1) As Double
                Dim IrrdataY() As Double
                Dim XArrayY(GridSize - 1) As Double
                Dim Irrdata() As Double
                Dim i, kk, finalx As Int32
                For finalx = 0 To UBound(XArrayX)
                    ' GridSize 4 gives -0.375, -0.125, 0.125 and 0.375.
                    XArrayX(finalx) = (0.5 + finalx) / GridSize - 0.5
                    XArrayY(finalx) = (0.5 + finalx) / GridSize - 0.5
                Next
                ReDim XArray(GridSize - 1, GridSize - 1)
                Dim m1, m2 As Int32
                For m1 = 0 To GridSize - 1
                    For m2 = 0 To GridSize - 1
                        ' Rows are flipped, so the second index of XArray grows from the bottom
                        ' row upward.
                        XArray(m1, m2) = dataMatrix(m1, GridSize - 1 - m2)
                    Next
                Next
                ReDim IrrdataY(GridSize - 1)
                ReDim Irrdata(GridSize - 1)
                xRecord = -1.0E+20

                Select Case OneProfile.View
                    Case ViewModes.Horizontal
                        IrrdataY = CType(XArrayX.Clone, Double())
                        For i = 0 To GridSize - 1
                            ' Horizontal profiles vary the first coordinate at the profile's Y;
                            ' vertical profiles vary the second coordinate at the profile's X.
                            Irrdata(i) = MathTool.clsFitting.BL_Interpolation(XArray, XArrayX, XArrayY, IrrdataY(i), OneProfile.Y)
                            xRecord = Math.Max(xRecord, Irrdata(i))
                        Next
                    Case ViewModes.Vertical
                        IrrdataY = CType(XArrayY.Clone, Double())
                        For i = 0 To GridSize - 1
                            Irrdata(i) = MathTool.clsFitting.BL_Interpolation(XArray, XArrayX, XArrayY, OneProfile.X, IrrdataY(i))
                            xRecord = Math.Max(xRecord, Irrdata(i))
                        Next
                End Select
                ' Dividing by the maximum puts the map samples on a scale with a peak of 1; a
                ' maximum of 0 gives infinities or NaN.
                For kk = 0 To GridSize - 1
                    Irrdata(kk) = Irrdata(kk) / xRecord
                Next

                Dim ProArray() As Double
                ReDim ProArray(GridSize - 1)
                xRecord = -1.0E+20
                For kk = 0 To GridSize - 1
                    ' The profile is sampled at the same positions, passed as its ratio
                    ' coordinates.
                    ProArray(kk) = MathTool.clsFitting.Interpolation(OneProfile.ratioXY, OneProfile.mZ, IrrdataY(kk))
                    xRecord = Math.Max(xRecord, ProArray(kk))
                Next
                For kk = 0 To GridSize - 1
                    ProArray(kk) = ProArray(kk) / xRecord
                Next

                Perr = CDbl(MathTool.clsStatistics.PearsonCorrelationCf(ProArray, Irrdata))
                ' The error is the distance of the coefficient from 1: a perfect match gives 0,
                ' and a coefficient of 0.8 gives 0.2.
                ErrValue = Math.Abs((Perr - 1))

        End Select
        Return ErrValue
    End Function


    ''' <summary>
    ''' Accepts points where the absolute value of N·P + D is under 0.00001. When the axes are
    ''' perpendicular, the normal has unit length and this value is the point's distance from the
    ''' plane.
    ''' </summary>
    Private Function IsPntOnMap(ByVal Pnt As MathTool.struVector) As Boolean
        Dim Val As Double = mMapEqNx * Pnt.X + mMapEqNy * Pnt.Y + mMapEqNz * Pnt.Z + mMapEqD
        If Math.Abs(Val) < 0.00001 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' The normal is the cross product of the unit axes in mVy, mVx order, and D makes the plane
    ''' pass through the top-left corner. This must run after mVx and mVy are set and normalised.
    ''' </summary>
    Private Sub CalculateMapPlanarEquation()
        Dim tmpNormalVector As MathTool.struVector = MathTool.struVector.Cross(mVy, mVx)
        mMapEqNx = tmpNormalVector.X
        mMapEqNy = tmpNormalVector.Y
        mMapEqNz = tmpNormalVector.Z
        mMapEqD = -(tmpNormalVector.X * mapCornerPos(0).X + tmpNormalVector.Y * mapCornerPos(0).Y + tmpNormalVector.Z * mapCornerPos(0).Z)

    End Sub
    ''' <summary>
    ''' Makes a deep copy through binary serialization into a memory stream, so every field,
    ''' including the arrays and stored profiles, is duplicated and nothing is shared with the
    ''' original. Serialize throws if any field's type is not serializable.
    ''' </summary>
    Public Function Clone() As clsMapcalculate
        Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        Dim ms As New System.IO.MemoryStream()
        bf.Serialize(ms, Me)
        ms.Position = 0
        Return DirectCast(bf.Deserialize(ms), clsMapcalculate)
    End Function
End Class
