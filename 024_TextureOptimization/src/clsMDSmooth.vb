' Drives an iterative dot-pattern smoothing over a grid of density cells. It first builds,
' regenerates or re-dithers the dots of a texture. It then runs passes in which one DoWork item
' per cell is queued on a SmartThreadPool, waits until the pool is idle, redraws the preview
' bitmap and raises progress events, until Abort is called or the iteration cap is reached. With
' inner smoothing on, each cell's density is modelled by a nine-term polynomial fitted to its
' neighbours. That polynomial feeds equivalent-density sampling and a density-gradient force,
' while exponential pair forces, a cutoff radius and wall reflection keep moved dots inside a
' rectangle. The density map, the coefficient array mDenCoei, the texture, the pass counter and
' the running and aborted flags are shared by all of these, so the map or an imported file must be
' in place before MTStart.
Imports MathTool
Imports TextureGeneratorLib
Imports System.Math
Imports System.ValueType
Imports System.Threading
Imports System.Drawing
Imports Amib.Threading


<Serializable()> Partial Public Class clsMDSmooth

#Region " Event "
    ''' <summary>
    ''' Raised once per pass after the redraw, carrying the zero-based pass index before it is
    ''' advanced, so the first pass reports 0.
    ''' </summary>
    Public Event SingleIterationDone(ByVal IteCnt As Int32)
    Public Event SmoothDone()
    Public Event InitPatternCreated()
    ''' <summary>
    ''' MTStart raises this with the cell's column and row indices as its two arguments, once for
    ''' each cell whose dots it generates.
    ''' </summary>
    Public Event SingleCellPatternGenerated(ByVal CurrentStep As Int32, ByVal TotalStep As Int32)
    Public Event SingleCellSmoothed(ByVal Xid As Int32, ByVal Yid As Int32)

#End Region


#Region " Enumeration "
    ''' <summary>
    ''' The smoothing loop in MTStart acts on MaxIteNum, which stops after mMaxIteNum passes, and on
    ''' NoneStop, which only counts passes and leaves stopping to Abort.
    ''' </summary>
    Enum StopConditions
        NoneStop
        MaxIteNum
        SpecifiedDisplacement
        Auto
    End Enum
#End Region


#Region " Private Data Members "
    'the density map specifying the desired density value distribution
    Private mDensityMap As clsDensityMap      'the density are assumed to be constant inside each cell area

    'data members that control the smoothing process
    Private mMaxIteNum As Int32 = 1000
    ''' <summary>
    ''' When True, MTStart fits per-cell polynomial coefficients first, and every dot generation
    ''' uses the sampled equivalent density of a cell instead of its flat map value.
    ''' </summary>
    Private mInnerSmooth As Boolean = False
    ''' <summary>
    ''' The value currently in force; changes made while a run is active are staged in
    ''' mTempSimTimeInterval and copied here between passes.
    ''' </summary>
    Private mSimTimeInterval As Single = 0.5  'the simulation time interval
    ''' <summary>
    ''' The value -1 means nothing is pending; MTStart copies any positive value into
    ''' mSimTimeInterval after the pool goes idle, so every work item of one pass sees the same
    ''' interval.
    ''' </summary>
    Private mTempSimTimeInterval As Single = -1 'the temporary simulation time interval that is used to store 

    ''' <summary>
    ''' The default caps the run at mMaxIteNum passes.
    ''' </summary>
    Private mStopCondition As StopConditions = StopConditions.MaxIteNum
    Private mStopDisplacement As Double = 0.0001      'in um, If the Max-Displacement <= this value, then the smoothing process stops.
    Private mAlwaysApplyDenseForce As Boolean = False
    ''' <summary>
    ''' ForceControlParameter takes the natural log of this value, so it must stay above zero, and
    ''' only values below 1 give a positive decay constant; 0.01 gives -ln 0.01 = 4.605.
    ''' </summary>
    Private mResidueForce As Double = 0.01
    ''' <summary>
    ''' Multiplier on the mean dot spacing in Rcut; the default of 2 puts the cutoff at twice that
    ''' spacing.
    ''' </summary>
    Private mRcutFactor As Double = 2.0
    ''' <summary>
    ''' The fixed magnitude that CalculateDensityForce gives to the density-gradient vector after
    ''' normalizing it.
    ''' </summary>
    Private mDenseForce As Double = 0.01

    'data members that control dot pattern generation process
    Private mTexture As clsTextureMap
    ''' <summary>
    ''' Indexed as (column, row, term) with upper bounds DensityMapDimX, DensityMapDimY and 8, so
    ''' the DensityMapDim values are last indices, not counts; terms 0 to 7 multiply x, y, xy, x²,
    ''' y², x²y, xy² and x²y², in the same order GetDensity and DerivativeDensityFunction read them.
    ''' </summary>
    Private mDenCoei(,,) As Double   '0~7 represent the coefficients of the density function within each subcells and 8 equals the averge density value

    Private mTextureBitmap As Bitmap
    ''' <summary>
    ''' Each Point holds a cell's column in X and its row in Y, matched exactly by IsSpecifiedCell.
    ''' </summary>
    Private mSpecifiedCells() As Point          'the smooth of which cells are specified by use
    Private mSpecifyCellSmooth As Boolean = False
    ''' <summary>
    ''' Read by MTStart; in the cell-specific route it limits regeneration to the specified cells,
    ''' and in the full route it forces a complete rebuild even when a texture already exists.
    ''' </summary>
    Private mRegenerateDots As Boolean = True   ' Set this as True, the algrithm will generate new dots before smooth iteration beginning
    Private mDithering As Boolean = False
    ''' <summary>
    ''' Applied only when dots are regenerated without inner smoothing, mDithering is set and
    ''' RandomizeDots is off.
    ''' </summary>
    Private mDitherFlag As clsTextureMap.DitherTypes = clsTextureMap.DitherTypes.ByDensity
    ''' <summary>
    ''' In the full route it replaces the dither mode with Random; without regeneration in the
    ''' cell-specific route it re-dithers the specified cells in place.
    ''' </summary>
    Private mRandomizeDot As Boolean = False


    ''' <summary>
    ''' Chooses DrawTextureImageWithFrame over DrawTextureImage at every redraw, on import and in
    ''' MTStart.
    ''' </summary>
    Private mBitmapwithFrame As Boolean = True

    'Annealing related varible
    Private mAveragedForce As Boolean = True
    ''' <summary>
    ''' When True, ForceControlParameter raises the residue force early in the run and lowers it
    ''' linearly to mResidueForce.
    ''' </summary>
    Private mAnnealing As Boolean = False
    ''' <summary>
    ''' Number of passes over which the annealing boost falls to zero; with the defaults the residue
    ''' is 0.01 + 200 × 0.0005 = 0.11 at pass 0, 0.06 at pass 100 and 0.01 from pass 200 on.
    ''' </summary>
    Private mAnnealingStep As Int32 = 200
    Private mAnnealingIncrement As Double = 0.0005
    ''' <summary>
    ''' Zero-based pass counter, reset when the smoothing loop starts and read by
    ''' ForceControlParameter for the annealing schedule.
    ''' </summary>
    Private mIteCnt As Int32

    ''' <summary>
    ''' Replaced with a clone of pattern 0 at the start of each pass, before any work item of that
    ''' pass is queued.
    ''' </summary>
    Private mDotPatternCopy As clsDotPattern


    ''' <summary>
    ''' True only while the smoothing loop runs; the SimTimeInterval setter checks it to decide
    ''' whether to stage or apply a new value.
    ''' </summary>
    Private mRunning As Boolean = False
    ''' <summary>
    ''' Cleared at the start of MTStart and checked only at the top of each pass, so Abort and the
    ''' MaxIteNum limit both take effect between passes.
    ''' </summary>
    Private mAborted As Boolean = False

#End Region


#Region " Properties "
    Public Property UsingAveragedForce() As Boolean
        Get
            Return mAveragedForce
        End Get
        Set(ByVal Value As Boolean)
            mAveragedForce = Value
        End Set
    End Property

    Public Property Annealing() As Boolean
        Get
            Return mAnnealing
        End Get
        Set(ByVal Value As Boolean)
            mAnnealing = Value
        End Set
    End Property

    Public Property AnnealingStep() As Int32
        Get
            Return mAnnealingStep
        End Get
        Set(ByVal Value As Int32)
            mAnnealingStep = Value
        End Set
    End Property

    Public Property AnnealingIncrement() As Double
        Get
            Return mAnnealingIncrement
        End Get
        Set(ByVal Value As Double)
            mAnnealingIncrement = Value
        End Set
    End Property

    Public Property BitmapwithFrame() As Boolean
        Get
            Return mBitmapwithFrame
        End Get
        Set(ByVal value As Boolean)
            mBitmapwithFrame = value
        End Set
    End Property

    Public Property RandomizeDots() As Boolean
        Get
            Return mRandomizeDot
        End Get
        Set(ByVal Value As Boolean)
            mRandomizeDot = Value
        End Set
    End Property

    Public Property DitherFlag() As clsTextureMap.DitherTypes
        Get
            Return mDitherFlag
        End Get
        Set(ByVal Value As clsTextureMap.DitherTypes)
            mDitherFlag = Value
        End Set
    End Property

    Public Property RegenerateDots() As Boolean
        Get
            Return mRegenerateDots
        End Get
        Set(ByVal Value As Boolean)
            mRegenerateDots = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores the caller's array reference itself, so later edits to that array change which cells
    ''' IsSpecifiedCell accepts in passes still to come.
    ''' </summary>
    WriteOnly Property SpecifiedCells() As Point()
        Set(ByVal Value As Point())
            mSpecifiedCells = Value
        End Set
    End Property

    Public Property Dither() As Boolean
        Get
            Return mDithering
        End Get
        Set(ByVal Value As Boolean)
            mDithering = Value
        End Set
    End Property

    Public Property SpecifyCellSmooth() As Boolean
        Get
            Return mSpecifyCellSmooth
        End Get
        Set(ByVal Value As Boolean)
            mSpecifyCellSmooth = Value
        End Set
    End Property

    Public Property MaxIterationCnt() As Int32
        Get
            Return mMaxIteNum
        End Get
        Set(ByVal Value As Int32)
            mMaxIteNum = Value
        End Set
    End Property

    Public Property StopCondition() As StopConditions
        Get
            Return mStopCondition
        End Get
        Set(ByVal Value As StopConditions)
            mStopCondition = Value
        End Set
    End Property

    Public Property ResidueForce() As Double
        Get
            Return mResidueForce
        End Get
        Set(ByVal Value As Double)
            mResidueForce = Value
        End Set
    End Property

    Public Property RcutFactor() As Double
        Get
            Return mRcutFactor
        End Get
        Set(ByVal Value As Double)
            mRcutFactor = Value
        End Set
    End Property

    Public Property DenseForce() As Double
        Get
            Return mDenseForce
        End Get
        Set(ByVal Value As Double)
            mDenseForce = Value
        End Set
    End Property

    Public Property AlwaysApplyDenseForce() As Boolean
        Get
            Return mAlwaysApplyDenseForce
        End Get
        Set(ByVal Value As Boolean)
            mAlwaysApplyDenseForce = Value
        End Set
    End Property

    Public Property StopDisplacement() As Double
        Get
            Return mStopDisplacement
        End Get
        Set(ByVal Value As Double)
            mStopDisplacement = Value
        End Set
    End Property

    Public Property InnerSmooth() As Boolean
        Get
            Return mInnerSmooth
        End Get
        Set(ByVal Value As Boolean)
            mInnerSmooth = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter always returns the interval in force, not a value staged during a run.
    ''' </summary>
    Public Property SimTimeInterval() As Single
        Get
            Return mSimTimeInterval
        End Get
        Set(ByVal Value As Single)
            ' Staging keeps work items of the current pass from seeing two different intervals;
            ' the staged value is applied after WaitForIdle.
            If mRunning Then
                mTempSimTimeInterval = Value
            Else
                mSimTimeInterval = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nothing until ImportSollaTorFile or MTStart has drawn once; after that it is reassigned to a
    ''' new bitmap at the start of the run and after each pass.
    ''' </summary>
    Public ReadOnly Property TextureImage() As Bitmap
        Get
            Return mTextureBitmap
        End Get
    End Property

    ''' <summary>
    ''' Setting a map keeps a clone and resizes the coefficient array; an existing texture only
    ''' receives the new map through SetDensityMap at the next MTStart.
    ''' </summary>
    Public Property DensityMap() As clsDensityMap
        Get
            Return mDensityMap
        End Get
        Set(ByVal Value As clsDensityMap)
            mDensityMap = Value.Clone()
            ' ReDim without Preserve resets every coefficient to zero, so CalculateDensityFunction
            ' must run again before GetDensity or EquivelentDensity give meaningful values.
            ReDim mDenCoei(mDensityMap.DensityMapDimX, mDensityMap.DensityMapDimY, 8)
        End Set
    End Property
#End Region


#Region " Constructors "
    ''' <summary>
    ''' Keeps a clone of the supplied map and sizes the coefficient array to its grid;
    ''' DensityMapDimX = 4 means five columns, each MapWidth / 5 wide, as EquivelentDensity computes
    ''' it.
    ''' </summary>
    Sub New(ByVal InitDensityMap As clsDensityMap)
        mDensityMap = InitDensityMap.Clone


        ' With DensityMapDimX = 4 and DensityMapDimY = 2 the array holds 5 × 3 × 9 values, all
        ' zero until CalculateDensityFunction fills them.
        ReDim mDenCoei(mDensityMap.DensityMapDimX, mDensityMap.DensityMapDimY, 8)

    End Sub
#End Region


    ''' <summary>
    ''' mTexture is set only by ImportSollaTorFile or MTStart; before either, there is no texture to
    ''' export.
    ''' </summary>
    Sub ExportSollaTorFile(ByVal fName As String)
        mTexture.ExportSollaTorTextureFile(fName)
    End Sub


    ''' <summary>
    ''' Replaces the texture with one read from the file, adopts density map 0 of that texture as
    ''' the working map, resizes the coefficients to fit it and draws a preview.
    ''' </summary>
    Sub ImportSollaTorFile(ByVal fName As String, ByVal MapSizeX As Double, ByVal MapSizeY As Double, _
                           ByVal CellWidth() As Double, ByVal CellHeight() As Double, ByVal OriginX As Double, _
                           ByVal OriginY As Double)
        mTexture = New clsTextureMap
        mTexture.ImportSollaTorTextureFile(fName, MapSizeX, MapSizeY, CellWidth, CellHeight, OriginX, OriginY)

        mDensityMap = New clsDensityMap
        mDensityMap = mTexture.GetDensityMap(0)
        ReDim mDenCoei(mDensityMap.DensityMapDimX, mDensityMap.DensityMapDimY, 8)

        Dim w As Int32
        ' The preview is 100 pixels per map unit with a floor of 1000 and no upper cap: a 25 × 12
        ' map gives 2500, and a 5 × 3 map gives max(1000, 500) = 1000.
        w = Math.Max(1000, Max(mDensityMap.MapHeight * 100, mDensityMap.MapWidth * 100))

        If mBitmapwithFrame Then
            mTextureBitmap = mTexture.DrawTextureImageWithFrame(0, w)
        Else
            mTextureBitmap = mTexture.DrawTextureImage(0, w)
        End If

    End Sub


    ''' <summary>
    ''' Only raises the flag; the loop sees it after the current pass, so the work items already
    ''' queued for that pass still complete and the redraw and events still happen.
    ''' </summary>
    Sub Abort()
        mAborted = True
    End Sub


    ''' <summary>
    ''' Returns True for every cell when cell-specific smoothing is off or no list has been set, so
    ''' callers can test each cell without checking the mode first.
    ''' </summary>
    Private Function IsSpecifiedCell(ByVal XID As Int32, ByVal YID As Int32) As Boolean
        If mSpecifyCellSmooth = False Then Return True
        If mSpecifiedCells Is Nothing Then Return True

        Dim i As Int32

        ' Linear scan of the list; an empty array has UBound -1, so the loop is skipped and every
        ' cell is rejected.
        For i = 0 To UBound(mSpecifiedCells)
            If XID = mSpecifiedCells(i).X And YID = mSpecifiedCells(i).Y Then Return True
        Next

        Return False
    End Function


    Private Sub RaisePatternGenerationEvent(ByVal CurrentStep As Int32, ByVal TotalStep As Int32)
        RaiseEvent SingleCellPatternGenerated(CurrentStep, TotalStep)
    End Sub

    ''' <summary>
    ''' Runs on the calling thread until the loop ends. Setup takes one of three routes: a full
    ''' rebuild when not cell-specific and the texture is missing or RegenerateDots is set; a
    ''' cell-specific route that ensures a texture and then regenerates or re-dithers only the
    ''' listed cells; otherwise the existing dots are kept as they are.
    ''' </summary>
    Sub MTStart()
        mAborted = False

        ' The coefficients must be ready before any EquivelentDensity call below, since that call
        ' reads mDenCoei through GetDensity.
        If mInnerSmooth Then Call CalculateDensityFunction()

        ' An existing texture gets the current map here, so dots that are kept are smoothed
        ' against the current densities; a texture built below gets the map through AddDensityMap
        ' instead.
        If Not mTexture Is Nothing Then mTexture.SetDensityMap(0, mDensityMap)

        ' The full route runs only when no texture exists yet or RegenerateDots is set; otherwise
        ' the existing dots go straight into smoothing.
        If Not SpecifyCellSmooth Then
            'Generate dots from scratch when selected
            If mTexture Is Nothing Or RegenerateDots Then

                ' Every earlier dot is discarded here; the new texture holds a single map under
                ' the key "D1", which the per-cell calls below address.
                mTexture = New clsTextureMap
                mTexture.MultiThreadEnabled = True
                Dim density, x, y As Double
                ' Twice the shape's projected radius, passed as the last argument of the
                ' generation calls; x and y are not used afterwards.
                density = 2 * mDensityMap.ShapeInfo.ProjectedRadius

                If mInnerSmooth Then
                    ' In the inner-smooth route the map is added with False, False and 1, and dots
                    ' are then placed one cell at a time from the sampled equivalent density.
                    mTexture.AddDensityMap("D1", mDensityMap, False, False, 1)

                    Dim i, j As Int32
                    For i = 0 To mDensityMap.DensityMapDimX
                        For j = 0 To mDensityMap.DensityMapDimY
                            ' EquivelentDensity averages the fitted polynomial over 100 × 100
                            ' points, so x reflects the neighbouring cells' influence and not just
                            ' this cell's flat value.
                            x = EquivelentDensity(i, j)

                            mTexture.RenewRandomDotInSingleCell("D1", i, j, x, True, density)

                            RaiseEvent SingleCellPatternGenerated(i, j)
                        Next
                    Next


                Else
                    ' In the plain route the map is added with True, True and the projected
                    ' diameter; if neither RandomizeDots nor Dither is set, the pattern stays as
                    ' AddDensityMap produced it.
                    mTexture.AddDensityMap("D1", mDensityMap, True, True, density)

                    ' RandomizeDots takes precedence over Dither: Random mode is used and
                    ' DitherFlag is ignored.
                    If RandomizeDots Then
                        mTexture.DitherMode = clsTextureMap.DitherTypes.Random
                        mTexture.Dither()
                    Else
                        If mDithering Then
                            mTexture.DitherMode = mDitherFlag
                            mTexture.Dither()
                        End If

                    End If

                End If
            End If

        Else
            'Check mTexture has been initiated... unless, Initiate one
            If mTexture Is Nothing Then
                ' The cell-specific route needs a full texture so that unlisted cells have dots;
                ' when none exists it is built exactly as in the full route.
                mTexture = New clsTextureMap
                mTexture.MultiThreadEnabled = True
                Dim density, x, y As Double
                density = 2 * mDensityMap.ShapeInfo.ProjectedRadius

                ' Same inner-smooth generation as the full route, covering every cell and not only
                ' the listed ones.
                If mInnerSmooth Then
                    mTexture.AddDensityMap("D1", mDensityMap, False, False, 1)

                    Dim i, j As Int32
                    For i = 0 To mDensityMap.DensityMapDimX
                        For j = 0 To mDensityMap.DensityMapDimY
                            x = EquivelentDensity(i, j)

                            mTexture.RenewRandomDotInSingleCell("D1", i, j, x, True, density)

                            RaiseEvent SingleCellPatternGenerated(i, j)
                        Next
                    Next


                Else
                    mTexture.AddDensityMap("D1", mDensityMap, True, True, density)

                    If RandomizeDots Then
                        mTexture.DitherMode = clsTextureMap.DitherTypes.Random
                        mTexture.Dither()
                    Else
                        If mDithering Then
                            mTexture.DitherMode = mDitherFlag
                            mTexture.Dither()
                        End If

                    End If

                End If

            End If


            'regenerate dots of specified cells
            If mRegenerateDots Then
                ' Only cells accepted by IsSpecifiedCell are regenerated; the dots of every other
                ' cell are left where they are.
                Dim density, x, y As Double
                density = 2 * mDensityMap.ShapeInfo.ProjectedRadius
                Dim i, j As Int32
                For i = 0 To mDensityMap.DensityMapDimX
                    For j = 0 To mDensityMap.DensityMapDimY
                        If IsSpecifiedCell(i, j) Then
                            ' Inner smoothing is tested first, so RandomizeDots has no effect on
                            ' regeneration while mInnerSmooth is on.
                            If mInnerSmooth Then

                                x = EquivelentDensity(i, j)

                                mTexture.RenewRandomDotInSingleCell("D1", i, j, x, True, density)

                                RaiseEvent SingleCellPatternGenerated(i, j)
                            Else
                                ' Random dots use the flat map value of the cell; otherwise
                                ' pattern 0 of the texture regenerates the cell from that same
                                ' flat value.
                                If RandomizeDots Then
                                    x = mDensityMap.GetSingleDensity(i, j)

                                    mTexture.RenewRandomDotInSingleCell("D1", i, j, x, True, density)

                                    RaiseEvent SingleCellPatternGenerated(i, j)
                                Else
                                    mTexture.GenerateSingleCellPatternbySpecifiedDensityValue(0, i, j, _
                                    mDensityMap.GetSingleDensity(i, j))

                                    RaiseEvent SingleCellPatternGenerated(i, j)
                                End If
                            End If
                        End If
                    Next
                Next


            Else
                ' Without regeneration, RandomizeDots only re-dithers the listed cells in place;
                ' with neither flag set, the dots are smoothed exactly as they were.
                If mRandomizeDot Then
                    'Randomize dots of specified cells
                    Dim i, j As Int32
                    For i = 0 To mDensityMap.DensityMapDimX
                        For j = 0 To mDensityMap.DensityMapDimY
                            If IsSpecifiedCell(i, j) Then mTexture.Dither(i, j, 0, 0)
                        Next
                    Next
                End If

            End If

        End If

        'display the initial dot pattern
        Dim w As Int32
        ' Preview width is 100 pixels per map unit clamped to 500–3000: a 2 × 4 map gives 400 →
        ' 500, a 40 × 10 map gives 4000 → 3000, and a 12 × 8 map gives 1200.
        w = Math.Max(500, Math.Min(3000, Max(mDensityMap.MapHeight * 100, mDensityMap.MapWidth * 100)))

        If mBitmapwithFrame Then
            mTextureBitmap = mTexture.DrawTextureImageWithFrame(0, w)
        Else
            mTextureBitmap = mTexture.DrawTextureImage(0, w)
        End If
        ' Raised after TextureImage already holds the first drawing, so handlers can display it at
        ' once.
        RaiseEvent InitPatternCreated()

        Dim prg As New Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase
        ' A new pool is created for each run and shut down after the loop, so no worker threads
        ' remain between runs.
        Dim SmartThreadPool1 As SmartThreadPool = New SmartThreadPool()

        '-- Start smooth iteration --
        mIteCnt = 0
        ' From here until the loop exits, SimTimeInterval values are staged instead of applied
        ' directly.
        mRunning = True

        ' Each pass takes a snapshot, queues the cells, waits, applies any staged interval,
        ' redraws, raises the pass event and checks the stop rule, in that order.
        While mAborted = False
            ' The snapshot is taken before any item of this pass is queued, so it shows the dots
            ' as they stood at the end of the previous pass.
            mDotPatternCopy = mTexture.GetPattern(0).Clone

            Dim i, j As Int32
            For i = 0 To mDensityMap.DensityMapDimX
                For j = 0 To mDensityMap.DensityMapDimY
                    If SpecifyCellSmooth Then
                        ' In cell-specific mode, unlisted cells get no work item in any pass; each
                        ' item receives its cell as a Point with the column in X and the row in Y.
                        If IsSpecifiedCell(i, j) Then SmartThreadPool1.QueueWorkItem(AddressOf DoWork, New Point(i, j))
                    Else
                        ' One item per cell in the grid, so a grid with DensityMapDimX = 4 and
                        ' DensityMapDimY = 2 queues 15 items per pass.
                        SmartThreadPool1.QueueWorkItem(AddressOf DoWork, New Point(i, j))
                    End If




                Next
            Next


            ' Blocks until every queued item has finished, so the interval swap and the redraw
            ' below never overlap a running item.
            SmartThreadPool1.WaitForIdle()

            ' A staged interval becomes active only here, between passes, and the staging slot is
            ' reset to -1.
            If mTempSimTimeInterval > 0 Then
                mSimTimeInterval = mTempSimTimeInterval
                mTempSimTimeInterval = -1
            End If

            w = Math.Max(500, Math.Min(3000, Max(mDensityMap.MapHeight * 100, mDensityMap.MapWidth * 100)))
            If mBitmapwithFrame Then
                mTextureBitmap = mTexture.DrawTextureImageWithFrame(0, w)
            Else
                mTextureBitmap = mTexture.DrawTextureImage(0, w)
            End If

            ' Raised before the counter moves, so the index reported matches the pass just drawn.
            RaiseEvent SingleIterationDone(mIteCnt)

            ' With mMaxIteNum = 3 the counter goes 0 → 1 → 2, and at 2 the test 3 >= 3 sets the
            ' flag, so exactly three passes run; any value of 1 or less stops after the first
            ' pass.
            Select Case mStopCondition
                Case StopConditions.MaxIteNum
                    If (mIteCnt + 1) >= mMaxIteNum Then
                        mAborted = True
                    Else
                        mIteCnt += 1
                    End If
                ' NoneStop only advances the counter; the loop then runs until Abort is called.
                Case StopConditions.NoneStop
                    mIteCnt += 1

            End Select

        End While

        ' Cleared before the pool is torn down, so any later SimTimeInterval set writes
        ' mSimTimeInterval directly.
        mRunning = False

        ' The loop always exits right after WaitForIdle, so the pool holds no pending work when it
        ' is shut down.
        SmartThreadPool1.Shutdown()
        SmartThreadPool1.Dispose()
        SmartThreadPool1 = Nothing

        ' Raised on the thread that called MTStart, after the pool is gone.
        RaiseEvent SmoothDone()
    End Sub

    ''' <summary>
    ''' Fills mDenCoei for every cell. In the flat case the eight shape terms are zeroed and the map
    ''' value goes into the constant term, so GetDensity returns that value anywhere in the cell and
    ''' the gradient is zero.
    ''' </summary>
    Private Sub CalculateDensityFunction()
        Dim i, j, k As Int32

        If mInnerSmooth Then
            Dim cof() As Double

            For i = 0 To mDensityMap.DensityMapDimX
                For j = 0 To mDensityMap.DensityMapDimY

                    ' The fit for each cell is independent, using only the neighbour densities
                    ' from the map, so the order in which cells are visited does not change the
                    ' result.
                    cof = CalculateDensityFunctionWithinCell(i, j)
                    For k = 0 To 8
                        mDenCoei(i, j, k) = cof(k)
                    Next
                Next
            Next

        Else
            For i = 0 To mDensityMap.DensityMapDimX
                For j = 0 To mDensityMap.DensityMapDimY
                    For k = 0 To 7
                        mDenCoei(i, j, k) = 0
                    Next
                    ' Term 8 is the constant, which GetDensity adds after all the polynomial
                    ' terms.
                    mDenCoei(i, j, 8) = mDensityMap.GetSingleDensity(i, j)
                Next
            Next
        End If

    End Sub

    ''' <summary>
    ''' Samples nine points on a 3 × 3 grid spanning the cell: four corners averaged from the four
    ''' cells that share each corner, four edge midpoints averaged from the corners at each end, and
    ''' the centre taken as the cell's own density. It then solves for the nine coefficients of a
    ''' polynomial that passes through all nine points, in a local frame centred on the cell.
    ''' </summary>
    Private Function CalculateDensityFunctionWithinCell(ByVal CellIDX As Int32, _
                                               ByVal CellIDY As Int32) As Double()

        'Values of all the subcells are defined as the average values of 4 values at the four corners
        'within each subcell. In order to job this, 3*3 sub-subcells are created within the each subcells.
        'All sub-subcell are assumed to be rectangular-shape. Considering the density is defined at center
        'of each cell, thus the value at the corner of the subcell
        'is the average of the density values of the 4 neighboring cells surrounding this cross point.
        'the coefficients of the density function is obtained by the bi-linear interpolation method.

        'Tranform coordinate system to (1) the lower-left corner as the origin (2) center of the subcell as
        'the origin (3) Normalized by the height and width of each subcell
        '(3) its a must tasks that the calculation should be well-prepared and the 3 type values should 
        'be clearified and memorized well:
        '(1) coef_0. i.e. the coefficient before the x=y=0, that is the value at the lower-left corner
        '(2) value at the center, and     (3) the average value of each subcell
        '------------------------------------------------------------------------


        'first set up a equation system to solve the each subcell's coefficients. the equation system 
        'should be both linear and non-linear at the same time 
        'Detemining matrix coefficients by the subcell's dimension
        Dim DH, DV As Double     'subcell width and height


        ' DH and DV equal the full cell width and height used by EquivelentDensity, multiplied by
        ' the axis orientation; a map 10 wide with DensityMapDimX = 4 and orientation 1 gives DH =
        ' 2, so the samples lie at x = -1, 0 and 1.
        DH = mDensityMap.XAxisOrientation * mDensityMap.MapWidth / (mDensityMap.DensityMapDimX + 1)
        DV = mDensityMap.YAxisOrientation * mDensityMap.MapHeight / (mDensityMap.DensityMapDimY + 1)

        ' Index = row × 3 + column of the 3 × 3 sample grid, with row 0 at -DV/2 and column 0 at
        ' -DH/2: 0 is one corner, 4 the centre and 8 the opposite corner.
        Dim CdValue() As Double     'cross point value
        ReDim CdValue(8)
        Dim TmpvalueMap(,) As Double         'array for calculating cross point value
        ReDim TmpvalueMap(2, 2)


        'Calculate the points' values 
        Dim tmpi, tmpj As Int32
        ' TmpvalueMap(tmpi + 1, tmpj + 1) holds the neighbour at offset (tmpi, tmpj); a neighbour
        ' outside the grid is replaced by the nearest in-grid cell along the violated axis, which
        ' repeats the edge values.
        For tmpi = -1 To 1
            For tmpj = -1 To 1
                If ((CellIDX + tmpi) < 0 Or (CellIDX + tmpi) > mDensityMap.DensityMapDimX) And
                        ((CellIDY + tmpj) < 0 Or (CellIDY + tmpj) > mDensityMap.DensityMapDimY) Then
                    ' Both offsets fall outside the grid, which only happens at a grid corner, so
                    ' the cell's own value is used.
                    TmpvalueMap(tmpi + 1, tmpj + 1) = mDensityMap.GetSingleDensity(CellIDX, CellIDY)

                ElseIf ((CellIDX + tmpi) >= 0 And (CellIDX + tmpi) <= mDensityMap.DensityMapDimX) And
                        ((CellIDY + tmpj) < 0 Or (CellIDY + tmpj) > mDensityMap.DensityMapDimY) Then
                    ' Only the row falls outside, so the row is clamped to the current cell; for
                    ' cell (0, 0), offset (1, -1) reads cell (1, 0).
                    TmpvalueMap(tmpi + 1, tmpj + 1) = mDensityMap.GetSingleDensity(CellIDX + tmpi, CellIDY)

                ElseIf ((CellIDX + tmpi) < 0 Or (CellIDX + tmpi) > mDensityMap.DensityMapDimX) And
                        ((CellIDY + tmpj) >= 0 And (CellIDY + tmpj) <= mDensityMap.DensityMapDimY) Then
                    ' Only the column falls outside, so the column is clamped; for cell (0, 0),
                    ' offset (-1, 1) reads cell (0, 1).
                    TmpvalueMap(tmpi + 1, tmpj + 1) = mDensityMap.GetSingleDensity(CellIDX, CellIDY + tmpj)

                Else
                    TmpvalueMap(tmpi + 1, tmpj + 1) = mDensityMap.GetSingleDensity(CellIDX + tmpi, CellIDY + tmpj)

                End If
            Next
        Next

        'Calculate all subcell's average values (i.e. value of the center of the subcell)
        For tmpi = 0 To 1
            For tmpj = 0 To 1
                ' Each corner is the mean of the 2 × 2 block of cells that meet there; tmpj * 6 +
                ' tmpi * 2 sends (0,0)→0, (1,0)→2, (0,1)→6 and (1,1)→8, and neighbour densities 1,
                ' 2, 3 and 4 give 2.5.
                CdValue(tmpj * 6 + tmpi * 2) = (TmpvalueMap(tmpi, tmpj) +
                                                TmpvalueMap(tmpi + 1, tmpj) +
                                                TmpvalueMap(tmpi, tmpj + 1) +
                                                TmpvalueMap(tmpi + 1, tmpj + 1)) / 4
            Next
        Next

        'Calculate corner values
        CdValue(1) = (CdValue(0) + CdValue(2)) / 2
        ' Each edge midpoint, index 1 included, is the plain average of the two corners at the
        ' ends of that edge, so no cell values are read beyond those used for the corners.
        CdValue(3) = (CdValue(0) + CdValue(6)) / 2
        CdValue(5) = (CdValue(2) + CdValue(8)) / 2
        CdValue(7) = (CdValue(6) + CdValue(8)) / 2
        ' The centre sample is the cell's own density, not an average, so the fitted surface
        ' passes exactly through the cell value at its centre.
        CdValue(4) = TmpvalueMap(1, 1)

        'Calculate discrete points' coordinates 
        Dim Px(8), Py(8) As Double
        ' The coordinates follow the same row-major order as CdValue, stepping x by DH/2 across
        ' each row and y by DV/2 between rows.
        Px(0) = -DH / 2 : Py(0) = -DV / 2
        Px(1) = 0 : Py(1) = -DV / 2
        Px(2) = DH / 2 : Py(2) = -DV / 2
        Px(3) = -DH / 2 : Py(3) = 0
        Px(4) = 0 : Py(4) = 0
        Px(5) = DH / 2 : Py(5) = 0
        Px(6) = -DH / 2 : Py(6) = DV / 2
        Px(7) = 0 : Py(7) = DV / 2
        Px(8) = DH / 2 : Py(8) = DV / 2

        '' Solve-prepare: Construct the generalized inverse matrix and the vector
        Dim GInvM As New clsMatrix2D(8, 8)
        ' Nine sample points and nine basis terms give a square system that is solved directly
        ' rather than fitted by least squares.
        Dim GDataV As New clsMatrix1D(8)

        Dim tmp As Int32     'temporary int (acts like a counter)

        For tmp = 0 To 8

            ' LUSolveLE reads Expression(column, row), so row tmp is the equation of sample
            ' point tmp and column r holds its basis term r; column 8 is the constant term.
            GInvM.Expression(0, tmp) = Px(tmp)       '1 order
            GInvM.Expression(1, tmp) = Py(tmp)       '1 order
            ' The basis is 1, x, y, xy, x², y², x²y, xy² and x²y², which fits a 3 × 3 grid
            ' uniquely as long as DH and DV are non-zero.
            GInvM.Expression(2, tmp) = GInvM.Expression(0, tmp) * GInvM.Expression(1, tmp)     '2 order
            GInvM.Expression(3, tmp) = GInvM.Expression(0, tmp) ^ 2       '2 order
            GInvM.Expression(4, tmp) = GInvM.Expression(1, tmp) ^ 2       '2 order
            GInvM.Expression(5, tmp) = GInvM.Expression(3, tmp) * GInvM.Expression(1, tmp)   '3 order
            GInvM.Expression(6, tmp) = GInvM.Expression(0, tmp) * GInvM.Expression(4, tmp)       '3 order
            ' The term (xy)² equals x²y², which matches the coefficient 7 term used by GetDensity.
            GInvM.Expression(7, tmp) = (GInvM.Expression(2, tmp)) ^ 2        '4 order
            ' At the centre sample every other term is zero and only this 1 remains, so the solved
            ' constant term always equals CdValue(4), the cell's own density.
            GInvM.Expression(8, tmp) = 1

        Next

        For tmp = 0 To 8
            GDataV.Expression(tmp) = CdValue(tmp)     'densities
        Next

        ' The coefficients are read back from GDataV afterwards, so the solve leaves its result in
        ' that vector in place of the sample densities.
        GInvM.LUSolveLE(GDataV)

        'Store the solved coefficients
        Dim SubcellCof(8) As Double
        ' The order of the returned coefficients matches the columns of GInvM, which is the term
        ' order GetDensity uses.
        For tmp = 0 To 8
            SubcellCof(tmp) = GDataV.Expression(tmp)
        Next

        Return SubcellCof

    End Function

    ''' <summary>
    ''' Midpoint-rule average over a 100 × 100 grid of sub-cells, which costs 10,000 GetDensity
    ''' calls per cell. Because GetDensity clamps negative values to zero first, the result is never
    ''' negative and can be higher than the exact average of an unclamped fit.
    ''' </summary>
    Private Function EquivelentDensity(ByVal CellIDX As Int32, _
        ByVal CellIDY As Int32) As Double

        Dim CellWidth, CellHeight As Double

        'this algrithm is tedious but reliable. it calculates the equivelent 
        'density in a single rectangular cell encloses by (XcL1<XcL2<XcuR1<XcuR2;YcuL1<YcuL2<YcdR1<YcdR2)
        'in counter-clockwise order begining from up-left corner
        'first the cell is divided in to mNc*mNc sub cells then the 
        'all sub cells' density value at center is summed and averaged to deterime the 
        'equivelent density value of the cell.

        Dim Nc1 As Int32 = 100
        ' The two counts set the grid resolution in x and y separately; cost grows with their
        ' product.
        Dim Nc2 As Int32 = 100

        ' Offsets run from -CellWidth/2 + DX/2 to CellWidth/2 - DX/2, so samples never lie on the
        ' cell edge; a cell 2 wide gives DX = 0.02 and offsets from -0.99 to 0.99.
        CellWidth = mDensityMap.MapWidth / (mDensityMap.DensityMapDimX + 1)
        CellHeight = mDensityMap.MapHeight / (mDensityMap.DensityMapDimY + 1)

        Dim DX, DY As Double
        DX = CellWidth / Nc1
        DY = CellHeight / Nc2

        Dim x As Double    'Equivelent density
        x = 0
        Dim i1, i2 As Int32        'Dummy counters

        For i1 = 0 To Nc1 - 1
            For i2 = 0 To Nc2 - 1
                x = x + GetDensity(CellIDX, CellIDY, (i1 + 0.5) * DX - CellWidth / 2, _
                            (i2 + 0.5) * DY - CellHeight / 2)
            Next
        Next
        ' The sum is divided by 100 × 100 = 10,000, which turns the total into the average density
        ' of the cell.
        x = x / (Nc1 * Nc2)

        Return x

    End Function


    ''' <summary>
    ''' Evaluates the cell polynomial at offset (dx, dy) from the cell centre; with flat
    ''' coefficients it returns the map value at any offset.
    ''' </summary>
    Private Function GetDensity(ByVal CellIDX As Int32, ByVal CellIDY As Int32, _
                                ByVal dx As Double, ByVal dy As Double) As Double
        Dim Value As Double
        Value = mDenCoei(CellIDX, CellIDY, 0) * dx + mDenCoei(CellIDX, CellIDY, 1) * dy + _
                mDenCoei(CellIDX, CellIDY, 2) * dx * dy + mDenCoei(CellIDX, CellIDY, 3) * dx ^ 2 + _
                mDenCoei(CellIDX, CellIDY, 4) * dy ^ 2 + mDenCoei(CellIDX, CellIDY, 5) * dx ^ 2 * dy + _
                mDenCoei(CellIDX, CellIDY, 6) * dx * dy ^ 2 + mDenCoei(CellIDX, CellIDY, 7) * dx ^ 2 * dy ^ 2 + _
                mDenCoei(CellIDX, CellIDY, 8)

        ' The fit can dip below zero between sample points where neighbour densities change
        ' sharply, and the clamp keeps the returned density at zero or above.
        If Value < 0 Then Value = 0


        Return Value

    End Function

    ''' <summary>
    ''' Cutoff radius for dot interactions. Substituting InitSep gives factor × R / √density, where
    ''' R is the projected radius, so CellArea cancels out; density 0.25, R = 1 and factor 2 give 4.
    ''' </summary>
    Private Function Rcut(ByVal density As Double, ByVal shapeinfo As clsShapeInfo, ByVal CellArea As Double) As Double
        ' Near-zero density would make InitSep zero and the division infinite, so the square root
        ' of the cell area is returned instead, which is the side of a square cell of that area.
        If density <= 0.00001 Then Return CellArea ^ 0.5

        ' Held as a Single, so mRcutFactor is rounded to single precision before use.
        Dim factor As Single = mRcutFactor

        Dim InitSep As Double
        InitSep = density * CellArea / shapeinfo.ProjectedRadius ^ 2
        Rcut = factor * Math.Sqrt(CellArea / InitSep)
    End Function

    ''' <summary>
    ''' Bounds are inclusive and may be given in either order, since Min and Max are taken, so a
    ''' point lying exactly on a wall counts as inside.
    ''' </summary>
    Private Function InBox(ByVal Pos As struVector, ByVal Xleft As Double, ByVal Xright As Double,
                ByVal Yup As Double, ByVal Ydown As Double) As Boolean

        If Pos.X >= Math.Min(Xleft, Xright) AndAlso _
            Pos.X <= Math.Max(Xleft, Xright) AndAlso _
            Pos.Y >= Math.Min(Ydown, Yup) AndAlso _
            Pos.Y <= Math.Max(Ydown, Yup) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same inclusive test for struPoint positions, used by WallReflection_New.
    ''' </summary>
    Private Function InBox(ByVal Pos As struPoint, ByVal Xleft As Double, ByVal Xright As Double,
            ByVal Yup As Double, ByVal Ydown As Double) As Boolean

        If Pos.X >= Math.Min(Xleft, Xright) AndAlso _
            Pos.X <= Math.Max(Xleft, Xright) AndAlso _
            Pos.Y >= Math.Min(Ydown, Yup) AndAlso _
            Pos.Y <= Math.Max(Ydown, Yup) Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Returns the decay constant Fc = -ln(residue) / Rc, chosen so that exp(-Fc × Rc) equals the
    ''' residue: at the cutoff the force has dropped to that fraction; residue 0.01 and Rc = 4 give
    ''' Fc ≈ 1.151.
    ''' </summary>
    Private Function ForceControlParameter(ByVal Rc As Double) As Double
        Dim tmpResidueForce As Double

        If mAnnealing Then
            ' Annealing adds (step - min(step, pass)) × increment, so the boost shrinks linearly
            ' and stays zero once mIteCnt reaches mAnnealingStep; a larger residue gives a smaller
            ' Fc and a longer force reach.
            tmpResidueForce = mResidueForce +
                              (mAnnealingStep - Math.Min(mAnnealingStep, mIteCnt)) * mAnnealingIncrement

        Else
            tmpResidueForce = mResidueForce

        End If


        ForceControlParameter = -1 * Math.Log(tmpResidueForce) / Rc
    End Function

    ''' <summary>
    ''' Returns the unit vector pointing from rDot to cDot, scaled by exp(-Fc × distance), so cDot
    ''' is pushed away from rDot; distance 1 with Fc = 1.151 gives a magnitude of about 0.316.
    ''' </summary>
    Private Function ForceWithAssignedFc(ByVal cDot As clsDot, ByVal rDot As clsDot, ByVal Fc As Double) As struVector
        Dim CenterDis As New struVector(cDot.X - rDot.X, cDot.Y - rDot.Y, 0)
        Dim x As Double
        x = -1 * CenterDis.Length * Fc
        ForceWithAssignedFc = CenterDis * Math.Exp(x) / CenterDis.Length
    End Function

    Private Function CalculateDensityForce(ByVal CellIDX As Int32, ByVal CellIDY As Int32,
                           ByVal dx As Double, ByVal dy As Double) As struVector
        ' Starts from the gradient of the fitted density at (dx, dy), which points toward
        ' increasing density.
        CalculateDensityForce = DerivativeDensityFunction(CellIDX, CellIDY, dx, dy)
        ' After normalizing, the force magnitude is always mDenseForce, no matter how steep the
        ' gradient is.
        CalculateDensityForce.Normalize()
        CalculateDensityForce = mDenseForce * CalculateDensityForce
    End Function

    ''' <summary>
    ''' Analytic partial derivatives of the GetDensity polynomial, without its clamp; for flat
    ''' coefficients both components are zero.
    ''' </summary>
    Private Function DerivativeDensityFunction(ByVal CellIDX As Int32, ByVal CellIDY As Int32,
                           ByVal dx As Double, ByVal dy As Double) As struVector
        ' d/dx of c0·x + c2·xy + c3·x² + c5·x²y + c6·xy² + c7·x²y² gives c0 + c2·y + 2c3·x +
        ' 2c5·xy + c6·y² + 2c7·xy².
        DerivativeDensityFunction.X = mDenCoei(CellIDX, CellIDY, 0) + mDenCoei(CellIDX, CellIDY, 2) * dy + _
                                        2 * mDenCoei(CellIDX, CellIDY, 3) * dx + _
                                        2 * mDenCoei(CellIDX, CellIDY, 5) * dx * dy + _
                                        mDenCoei(CellIDX, CellIDY, 6) * dy ^ 2 + _
                                        2 * mDenCoei(CellIDX, CellIDY, 7) * dx * dy ^ 2
        ' d/dy of the same polynomial gives c1 + c2·x + 2c4·y + c5·x² + 2c6·xy + 2c7·x²y.
        DerivativeDensityFunction.Y = mDenCoei(CellIDX, CellIDY, 1) + mDenCoei(CellIDX, CellIDY, 2) * dx + _
                        2 * mDenCoei(CellIDX, CellIDY, 4) * dy + _
                        mDenCoei(CellIDX, CellIDY, 5) * dx ^ 2 + _
                        2 * mDenCoei(CellIDX, CellIDY, 6) * dx * dy + _
                        2 * mDenCoei(CellIDX, CellIDY, 7) * (dx ^ 2) * dy
    End Function

    ''' <summary>
    ''' Moves Dot by Path while keeping it in the rectangle. Each round finds where the path's line
    ''' meets each wall line ahead of the start and takes the nearest hit. If the path is longer,
    ''' the path is cut to the remaining length and redirected: toward the centre at a corner, with
    ''' X flipped at a side wall or Y flipped at a top or bottom wall; a final mirror catches
    ''' whatever is still outside.
    ''' </summary>
    Private Sub WallReflection(ByRef Dot As clsDot, ByVal Path As struVector,
                ByVal Xleft As Double, ByVal Xright As Double,
                ByVal Yup As Double, ByVal Ydown As Double)

        ' ReturnPos ends up as the final position; OriPos and Path are advanced to the last wall
        ' hit and the remaining leg on each round.
        Dim ReturnPos As New struVector
        Dim OriPos As New struVector(Dot.X, Dot.Y, 0)
        Dim finished As Boolean = False

        'Trying...Block
        Do While finished = False
            ' The untruncated end point is tried first; if it is already inside, no wall work is
            ' done.
            ReturnPos.X = OriPos.X + Path.X
            ReturnPos.Y = OriPos.Y + Path.Y
            ReturnPos.Z = 0
            If InBox(ReturnPos, Xleft, Xright, Yup, Ydown) Then

                finished = True
                Exit Do
            End If

            'Try if getting into the box after path-truncating
            Dim CrsPosition(3) As struVector '0=Xleft;1=Xright;2=Yup;3=Ydown
            Dim Distance() As Double   'distance to rectangle walls--(0=Xleft;1=Xright;2=Yup;3=Ydown)
            Dim MinDistance As Double   'minumum distance to wall
            Dim MinIndex As Int32       'Record the nearby Index
            ' Walls are indexed 0 = Xleft, 1 = Xright, 2 = Yup, 3 = Ydown, and 1E+20 serves as a
            ' "no hit" sentinel that always loses the nearest-wall search.
            Dim TruncatedPath As struVector 'truncated path

            'When Path is not parallel to these walls.... "filter one questionable condition"
            If Not Path.X = 0 Then
                ' Intersects the infinite vertical line x = Xleft with the line of the path; the
                ' hit may lie outside the wall's Y range, since only distance along the path is
                ' compared.
                CrsPosition(0).X = Xleft
                CrsPosition(0).Y = Path.Y / Path.X * (Xleft - OriPos.X) + OriPos.Y
                CrsPosition(0).Z = 0
                Dim ActualDis As Double
                ActualDis = Math.Sqrt((CrsPosition(0).X - OriPos.X) ^ 2 + (CrsPosition(0).Y - OriPos.Y) ^ 2)
                Dim CrossDirection As struVector
                CrossDirection = Path
                CrossDirection.Normalize()
                Dim CrossPoint As struVector
                ' Walking the hit distance along the path's own direction lands back on the hit
                ' only when the hit is ahead of OriPos; a hit behind it misses by about twice that
                ' distance and is rejected below.
                CrossPoint = ActualDis * CrossDirection + OriPos

                Dim Error1 As Double
                Error1 = Math.Sqrt((CrsPosition(0).X - CrossPoint.X) ^ 2 + (CrsPosition(0).Y - CrossPoint.Y) ^ 2)
                If Error1 > 0.0000001 Then
                    CrsPosition(0).X = 1 * 10 ^ 20
                    CrsPosition(0).Y = 1 * 10 ^ 20
                End If
            Else
                ' A vertical path meets this wall only when it already lies on it; then the hit is
                ' the end point clamped to the wall's Y range, and any other vertical path gets
                ' the sentinel.
                If OriPos.X = Xleft Then
                    CrsPosition(0).X = Xleft
                    CrsPosition(0).Y = OriPos.Y + Path.Y
                    CrsPosition(0).Z = 0
                    If CrsPosition(0).Y > Max(Yup, Ydown) Then
                        CrsPosition(0).Y = Max(Yup, Ydown)
                    ElseIf CrsPosition(0).Y < Min(Yup, Ydown) Then
                        CrsPosition(0).Y = Min(Yup, Ydown)
                    End If

                    Dim ActualDis As Double
                    ActualDis = Math.Sqrt((CrsPosition(0).X - OriPos.X) ^ 2 + (CrsPosition(0).Y - OriPos.Y) ^ 2)
                    Dim CrossDirection As struVector
                    CrossDirection = Path
                    CrossDirection.Normalize()
                    Dim CrossPoint As struVector
                    CrossPoint = ActualDis * CrossDirection + OriPos

                    Dim Error1 As Double
                    Error1 = Math.Sqrt((CrsPosition(0).X - CrossPoint.X) ^ 2 + (CrsPosition(0).Y - CrossPoint.Y) ^ 2)
                    If Error1 > 0.0000001 Then
                        CrsPosition(0).X = 1 * 10 ^ 20
                        CrsPosition(0).Y = 1 * 10 ^ 20
                    End If
                Else
                    CrsPosition(0).X = 1 * 10 ^ 20
                    CrsPosition(0).Y = 1 * 10 ^ 20
                    CrsPosition(0).Z = 0
                End If


            End If


            'When Path is not parallel to these walls...
            If Not Path.X = 0 Then
                ' Same test as for Xleft, for the line x = Xright.
                CrsPosition(1).X = Xright
                CrsPosition(1).Y = Path.Y / Path.X * (Xright - OriPos.X) + OriPos.Y
                CrsPosition(1).Z = 0
                Dim ActualDis As Double
                ActualDis = Math.Sqrt((CrsPosition(1).X - OriPos.X) ^ 2 + (CrsPosition(1).Y - OriPos.Y) ^ 2)
                Dim CrossDirection As struVector
                CrossDirection = Path
                CrossDirection.Normalize()
                Dim CrossPoint As struVector
                CrossPoint = ActualDis * CrossDirection + OriPos

                Dim Error1 As Double
                Error1 = Math.Sqrt((CrsPosition(1).X - CrossPoint.X) ^ 2 + (CrsPosition(1).Y - CrossPoint.Y) ^ 2)
                If Error1 > 0.0000001 Then
                    CrsPosition(1).X = 1 * 10 ^ 20
                    CrsPosition(1).Y = 1 * 10 ^ 20
                End If
            Else
                If OriPos.X = Xright Then
                    CrsPosition(1).X = Xright
                    CrsPosition(1).Y = OriPos.Y + Path.Y
                    CrsPosition(1).Z = 0
                    If CrsPosition(1).Y > Max(Yup, Ydown) Then
                        CrsPosition(1).Y = Max(Yup, Ydown)
                    ElseIf CrsPosition(1).Y < Min(Yup, Ydown) Then
                        CrsPosition(1).Y = Min(Yup, Ydown)
                    End If

                    Dim ActualDis As Double
                    ActualDis = Math.Sqrt((CrsPosition(1).X - OriPos.X) ^ 2 + (CrsPosition(1).Y - OriPos.Y) ^ 2)
                    Dim CrossDirection As struVector
                    CrossDirection = Path
                    CrossDirection.Normalize()
                    Dim CrossPoint As struVector
                    CrossPoint = ActualDis * CrossDirection + OriPos

                    Dim Error1 As Double
                    Error1 = Math.Sqrt((CrsPosition(1).X - CrossPoint.X) ^ 2 + (CrsPosition(1).Y - CrossPoint.Y) ^ 2)
                    If Error1 > 0.0000001 Then
                        CrsPosition(1).X = 1 * 10 ^ 20
                        CrsPosition(1).Y = 1 * 10 ^ 20
                    End If
                Else
                    CrsPosition(1).X = 1 * 10 ^ 20
                    CrsPosition(1).Y = 1 * 10 ^ 20
                    CrsPosition(1).Z = 0
                End If


            End If

            'When Path is not parallel to these walls...
            If Not Path.Y = 0 Then
                ' Same test for the horizontal line y = Yup, solving for X instead, with a
                ' horizontal path handled by the Else branch.
                CrsPosition(2).X = Path.X / Path.Y * (Yup - OriPos.Y) + OriPos.X
                CrsPosition(2).Y = Yup
                CrsPosition(2).Z = 0
                Dim ActualDis As Double
                ActualDis = Math.Sqrt((CrsPosition(2).X - OriPos.X) ^ 2 + (CrsPosition(2).Y - OriPos.Y) ^ 2)
                Dim CrossDirection As struVector
                CrossDirection = Path
                CrossDirection.Normalize()
                Dim CrossPoint As struVector
                CrossPoint = ActualDis * CrossDirection + OriPos

                Dim Error1 As Double
                Error1 = Math.Sqrt((CrsPosition(2).X - CrossPoint.X) ^ 2 + (CrsPosition(2).Y - CrossPoint.Y) ^ 2)
                If Error1 > 0.0000001 Then
                    CrsPosition(2).X = 1 * 10 ^ 20
                    CrsPosition(2).Y = 1 * 10 ^ 20
                End If
            Else
                ' A horizontal path meets this wall only when it already lies on it, with X
                ' clamped to the wall's range.
                If OriPos.Y = Yup Then
                    CrsPosition(2).X = OriPos.X + Path.X
                    CrsPosition(2).Y = Yup
                    CrsPosition(2).Z = 0
                    If CrsPosition(2).X > Max(Xleft, Xright) Then
                        CrsPosition(2).X = Max(Xleft, Xright)
                    ElseIf CrsPosition(2).X < Min(Xleft, Xright) Then
                        CrsPosition(2).X = Min(Xleft, Xright)
                    End If

                    Dim ActualDis As Double
                    ActualDis = Math.Sqrt((CrsPosition(2).X - OriPos.X) ^ 2 + (CrsPosition(2).Y - OriPos.Y) ^ 2)
                    Dim CrossDirection As struVector
                    CrossDirection = Path
                    CrossDirection.Normalize()
                    Dim CrossPoint As struVector
                    CrossPoint = ActualDis * CrossDirection + OriPos

                    Dim Error1 As Double
                    Error1 = Math.Sqrt((CrsPosition(2).X - CrossPoint.X) ^ 2 + (CrsPosition(2).Y - CrossPoint.Y) ^ 2)
                    If Error1 > 0.0000001 Then
                        CrsPosition(2).X = 1 * 10 ^ 20
                        CrsPosition(2).Y = 1 * 10 ^ 20
                    End If
                Else
                    CrsPosition(2).X = 1 * 10 ^ 20
                    CrsPosition(2).Y = 1 * 10 ^ 20
                    CrsPosition(2).Z = 0
                End If

            End If

            'When Path is not parallel to these walls...
            If Not Path.Y = 0 Then
                ' Same test for the horizontal line y = Ydown.
                CrsPosition(3).X = Path.X / Path.Y * (Ydown - OriPos.Y) + OriPos.X
                CrsPosition(3).Y = Ydown
                CrsPosition(3).Z = 0
                Dim ActualDis As Double
                ActualDis = Math.Sqrt((CrsPosition(3).X - OriPos.X) ^ 2 + (CrsPosition(3).Y - OriPos.Y) ^ 2)
                Dim CrossDirection As struVector
                CrossDirection = Path
                CrossDirection.Normalize()
                Dim CrossPoint As struVector
                CrossPoint = ActualDis * CrossDirection + OriPos

                Dim Error1 As Double
                Error1 = Math.Sqrt((CrsPosition(3).X - CrossPoint.X) ^ 2 + (CrsPosition(3).Y - CrossPoint.Y) ^ 2)
                If Error1 > 0.0000001 Then
                    CrsPosition(3).X = 1 * 10 ^ 20
                    CrsPosition(3).Y = 1 * 10 ^ 20
                End If
            Else
                If OriPos.Y = Ydown Then
                    CrsPosition(3).X = OriPos.X + Path.X
                    CrsPosition(3).Y = Ydown
                    CrsPosition(3).Z = 0
                    If CrsPosition(3).X > Max(Xleft, Xright) Then
                        CrsPosition(3).X = Max(Xleft, Xright)
                    ElseIf CrsPosition(3).X < Min(Xleft, Xright) Then
                        CrsPosition(3).X = Min(Xleft, Xright)
                    End If
                    Dim ActualDis As Double
                    ActualDis = Math.Sqrt((CrsPosition(3).X - OriPos.X) ^ 2 + (CrsPosition(3).Y - OriPos.Y) ^ 2)
                    Dim CrossDirection As struVector
                    CrossDirection = Path
                    CrossDirection.Normalize()
                    Dim CrossPoint As struVector
                    CrossPoint = ActualDis * CrossDirection + OriPos

                    Dim Error1 As Double
                    Error1 = Math.Sqrt((CrsPosition(3).X - CrossPoint.X) ^ 2 + (CrsPosition(3).Y - CrossPoint.Y) ^ 2)
                    If Error1 > 0.0000001 Then
                        CrsPosition(3).X = 1 * 10 ^ 20
                        CrsPosition(3).Y = 1 * 10 ^ 20
                    End If
                Else
                    CrsPosition(3).X = 1 * 10 ^ 20
                    CrsPosition(3).Y = 1 * 10 ^ 20
                    CrsPosition(3).Z = 0
                End If
            End If
            'fills the distance
            ReDim Distance(3)
            ' Distances are measured from OriPos to each candidate hit; sentinel hits give
            ' distances near 1E+20.
            Dim tmp As Int32
            For tmp = 0 To 3
                Distance(tmp) = Math.Sqrt((CrsPosition(tmp).X - OriPos.X) ^ 2 + _
                                (CrsPosition(tmp).Y - OriPos.Y) ^ 2)
                ' A zero distance means the dot is sitting on that wall, usually the one it just
                ' reflected from, so that wall is excluded to keep the next round from hitting it
                ' again at once.
                If Distance(tmp) = 0 Then Distance(tmp) = 1 * 10 ^ 20
            Next

            'minumum-distance wall
            MinIndex = 0
            ' On a tie the lower wall index wins, because only a strictly smaller distance
            ' replaces the current choice.
            MinDistance = Distance(0)
            For tmp = 1 To 3
                If Distance(tmp) < MinDistance Then
                    MinDistance = Distance(tmp)
                    MinIndex = tmp
                End If
            Next

            'Judge the step.... to see if it is requied to truncate the path
            'true=continue false=stop
            If Math.Abs(Path.Length - Distance(MinIndex)) <= 1.0E-06 Then
                ' The path ends on the wall within 1E-06, so the hit point is taken as the final
                ' position without reflecting.
                finished = True     'Don't need truncation
                ReturnPos.X = CrsPosition(MinIndex).X
                ReturnPos.Y = CrsPosition(MinIndex).Y

            ElseIf Distance(MinIndex) < Path.Length Then
                ' A hit that lies on a vertical and a horizontal wall at the same time is a
                ' corner.
                If (Math.Abs(CrsPosition(MinIndex).X - Xleft) < 0.0000001) OrElse (Math.Abs(CrsPosition(MinIndex).X - Xright) < 0.0000001) Then
                    If (Math.Abs(CrsPosition(MinIndex).Y - Yup) < 0.0000001) OrElse (Math.Abs(CrsPosition(MinIndex).Y - Ydown) < 0.0000001) Then
                        ' At a corner the rest of the path is sent straight toward the rectangle
                        ' centre; starting from (0, 0) in a 2 × 2 box the direction is (0.707,
                        ' 0.707).
                        Dim Dir As New struVector((Xleft + Xright) / 2 - CrsPosition(MinIndex).X, (Yup + Ydown) / 2 - CrsPosition(MinIndex).Y, 0)
                        Dir.Normalize()
                        TruncatedPath = (Path.Length - Distance(MinIndex)) * Dir

                        OriPos.X = CrsPosition(MinIndex).X
                        OriPos.Y = CrsPosition(MinIndex).Y

                        ' Skips the side-wall and top/bottom-wall branches below, which would
                        ' otherwise overwrite the centre-bound leg.
                        GoTo JumpPoint1

                    End If
                End If


                'Truncated path
                If (Math.Abs(CrsPosition(MinIndex).X - Xleft) < 0.0000001) OrElse (Math.Abs(CrsPosition(MinIndex).X - Xright) < 0.0000001) Then
                    ' The remaining leg keeps the path direction with length Path.Length minus the
                    ' hit distance; a path 1.0 long with a hit at 0.3 leaves 0.7.
                    Dim Dir As struVector
                    Dir = Path
                    Dir.Normalize()
                    TruncatedPath = (Path.Length - Distance(MinIndex)) * Dir
                    'Reverse when it cross the box edges.....?
                    If InBox(OriPos, Xleft, Xright, Yup, Ydown) Then
                        ' Only a start inside the box is reflected, by flipping the X component at
                        ' a side wall; a start outside keeps heading the same way.
                        TruncatedPath.X = -1 * TruncatedPath.X
                    End If

                    OriPos.X = CrsPosition(MinIndex).X
                    OriPos.Y = CrsPosition(MinIndex).Y

                ElseIf (Math.Abs(CrsPosition(MinIndex).Y - Yup) < 0.0000001) OrElse (Math.Abs(CrsPosition(MinIndex).Y - Ydown) < 0.0000001) Then
                    ' At a top or bottom wall the Y component is flipped instead, under the same
                    ' rule for a start inside the box.
                    Dim Dir As struVector
                    Dir = Path
                    Dir.Normalize()
                    TruncatedPath = (Path.Length - Distance(MinIndex)) * Dir

                    ' The inside test uses the start of this leg, which is still the previous
                    ' OriPos at this point.
                    If InBox(OriPos, Xleft, Xright, Yup, Ydown) Then
                        TruncatedPath.Y = -1 * TruncatedPath.Y
                    End If

                    OriPos.X = CrsPosition(MinIndex).X
                    OriPos.Y = CrsPosition(MinIndex).Y

                Else
                    ' A hit that matches no wall within tolerance continues straight from the hit
                    ' point without any flip.
                    Dim Dir As struVector
                    Dir = Path
                    Dir.Normalize()
                    TruncatedPath = (Path.Length - Distance(MinIndex)) * Dir

                    OriPos.X = CrsPosition(MinIndex).X
                    OriPos.Y = CrsPosition(MinIndex).Y
                End If


            ElseIf (Distance(MinIndex) > Path.Length) Then

                ' The path ends before the nearest forward wall although its end is outside, which
                ' happens for a start outside the box; coordinates of OriPos that lie on a wall
                ' are kept exactly on that wall.
                If Math.Abs(OriPos.X - Xleft) < 0.00001 Then
                    ReturnPos.X = Xleft
                End If

                If Math.Abs(OriPos.X - Xright) < 0.00001 Then
                    ReturnPos.X = Xright
                End If

                If Math.Abs(OriPos.Y - Yup) < 0.00001 Then
                    ReturnPos.Y = Yup
                End If

                If Math.Abs(OriPos.Y - Ydown) < 0.00001 Then
                    ReturnPos.Y = Ydown
                End If

                'return...never occur 
                finished = True

            End If
' Every round that does not finish passes through here, so the next round starts from the hit
' point with the remaining leg.
JumpPoint1:
            ' Rounds that finish also reach this assignment, but the loop test then ends the loop
            ' without using Path again.
            Path = TruncatedPath
        Loop
        'Trying...End Block

        'True-reflection - At this step, the position is not within the box and it's reflacted symmetrically to keep it inside the box
        If Not InBox(ReturnPos, Xleft, Xright, Yup, Ydown) Then
            'X reflect
            If ReturnPos.X < Math.Min(Xleft, Xright) Then
                ' Mirrors across the nearer X bound: with bounds 0 and 1, X = -0.3 becomes 0.3 and
                ' X = 1.2 becomes 0.8.
                ReturnPos.X = 2 * Math.Min(Xleft, Xright) - ReturnPos.X
            ElseIf ReturnPos.X > Math.Max(Xleft, Xright) Then
                ReturnPos.X = 2 * Math.Max(Xleft, Xright) - ReturnPos.X
            End If

            'Y reflect
            If ReturnPos.Y < Math.Min(Yup, Ydown) Then
                ' Y is mirrored the same way across the bound it passed, independently of X.
                ReturnPos.Y = 2 * Math.Min(Yup, Ydown) - ReturnPos.Y
            ElseIf ReturnPos.Y > Math.Max(Yup, Ydown) Then
                ReturnPos.Y = 2 * Math.Max(Yup, Ydown) - ReturnPos.Y
            End If
        End If

        ' The position is written back field by field into the dot passed in.
        Dot.X = ReturnPos.X
        Dot.Y = ReturnPos.Y
    End Sub

    ''' <summary>
    ''' Deep copy made by a binary serialization round trip; it succeeds only when every object
    ''' reachable from the fields can be serialized, which the Serializable attribute on the class
    ''' permits for this type.
    ''' </summary>
    Function Clone() As clsMDSmooth
        Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim ms As New System.IO.MemoryStream

        bf.Serialize(ms, Me)
        ' The stream is rewound so that Deserialize reads from the first byte written.
        ms.Position = 0

        Return CType(bf.Deserialize(ms), clsMDSmooth)
    End Function

    ''' <summary>
    ''' struPoint version of the wall logic. Each round intersects the step segment with the four
    ''' wall segments and reflects off the nearest one, turning toward the centre at a corner or
    ''' adding twice the inward normal at a side. It stops when the end point is inside, the
    ''' remaining path is shorter than 1E-04 or 101 reflection rounds have passed, then mirrors any
    ''' leftover overshoot.
    ''' </summary>
    Private Sub WallReflection_New(ByRef Dot As clsDot, ByVal Path As struPoint,
                                    ByVal Xleft As Double, ByVal Xright As Double,
                                    ByVal Yup As Double, ByVal Ydown As Double)

        ' OriPos moves to each wall hit in turn, while Path shrinks to the length that remains
        ' after that hit.
        Dim OriPos As New struPoint(Dot.X, Dot.Y)
        Dim CntPos As New struPoint
        Dim NewPos As struPoint
        Dim RecommentPos As struPoint

        Dim r = InBox(OriPos, Xleft, Xright, Yup, Ydown)

        ' Centre of the rectangle; corner reflections and the inward wall normals both aim at it.
        CntPos = New struPoint((Xleft + Xright) / 2, (Yup + Ydown) / 2)


        Dim finished As Boolean = False


        ' Resetting to 1E+20 at the start of every round makes the first valid hit always become
        ' the nearest one.
        Dim mindistance As Double = 1 * 10 ^ 20

        Dim NearstCrossIndex = -1
        Dim NearestCrossPnt As struPoint
        Dim distance As Double
        Dim counter As Int32 = 0

        While finished = False
            mindistance = 1 * 10 ^ 20
            NearstCrossIndex = -1
            ' Recomputed every round from the current start and leg; when the loop ends its value
            ' is the position passed to the final mirror.
            NewPos = OriPos + Path

            'Trying...Block
            If InBox(NewPos, Xleft, Xright, Yup, Ydown) Then  'The path input not cross or touch the wall, assuming the input position is within the field
                ' The end point lies inside or on the boundary, so no reflection is needed.
                finished = True

            ElseIf Path.Length < 1.0E-04 Then  'Too short path is not considerable
                ' A leg shorter than 1E-04 ends the loop even if its end is outside; the final
                ' mirror then puts it back in.
                finished = True
            ElseIf counter > 100 Then  'Recursion is considered to break when it is above 100 time
                ' The counter is tested before it is incremented, so rounds 0 to 100 may reflect
                ' and the 102nd test stops the loop.
                finished = True

            Else
                Dim Isec As struPoint
                Dim IsIntersected As Boolean

                'Left
                IsIntersected = RayLineIntersection(OriPos, Path, New struPoint(Xleft, Yup), New struPoint(Xleft, Ydown), Isec)
                ' Wall index 0 is Xleft, 2 is Xright, 1 is Yup and 3 is Ydown; the nearest-hit
                ' search below relies on these values.
                If IsIntersected = True Then
                    ' IsBetweenLine keeps only hits that lie within this step, between OriPos and
                    ' NewPos.
                    If IsBetweenLine(OriPos, NewPos, Isec) = True Then
                        ' RayLineIntersection works in Single precision, so the hit is snapped
                        ' exactly onto the wall coordinate before it becomes the next start.
                        Isec.X = Xleft
                        ' Distance from the start to the hit, later compared across walls and
                        ' subtracted from Path.Length.
                        distance = struPoint.Length(Isec - OriPos)
                        If distance < mindistance Then
                            NearestCrossPnt = Isec
                            mindistance = distance
                            NearstCrossIndex = 0
                        End If
                    End If
                End If

                'Right
                IsIntersected = RayLineIntersection(OriPos, Path, New struPoint(Xright, Yup), New struPoint(Xright, Ydown), Isec)
                If IsIntersected = True Then
                    If IsBetweenLine(OriPos, NewPos, Isec) = True Then
                        Isec.X = Xright
                        distance = struPoint.Length(Isec - OriPos)
                        If distance < mindistance Then
                            NearestCrossPnt = Isec
                            mindistance = distance
                            NearstCrossIndex = 2
                        End If
                    End If
                End If

                'Up
                IsIntersected = RayLineIntersection(OriPos, Path, New struPoint(Xleft, Yup), New struPoint(Xright, Yup), Isec)
                If IsIntersected = True Then
                    If IsBetweenLine(OriPos, NewPos, Isec) = True Then
                        Isec.Y = Yup
                        distance = struPoint.Length(Isec - OriPos)
                        If distance < mindistance Then
                            NearestCrossPnt = Isec
                            mindistance = distance
                            NearstCrossIndex = 1
                        End If
                    End If
                End If

                'Down
                IsIntersected = RayLineIntersection(OriPos, Path, New struPoint(Xleft, Ydown), New struPoint(Xright, Ydown), Isec)
                If IsIntersected = True Then
                    If IsBetweenLine(OriPos, NewPos, Isec) = True Then
                        Isec.Y = Ydown
                        distance = struPoint.Length(Isec - OriPos)
                        If distance < mindistance Then
                            NearestCrossPnt = Isec
                            mindistance = distance
                            NearstCrossIndex = 3
                        End If
                    End If
                End If

                'Calcalte Reflected Path
                If NearstCrossIndex = -1 Then
                    ' No wall was crossed within the step although the end point is outside, which
                    ' happens when the start is outside the box, so the leg is simply reversed.
                    Path = -1 * Path
                Else
                    'In-point Touch-check
                    If IsAtPoint(NearestCrossPnt, New struPoint(Xleft, Yup)) = True Then
                        ' At a corner the new direction is Path plus the vector from the corner to
                        ' the centre; in a 2 × 2 box with the corner at (0, 0) and Path = (-0.1,
                        ' -0.1), that gives (0.9, 0.9), which normalizes to (0.707, 0.707).
                        Dim NewDir As struPoint
                        NewDir = Path + CntPos - NearestCrossPnt
                        NewDir.Normalize()
                        ' The leg after a corner hit keeps only the unused length, Path.Length
                        ' minus the hit distance.
                        RecommentPos = (Path.Length - mindistance) * NewDir
                        OriPos = NearestCrossPnt
                    ElseIf IsAtPoint(NearestCrossPnt, New struPoint(Xright, Yup)) = True Then
                        Dim NewDir As struPoint
                        NewDir = Path + CntPos - NearestCrossPnt
                        NewDir.Normalize()
                        RecommentPos = (Path.Length - mindistance) * NewDir
                        OriPos = NearestCrossPnt
                    ElseIf IsAtPoint(NearestCrossPnt, New struPoint(Xright, Ydown)) = True Then
                        Dim NewDir As struPoint
                        NewDir = Path + CntPos - NearestCrossPnt
                        NewDir.Normalize()
                        RecommentPos = (Path.Length - mindistance) * NewDir
                        OriPos = NearestCrossPnt
                    ElseIf IsAtPoint(NearestCrossPnt, New struPoint(Xleft, Ydown)) = True Then
                        Dim NewDir As struPoint
                        NewDir = Path + CntPos - NearestCrossPnt
                        NewDir.Normalize()
                        RecommentPos = (Path.Length - mindistance) * NewDir
                        OriPos = NearestCrossPnt

                    Else
                        Dim LineDir As struPoint
                        If NearstCrossIndex = 0 Then
                            ' LineDir is the unit inward normal of the hit wall, running from the
                            ' wall's midpoint to the centre. Adding twice that normal to the
                            ' normalized Path and normalizing gives the new direction; only the
                            ' direction of NewDir is kept, and its length is set through RecommentPos.
                            LineDir = CntPos - New struPoint(Xleft, (Yup + Ydown) / 2)
                            LineDir.Normalize()

                            'Calculation New Direction
                            Dim tPath = Path
                            tPath.Normalize()
                            Dim NewDir As struPoint
                            ' Twice the unit inward normal is added to the unit path; at Xleft,
                            ' (-1, 0) becomes (1, 0), and (-0.6, -0.8) becomes (1.4, -0.8), which
                            ' normalizes to about (0.868, -0.496).
                            NewDir = tPath + 2 * LineDir
                            NewDir.Normalize()

                            ' The reflected leg has the unused length, so a step 1.0 long that
                            ' hits a wall at 0.3 continues for 0.7.
                            RecommentPos = (Path.Length - mindistance) * NewDir
                            OriPos = NearestCrossPnt
                        ElseIf NearstCrossIndex = 2 Then
                            LineDir = CntPos - New struPoint(Xright, (Yup + Ydown) / 2)
                            LineDir.Normalize()

                            'Calculation New Direction
                            Dim tPath = Path
                            tPath.Normalize()
                            Dim NewDir As struPoint
                            NewDir = tPath + 2 * LineDir
                            NewDir.Normalize()

                            RecommentPos = (Path.Length - mindistance) * NewDir
                            OriPos = NearestCrossPnt
                        ElseIf NearstCrossIndex = 1 Then
                            LineDir = CntPos - New struPoint((Xright + Xleft) / 2, Yup)
                            LineDir.Normalize()

                            'Calculation New Direction
                            Dim tPath = Path
                            tPath.Normalize()
                            Dim NewDir As struPoint
                            NewDir = tPath + 2 * LineDir
                            NewDir.Normalize()

                            RecommentPos = (Path.Length - mindistance) * NewDir
                            OriPos = NearestCrossPnt
                        ElseIf NearstCrossIndex = 3 Then
                            LineDir = CntPos - New struPoint((Xright + Xleft) / 2, Ydown)
                            LineDir.Normalize()

                            'Calculation New Direction
                            Dim tPath = Path
                            tPath.Normalize()
                            Dim NewDir As struPoint
                            NewDir = tPath + 2 * LineDir
                            NewDir.Normalize()

                            RecommentPos = (Path.Length - mindistance) * NewDir
                            OriPos = NearestCrossPnt
                        End If
                    End If
                    ' The next round starts from the hit point with the reflected leg.
                    Path = RecommentPos
                End If

            End If
            'Trying...End Block
            counter += 1
        End While

        'Symmetric reflection - At this step, the position is not within the box its reflacted symmetrically to keep it inside the box
        If Not InBox(NewPos, Xleft, Xright, Yup, Ydown) Then
            'X reflect
            If NewPos.X < Math.Min(Xleft, Xright) Then
                ' Same one-time mirror as in WallReflection, applied here to NewPos.
                NewPos.X = 2 * Math.Min(Xleft, Xright) - NewPos.X
            ElseIf NewPos.X > Math.Max(Xleft, Xright) Then
                NewPos.X = 2 * Math.Max(Xleft, Xright) - NewPos.X
            End If

            'Y reflect
            If NewPos.Y < Math.Min(Yup, Ydown) Then
                NewPos.Y = 2 * Math.Min(Yup, Ydown) - NewPos.Y
            ElseIf NewPos.Y > Math.Max(Yup, Ydown) Then
                NewPos.Y = 2 * Math.Max(Yup, Ydown) - NewPos.Y
            End If
        End If

        ' The final position is written back into the dot passed in.
        Dot.X = NewPos.X
        Dot.Y = NewPos.Y

    End Sub

    ''' <summary>
    ''' Solves rayorigin + t·raydir = LineEnd1 + u·(LineEnd2 - LineEnd1) by Cramer's rule in Single
    ''' precision. t is measured in lengths of raydir, so t = 1 is the end of a Path-length ray.
    ''' Hits with t ≤ 0, u ≤ 0 or t below 1E-04 are rejected, which also ignores the wall the ray
    ''' starts on.
    ''' </summary>
    Private Function RayLineIntersection(ByVal rayorigin As struPoint, ByVal raydir As struPoint,
                               ByVal LineEnd1 As struPoint, ByVal LineEnd2 As struPoint,
                               ByRef Isec As struPoint) As Boolean

        ' Example: wall from (0, 2) to (0, 0), origin (1, 1) and direction (-2, 0) give p = -4, p1
        ' = -2 and p2 = -2, so t = 0.5 and u = 0.5, which puts the hit at (0, 1).
        Dim vs1 As struPoint = LineEnd2 - LineEnd1
        Dim a As Single = raydir.X
        Dim b As Single = raydir.Y
        Dim c As Single = -1 * vs1.X
        Dim d As Single = -1 * vs1.Y
        Dim e As Single = LineEnd1.X - rayorigin.X
        Dim f As Single = LineEnd1.Y - rayorigin.Y


        ' p is the determinant of the 2 × 2 system; it is zero exactly when the ray and the
        ' segment are parallel.
        Dim p As Single = a * d - b * c
        Dim p1 As Single = e * d - c * f
        Dim p2 As Single = a * f - e * b

        If p <> 0 Then
            Dim t As Single = p1 / p
            Dim u As Single = p2 / p
            ' Uses Or rather than OrElse, so both tests are evaluated, but the outcome is the
            ' same.
            If t <= 0 Or u <= 0 Then Return False

            If Math.Abs(t) < 0.0001 Then
                Isec = New struPoint
                Return False
            Else
                Dim Pnt As struPoint
                Pnt = rayorigin + t * raydir
                ' u is not bounded above by 1 here, so the segment test decides whether the hit
                ' lies between the two ends.
                If IsBetweenLine(LineEnd1, LineEnd2, Pnt) Then
                    Isec = Pnt
                    Return True
                Else
                    Return False
                End If
            End If

        ElseIf p = 0 And p1 = 0 And p2 = 0 Then       'Colinear
            ' The ray lies along the wall's own line; the hit reported is a segment end, chosen by
            ' whether the origin is on the segment and by the relative directions.
            If IsBetweenLine(LineEnd1, LineEnd2, rayorigin) Then
                If struPoint.IsParallel(vs1, raydir) Then
                    Isec = LineEnd2
                    Return True
                Else
                    Isec = LineEnd1
                    Return True
                End If
            Else
                ' When the origin is off the segment, the distances to both ends decide which end
                ' the ray reaches first.
                Dim DistLe1 As Single = struPoint.Length(LineEnd1 - rayorigin)
                Dim DistLe2 As Single = struPoint.Length(LineEnd2 - rayorigin)
                If struPoint.IsParallel(raydir, vs1) Then
                    If DistLe1 < DistLe2 Then
                        Isec = LineEnd1
                        Return True
                    Else
                        Return False
                    End If
                Else
                    If DistLe1 > DistLe2 Then
                        Isec = LineEnd2
                        Return False
                    Else
                        Return False
                    End If
                End If
            End If
        Else 'Parallel
            ' Parallel lines that are not collinear never meet.
            Return False
        End If
    End Function

    ''' <summary>
    ''' A point is on the segment when its distances to the two ends add up to the segment length;
    ''' by the triangle inequality the sum can never be smaller, so a single-sided tolerance of
    ''' 1E-05 is enough.
    ''' </summary>
    Private Function IsBetweenLine(ByVal LineEnd1 As struPoint, ByVal LineEnd2 As struPoint,
                                ByVal Pnt As struPoint) As Boolean
        Dim Dis1 As Single = struPoint.Length(Pnt - LineEnd1)
        Dim Dis2 As Single = struPoint.Length(Pnt - LineEnd2)
        Dim DisTotal As Single = struPoint.Length(LineEnd2 - LineEnd1)
        ' Example: on the segment from (0, 0) to (2, 0), the point (1, 0.01) gives 2.0001 - 2 =
        ' 1E-04, which is above the tolerance, so it is rejected.
        If Dis1 + Dis2 - DisTotal < 0.00001 Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function IsAtPoint(ByVal Pnt1 As struPoint, ByVal Pnt2 As struPoint) As Boolean
        ' Treats two points as the same corner when they lie within 1E-06 of each other.
        If struPoint.Length(Pnt1 - Pnt2) < 0.000001 Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
