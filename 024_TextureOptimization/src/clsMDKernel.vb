' Provides the maths a worker uses to move dots within texture cells. Cells are taken from a
' shared pool as Points, each cell's density comes from a fitted polynomial and its gradient, and
' dots are pushed apart by an exponentially decaying force and moved with reflection off a
' rectangle's walls. The fit coefficients, cutoff factor, residue and density force sizes, worker
' number and pool are set through properties before these helpers run. Rcut turns density into a
' cutoff radius. When that radius is passed to ForceControlParameter, the force from
' ForceWithAssignedFc falls to exactly ResidueForce at that distance.
Imports TextureGeneratorLib
Imports System.Math
Imports Microsoft.DirectX
Imports System.Drawing
Imports MathTool
Imports clsParser
Public Class clsMDKernel

    Public Event MDDone(ByVal ThreadID As Integer)
    Public Event MDAborted(ByVal ThreadID As Integer)

    ''' <summary>
    ''' Texture map this kernel works on, supplied and read back through the Texture property.
    ''' </summary>
    Dim mTexture As clsTextureMap

    Dim mTextureCopy As clsTextureMap

    Dim mResponsibleCells() As Point
    ''' <summary>
    ''' Per-cell density fit, indexed by cell X, cell Y and coefficient 0 to 8, as read by
    ''' GetDensity and DerivativeDensityFunction.
    ''' </summary>
    Dim mDenCoei(,,) As Double
    ''' <summary>
    ''' Multiplier on the mean dot spacing in Rcut; the default 2 makes the cutoff reach two
    ''' spacings.
    ''' </summary>
    Dim mRcutFactor As Double = 2.0
    ''' <summary>
    ''' Force size left at the cutoff radius; ForceControlParameter takes its logarithm, so it must
    ''' be positive, and it must stay below 1 for the decay rate to be positive.
    ''' </summary>
    Dim mResidueForce As Double = 0.01

    Dim mAlwaysApplyDenseForce As Boolean = False
    ''' <summary>
    ''' Fixed magnitude of the density-gradient force returned by CalculateDensityForce.
    ''' </summary>
    Dim mDenseForce As Double = 0.01

    Dim mInnerSmooth As Boolean = False

    Dim mSimTimeInterval As Single = 0.5


    Dim mAveragedForce As Boolean = True


    ''' <summary>
    ''' Worker number, exposed through the ThreadID property.
    ''' </summary>
    Dim mThreadID As Integer = 0


    ''' <summary>
    ''' Queue of pending cells read by ReadNowCell; it is assigned from outside through
    ''' UnfinishedPool, so several kernels can be handed the same instance.
    ''' </summary>
    Dim mUnfinishedPool As clsSeqCollection

    Private mJobDone As Boolean = False
    ''' <summary>
    ''' Cell most recently taken by ReadNowCell; it keeps its old value when the pool turns out
    ''' empty.
    ''' </summary>
    Private mNowCell As Point

    ''' <summary>
    ''' Set only by Abort; nothing in this class clears it again.
    ''' </summary>
    Dim mAbort As Boolean = False

    Public WriteOnly Property UnfinishedPool() As clsSeqCollection
        Set(ByVal value As clsSeqCollection)
            mUnfinishedPool = value
        End Set
    End Property

    ReadOnly Property IsJobDone() As Boolean
        Get
            Return mJobDone
        End Get
    End Property

    Property Texture() As clsTextureMap
        Get
            Return mTexture
        End Get
        Set(ByVal value As clsTextureMap)
            mTexture = value
        End Set
    End Property

    WriteOnly Property TextureCopy() As clsTextureMap

        Set(ByVal value As clsTextureMap)
            mTextureCopy = value
        End Set
    End Property

    Property ResponsibleCells() As Point()
        Get
            Return mResponsibleCells
        End Get
        Set(ByVal value As Point())
            mResponsibleCells = value
        End Set
    End Property

    Property DensityFittingCoei() As Double(,,)
        Get
            Return mDenCoei
        End Get
        Set(ByVal value As Double(,,))
            mDenCoei = value
        End Set
    End Property


    Property ResidueForce() As Double
        Get
            Return mResidueForce
        End Get
        Set(ByVal value As Double)
            mResidueForce = value
        End Set
    End Property


    Property RcutFactor() As Double
        Get
            Return mRcutFactor
        End Get
        Set(ByVal value As Double)
            mRcutFactor = value
        End Set
    End Property


    Property DenseForce() As Double
        Get
            Return mDenseForce
        End Get
        Set(ByVal value As Double)
            mDenseForce = value
        End Set
    End Property

    Property AlwaysApplyDenseForce() As Boolean
        Get
            Return mAlwaysApplyDenseForce
        End Get
        Set(ByVal value As Boolean)
            mAlwaysApplyDenseForce = value
        End Set
    End Property

    Property InnerSmooth() As Boolean
        Get
            Return mInnerSmooth
        End Get
        Set(ByVal value As Boolean)
            mInnerSmooth = value
        End Set
    End Property

    Property SimTimeInterval() As Single
        Get
            Return mSimTimeInterval
        End Get
        Set(ByVal value As Single)
            mSimTimeInterval = value
        End Set
    End Property

    Property ThreadID() As Integer
        Get
            Return mThreadID
        End Get
        Set(ByVal value As Integer)
            mThreadID = value
        End Set
    End Property

    Public Sub Abort()
        'Stop process
        mAbort = True
    End Sub
    ''' <summary>
    ''' Returns False without touching mNowCell when the pool is empty, so a caller must check the
    ''' result before using the cell.
    ''' </summary>
    Private Function ReadNowCell() As Boolean
        'Assigned some cell to be handled.
        'If no more cell to be handled,return False

        Dim ThisObj As Object
        ' A Status of -1 marks the pool as empty. Otherwise the next item is taken, and it must be
        ' a boxed Point, since CType from Object fails for any other type.
        If mUnfinishedPool.Status <> -1 Then
            ThisObj = mUnfinishedPool.TakeItem
            mNowCell = CType(ThisObj, Point)
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Evaluates a biquadratic polynomial in the offsets dx and dy. Coefficients 0 to 7 multiply
    ''' dx, dy, dx·dy, dx², dy², dx²·dy, dx·dy² and dx²·dy², and coefficient 8 is the constant.
    ''' Example: with only coefficient 8 = 3 and coefficient 3 = -1, dx = 2 gives 3 - 4 = -1, which
    ''' is then clamped to 0.
    ''' </summary>
    Private Function GetDensity(ByVal CellIDX As Integer, ByVal CellIDY As Integer, ByVal dx As Double, ByVal dy As Double) As Double

        GetDensity = mDenCoei(CellIDX, CellIDY, 0) * dx + _
                      mDenCoei(CellIDX, CellIDY, 1) * dy + _
                      mDenCoei(CellIDX, CellIDY, 2) * dx * dy + _
                      mDenCoei(CellIDX, CellIDY, 3) * dx ^ 2 + _
                      mDenCoei(CellIDX, CellIDY, 4) * dy ^ 2 + _
                     mDenCoei(CellIDX, CellIDY, 5) * dx ^ 2 * dy + _
                     mDenCoei(CellIDX, CellIDY, 6) * dx * dy ^ 2 + _
                     mDenCoei(CellIDX, CellIDY, 7) * dx ^ 2 * dy ^ 2 + _
                     mDenCoei(CellIDX, CellIDY, 8)

        ' A fitted polynomial can dip below zero; negative density is clamped to zero, which Rcut
        ' handles as its empty-cell case.
        If GetDensity < 0 Then GetDensity = 0.0

    End Function

    ''' <summary>
    ''' Nexp is the expected dot count in the cell when each dot covers ProjectedRadius². The result
    ''' is RcutFactor times the spacing sqrt(CellArea/Nexp), which reduces to
    ''' RcutFactor·ProjectedRadius/sqrt(density). Example: density 0.5, CellArea 100 and radius 1
    ''' give Nexp 50, spacing 1.414, and 2.83 with the default factor 2.
    ''' </summary>
    Private Function Rcut(ByVal density As Double, ByVal shapeinfo As clsShapeInfo, ByVal CellArea As Double) As Double

        Dim Nexp As Double
        ' nowFactor is a Single, so RcutFactor is rounded to single precision before it is used.
        Dim nowFactor As Single

        ' Zero or negative density falls back to the cell's side length sqrt(CellArea), which also
        ' avoids dividing by a zero Nexp.
        If density <= 0 Then
            Return CellArea ^ 0.5
        Else
            Nexp = density * CellArea / (shapeinfo.ProjectedRadius ^ 2)
            nowFactor = mRcutFactor
            Return nowFactor * Sqrt(CellArea / Nexp)
        End If
    End Function

    ''' <summary>
    ''' Inclusive test, so a point exactly on a wall counts as inside; Min and Max let each pair of
    ''' bounds come in either order, for example Yup smaller than Ydown.
    ''' </summary>
    Private Function InBox(ByVal Pos As struVector, ByVal Xleft As Double, ByVal Xright As Double, ByVal Yup As Double, ByVal Ydown As Double) As Boolean
        If (Pos.X >= Min(Xleft, Xright) AndAlso Pos.X <= Max(Xleft, Xright)) AndAlso _
            (Pos.Y >= Min(Ydown, Yup) AndAlso Pos.Y <= Max(Ydown, Yup)) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Decay rate chosen so that exp(-Rc·Fc) equals ResidueForce. Example: ResidueForce 0.01 and Rc
    ''' 2 give Fc = 4.605/2 = 2.303, and exp(-2·2.303) = 0.01.
    ''' </summary>
    Private Function ForceControlParameter(ByVal Rc As Double) As Double
        Dim Rmask As Double = mResidueForce
        ForceControlParameter = -1.0 * Log(Rmask) / Rc
    End Function

    ''' <summary>
    ''' The direction points from rDot toward cDot, and the magnitude is exp(-d·Fc) for separation
    ''' d, so the force is 1 at contact and shrinks with distance. Example: d = 1 and Fc = 2.303
    ''' give about 0.1.
    ''' </summary>
    Private Function ForceWithAssignedFc(ByVal cDot As clsDot, ByVal rDot As clsDot, ByVal Fc As Double) As struVector
        'Compute force of cDot which affected by rDot with assigned Fc.
        'Return value is a vector.

        Dim distance As struVector
        Dim exponent As Double


        ' Z is fixed at 0, so Length is the planar distance between the two dots.
        distance = New struVector(cDot.X - rDot.X, cDot.Y - rDot.Y, 0)
        exponent = -1.0 * distance.Length * Fc

        ' Dividing by the length turns the offset into a unit direction before the exponential
        ' scales it.
        Return distance * Exp(exponent) / distance.Length


    End Function

    ''' <summary>
    ''' Points along the density gradient, toward higher fitted density, with the fixed magnitude
    ''' DenseForce whatever the slope. Example: a gradient of (3,4) becomes (0.6,0.8)·DenseForce.
    ''' </summary>
    Private Function CalculateDensityForce(ByVal CellIDX As Integer, ByVal CellIDY As Integer, ByVal dx As Double, ByVal dy As Double) As struVector
        CalculateDensityForce = DerivativeDensityFunction(CellIDX, CellIDY, dx, dy)
        CalculateDensityForce.Normalize()
        CalculateDensityForce = mDenseForce * CalculateDensityForce

    End Function

    ''' <summary>
    ''' Takes the partial derivatives of GetDensity's polynomial term by term; for example,
    ''' c5·dx²·dy gives 2·c5·dx·dy in X and c5·dx² in Y. The constant c8 drops out, and GetDensity's
    ''' clamp at zero plays no part here.
    ''' </summary>
    Private Function DerivativeDensityFunction(ByVal CellIDX As Integer, ByVal CellIDY As Integer, ByVal dx As Double, ByVal dy As Double) As struVector
        'Return derivative value of density function.

        DerivativeDensityFunction.X = mDenCoei(CellIDX, CellIDY, 0) + mDenCoei(CellIDX, CellIDY, 2) * dy + 2.0 * mDenCoei(CellIDX, CellIDY, 3) * dx + 2.0 * mDenCoei(CellIDX, CellIDY, 5) * dx * dy + mDenCoei(CellIDX, CellIDY, 6) * dy ^ 2 + 2.0 * mDenCoei(CellIDX, CellIDY, 7) * dx * dy ^ 2
        DerivativeDensityFunction.Y = mDenCoei(CellIDX, CellIDY, 1) + mDenCoei(CellIDX, CellIDY, 2) * dx + 2.0 * mDenCoei(CellIDX, CellIDY, 4) * dy + mDenCoei(CellIDX, CellIDY, 5) * dx ^ 2 + 2.0 * mDenCoei(CellIDX, CellIDY, 6) * dx * dy + 2.0 * mDenCoei(CellIDX, CellIDY, 7) * dx ^ 2 * dy

    End Function


    ''' <summary>
    ''' Moves Dot by Path while keeping it in the rectangle. Each pass finds where the remaining
    ''' path first meets a wall, shortens the path by the distance travelled, turns it, and restarts
    ''' from the contact point until the end lands inside. Example: box 0..10 both ways, Dot (9,5),
    ''' Path (3,0): the right wall is hit after 1, the remaining 2 becomes (-2,0) from (10,5), and
    ''' the dot ends at (8,5).
    ''' </summary>
    Private Sub WallReflection(ByRef Dot As clsDot, ByVal Path As struVector, _
                               ByVal Xleft As Double, ByVal Xright As Double, _
                               ByVal Yup As Double, ByVal Ydown As Double)
        Dim EndPos As struVector
        Dim StartPos As struVector
        Dim cutx() As struVector
        Dim cutDis() As Double


        Dim response As Boolean
        Dim MindisIdx As Integer
        Dim Mindis As Double
        Dim NewPath As struVector
        Dim vraf As struVector

        ' Only X and Y take part; Z of every position here stays 0.
        StartPos = New struVector(Dot.X, Dot.Y, 0)

        response = False
        ' response ends the loop once an end point is accepted; the branch where no wall lies
        ' within the path leaves through Exit Do instead.
        Do Until response = True

            EndPos.X = StartPos.X + Path.X
            EndPos.Y = StartPos.Y + Path.Y
            EndPos.Z = 0

            ' An end point inside or on the box needs no reflection.
            If InBox(EndPos, Xleft, Xright, Yup, Ydown) = True Then
                response = True
            Else
                ' cutx holds the path line's crossings with the walls in the order left 0, right
                ' 1, up 2, down 3. An unusable crossing is set to 10^20, far enough away that it
                ' never wins the nearest-wall search.
                ReDim cutx(3)
                'Calculate end point for each line
                If Path.X <> 0 Then
                    'X=Xleft
                    cutx(0).X = Xleft
                    ' Crossing with x = Xleft along the path's infinite line, found from the slope
                    ' Path.Y/Path.X; it may lie behind the start, which the check below detects.
                    cutx(0).Y = Path.Y / Path.X * (Xleft - StartPos.X) + StartPos.Y
                    cutx(0).Z = 0

                    Dim TestVr As struVector
                    Dim TestPos As struVector
                    Dim TestLen As Double
                    Dim TestDis As Double

                    ' Step TestLen along the unit path direction from the start. If that point
                    ' misses the crossing by more than 1e-7, the crossing lies behind the dot,
                    ' opposite to Path, and is discarded. Every crossing below gets the same test.
                    TestLen = Sqrt((cutx(0).X - StartPos.X) ^ 2 + (cutx(0).Y - StartPos.Y) ^ 2)
                    TestVr = Path
                    TestVr.Normalize()
                    TestPos = TestLen * TestVr + StartPos
                    TestDis = Sqrt((cutx(0).X - TestPos.X) ^ 2 + (cutx(0).Y - TestPos.Y) ^ 2)
                    If TestDis > 10 ^ -7 Then
                        cutx(0).X = 10 ^ 20
                        cutx(0).Y = 10 ^ 20
                    End If

                ElseIf StartPos.X = Xleft Then
                    'Vector is parallel to line x=Xleft
                    cutx(0).X = Xleft
                    ' The path lies on the left wall itself, so the candidate is its end point on
                    ' that wall. It is clamped to the box's Y range, so a slide past a corner
                    ' stops at the corner.
                    cutx(0).Y = StartPos.Y + Path.Y
                    cutx(0).Z = 0

                    If cutx(0).Y > Max(Yup, Ydown) Then
                        cutx(0).Y = Max(Yup, Ydown)
                    ElseIf cutx(0).Y < Min(Yup, Ydown) Then
                        cutx(0).Y = Min(Yup, Ydown)
                    End If

                    Dim TestVr As struVector
                    Dim TestPos As struVector
                    Dim TestLen As Double
                    Dim TestDis As Double

                    TestLen = Sqrt((cutx(0).X - StartPos.X) ^ 2 + (cutx(0).Y - StartPos.Y) ^ 2)
                    TestVr = Path
                    TestVr.Normalize()
                    TestPos = TestLen * TestVr + StartPos
                    TestDis = Sqrt((cutx(0).X - TestPos.X) ^ 2 + (cutx(0).Y - TestPos.Y) ^ 2)
                    If TestDis > 10 ^ -7 Then
                        cutx(0).X = 10 ^ 20
                        cutx(0).Y = 10 ^ 20
                    End If

                Else
                    'Vector path have no cross point with x=Xleft
                    cutx(0).X = 10 ^ 20
                    ' A path with no X component that does not start on this wall can never meet x
                    ' = Xleft.
                    cutx(0).Y = 10 ^ 20
                    cutx(0).Z = 0
                End If

                If Path.X <> 0 Then
                    'X=Xright
                    cutx(1).X = Xright
                    cutx(1).Y = Path.Y / Path.X * (Xright - StartPos.X) + StartPos.Y
                    cutx(1).Z = 0

                    Dim TestVr As struVector
                    Dim TestPos As struVector
                    Dim TestLen As Double
                    Dim TestDis As Double

                    TestLen = Sqrt((cutx(1).X - StartPos.X) ^ 2 + (cutx(1).Y - StartPos.Y) ^ 2)
                    TestVr = Path
                    TestVr.Normalize()
                    TestPos = TestLen * TestVr + StartPos
                    TestDis = Sqrt((cutx(1).X - TestPos.X) ^ 2 + (cutx(1).Y - TestPos.Y) ^ 2)
                    If TestDis > 10 ^ -7 Then
                        cutx(1).X = 10 ^ 20
                        cutx(1).Y = 10 ^ 20
                    End If

                ElseIf StartPos.X = Xright Then
                    'Vector is parallel to line x=Xright
                    cutx(1).X = Xright
                    cutx(1).Y = StartPos.Y + Path.Y
                    cutx(1).Z = 0

                    If cutx(1).Y > Max(Yup, Ydown) Then
                        cutx(1).Y = Max(Yup, Ydown)
                    ElseIf cutx(1).Y < Min(Yup, Ydown) Then
                        cutx(1).Y = Min(Yup, Ydown)
                    End If

                    Dim TestVr As struVector
                    Dim TestPos As struVector
                    Dim TestLen As Double
                    Dim TestDis As Double

                    TestLen = Sqrt((cutx(1).X - StartPos.X) ^ 2 + (cutx(1).Y - StartPos.Y) ^ 2)
                    TestVr = Path
                    TestVr.Normalize()
                    TestPos = TestLen * TestVr + StartPos
                    TestDis = Sqrt((cutx(1).X - TestPos.X) ^ 2 + (cutx(1).Y - TestPos.Y) ^ 2)
                    If TestDis > 10 ^ -7 Then
                        cutx(1).X = 10 ^ 20
                        cutx(1).Y = 10 ^ 20
                    End If

                Else
                    'Vector path have no cross point with x=Xright
                    cutx(1).X = 10 ^ 20
                    cutx(1).Y = 10 ^ 20
                    cutx(1).Z = 0
                End If

                ' The up and down walls repeat the left and right logic with X and Y swapped,
                ' using the slope Path.X/Path.Y.
                If Path.Y <> 0 Then
                    'Y=Yup
                    cutx(2).X = Path.X / Path.Y * (Yup - StartPos.Y) + StartPos.X
                    cutx(2).Y = Yup
                    cutx(2).Z = 0

                    Dim TestVr As struVector
                    Dim TestPos As struVector
                    Dim TestLen As Double
                    Dim TestDis As Double

                    TestLen = Sqrt((cutx(2).X - StartPos.X) ^ 2 + (cutx(2).Y - StartPos.Y) ^ 2)
                    TestVr = Path
                    TestVr.Normalize()
                    TestPos = TestLen * TestVr + StartPos
                    TestDis = Sqrt((cutx(2).X - TestPos.X) ^ 2 + (cutx(2).Y - TestPos.Y) ^ 2)
                    If TestDis > 10 ^ -7 Then
                        cutx(2).X = 10 ^ 20
                        cutx(2).Y = 10 ^ 20
                    End If

                ElseIf StartPos.Y = Yup Then
                    'Vector is parallel to line y=up
                    cutx(2).X = StartPos.X + Path.X
                    cutx(2).Y = Yup
                    cutx(2).Z = 0

                    If cutx(2).X > Max(Xleft, Xright) Then
                        cutx(2).X = Max(Xleft, Xright)
                    ElseIf cutx(2).X < Min(Xleft, Xright) Then
                        cutx(2).X = Min(Xleft, Xright)
                    End If

                    Dim TestVr As struVector
                    Dim TestPos As struVector
                    Dim TestLen As Double
                    Dim TestDis As Double

                    TestLen = Sqrt((cutx(2).X - StartPos.X) ^ 2 + (cutx(2).Y - StartPos.Y) ^ 2)
                    TestVr = Path
                    TestVr.Normalize()
                    TestPos = TestLen * TestVr + StartPos
                    TestDis = Sqrt((cutx(2).X - TestPos.X) ^ 2 + (cutx(2).Y - TestPos.Y) ^ 2)
                    If TestDis > 10 ^ -7 Then
                        cutx(2).X = 10 ^ 20
                        cutx(2).Y = 10 ^ 20
                    End If

                Else
                    'Vector path have no cross point with y=up
                    cutx(2).X = 10 ^ 20
                    cutx(2).Y = 10 ^ 20
                    cutx(2).Z = 0
                End If

                If Path.Y <> 0 Then
                    'y=down
                    cutx(3).X = Path.X / Path.Y * (Ydown - StartPos.Y) + StartPos.X
                    cutx(3).Y = Ydown
                    cutx(3).Z = 0

                    Dim TestVr As struVector
                    Dim TestPos As struVector
                    Dim TestLen As Double
                    Dim TestDis As Double

                    TestLen = Sqrt((cutx(3).X - StartPos.X) ^ 2 + (cutx(3).Y - StartPos.Y) ^ 2)
                    TestVr = Path
                    TestVr.Normalize()
                    TestPos = TestLen * TestVr + StartPos
                    TestDis = Sqrt((cutx(3).X - TestPos.X) ^ 2 + (cutx(3).Y - TestPos.Y) ^ 2)
                    If TestDis > 10 ^ -7 Then
                        cutx(3).X = 10 ^ 20
                        cutx(3).Y = 10 ^ 20
                    End If

                ElseIf StartPos.Y = Ydown Then
                    'Vector is parallel to line y=down
                    cutx(3).X = StartPos.X + Path.X
                    cutx(3).Y = Ydown
                    cutx(3).Z = 0

                    If cutx(3).X > Max(Xleft, Xright) Then
                        cutx(3).X = Max(Xleft, Xright)
                    ElseIf cutx(3).X < Min(Xleft, Xright) Then
                        cutx(3).X = Min(Xleft, Xright)
                    End If

                    Dim TestVr As struVector
                    Dim TestPos As struVector
                    Dim TestLen As Double
                    Dim TestDis As Double

                    TestLen = Sqrt((cutx(3).X - StartPos.X) ^ 2 + (cutx(3).Y - StartPos.Y) ^ 2)
                    TestVr = Path
                    TestVr.Normalize()
                    TestPos = TestLen * TestVr + StartPos
                    TestDis = Sqrt((cutx(3).X - TestPos.X) ^ 2 + (cutx(3).Y - TestPos.Y) ^ 2)
                    If TestDis > 10 ^ -7 Then
                        cutx(3).X = 10 ^ 20
                        cutx(3).Y = 10 ^ 20
                    End If

                Else
                    'Vector path have no cross point with y=down
                    cutx(3).X = 10 ^ 20
                    cutx(3).Y = 10 ^ 20
                    cutx(3).Z = 0
                End If

                ' Distance from the start to each candidate; a 10^20 crossing gives about
                ' 1.4·10^20.
                ReDim cutDis(3)
                Dim j As Integer
                'Find the closest cross point
                For j = 0 To 3
                    cutDis(j) = Sqrt((cutx(j).X - StartPos.X) ^ 2 + (cutx(j).Y - StartPos.Y) ^ 2)
                    ' A zero distance means the dot already sits on that wall, typically the one
                    ' it just bounced off; raising it to 10^20 keeps the search from picking that
                    ' wall again without progress.
                    If cutDis(j) = 0 Then cutDis(j) = 10 ^ 20
                Next
                ' Linear search for the nearest wall; on ties the lower index wins, so left beats
                ' right and both beat up and down.
                MindisIdx = 0 : Mindis = cutDis(0)
                For j = 1 To 3
                    If cutDis(j) < Mindis Then
                        Mindis = cutDis(j)
                        MindisIdx = j
                    End If
                Next

                'NewPath: New path after be reflected by wall
                If Abs(Path.Length - cutDis(MindisIdx)) <= 0.000001 Then
                    ' The path ends on the wall within 1e-6, so the contact point is accepted as
                    ' the end point and the loop stops.
                    response = True

                    EndPos.X = cutx(MindisIdx).X
                    EndPos.Y = cutx(MindisIdx).Y
                ElseIf cutDis(MindisIdx) < Path.Length Then
                    ' A wall is hit before the path is used up. A contact on both an X wall and a
                    ' Y wall is a corner, where the remaining length is sent toward the box centre
                    ' instead of being mirrored.
                    If Abs(cutx(MindisIdx).X - Xleft) < 10 ^ -7 OrElse Abs(cutx(MindisIdx).X - Xright) < 10 ^ -7 Then
                        If Abs(cutx(MindisIdx).Y - Yup) < 10 ^ -7 OrElse Abs(cutx(MindisIdx).Y - Ydown) < 10 ^ -7 Then
                            'Dot is located at edge

                            vraf = New struVector((Xleft + Xright) / 2 - cutx(MindisIdx).X, (Yup + Ydown) / 2 - cutx(MindisIdx).Y, 0)
                            ' Example: box 0..10, corner contact (10,10) with 3 left to travel:
                            ' (-5,-5) normalised gives a new path of about (-2.12,-2.12).
                            vraf.Normalize()
                            NewPath = (Path.Length - cutDis(MindisIdx)) * vraf

                            StartPos.X = cutx(MindisIdx).X
                            StartPos.Y = cutx(MindisIdx).Y
                        Else
                            'Dot is located at left side or right side
                            vraf = Path
                            vraf.Normalize()
                            NewPath = (Path.Length - cutDis(MindisIdx)) * vraf

                            ' The X component is mirrored only when this segment started inside
                            ' the box; a segment that began outside keeps its direction after
                            ' crossing the wall.
                            If InBox(StartPos, Xleft, Xright, Yup, Ydown) = True Then
                                NewPath.X = -1.0 * NewPath.X
                            End If

                            StartPos.X = cutx(MindisIdx).X
                            StartPos.Y = cutx(MindisIdx).Y
                        End If
                    Else
                        ' A contact off both X walls is handled the same way, with the Y component
                        ' mirrored for the up and down walls.
                        If Abs(cutx(MindisIdx).Y - Yup) < 10 ^ -7 OrElse Abs(cutx(MindisIdx).Y - Ydown) < 10 ^ -7 Then
                            If Abs(cutx(MindisIdx).X - Xleft) < 10 ^ -7 OrElse Abs(cutx(MindisIdx).X - Xright) < 10 ^ -7 Then
                                'Dot is located at edge

                                vraf = New struVector((Xleft + Xright) / 2 - cutx(MindisIdx).X, (Yup + Ydown) / 2 - cutx(MindisIdx).Y, 0)
                                vraf.Normalize()
                                NewPath = (Path.Length - cutDis(MindisIdx)) * vraf

                                StartPos.X = cutx(MindisIdx).X
                                StartPos.Y = cutx(MindisIdx).Y
                            Else
                                'Dot is located at up or down
                                vraf = Path
                                vraf.Normalize()
                                NewPath = (Path.Length - cutDis(MindisIdx)) * vraf
                                If InBox(StartPos, Xleft, Xright, Yup, Ydown) = True Then
                                    NewPath.Y = -1.0 * NewPath.Y
                                End If

                                StartPos.X = cutx(MindisIdx).X
                                StartPos.Y = cutx(MindisIdx).Y
                            End If
                        Else
                            ' The contact lies on no wall within 1e-7, so the dot moves on to that
                            ' point without turning.
                            vraf = Path
                            vraf.Normalize()
                            NewPath = (Path.Length - cutDis(MindisIdx)) * vraf

                            StartPos.X = cutx(MindisIdx).X
                            StartPos.Y = cutx(MindisIdx).Y
                        End If
                    End If
                ElseIf cutDis(MindisIdx) > Path.Length Then
                    ' No wall lies within the path although its end is outside, as when the start
                    ' is itself outside or only slides along a wall. End coordinates are snapped
                    ' to any wall the start lies on within 1e-5, and the loop ends; the mirroring
                    ' after the loop then treats whatever is still outside.
                    If Abs(StartPos.X - Xleft) < 10 ^ -5 Then
                        EndPos.X = Xleft
                    End If
                    If Abs(StartPos.X - Xright) < 10 ^ -5 Then
                        EndPos.X = Xright
                    End If
                    If Abs(StartPos.Y - Yup) < 10 ^ -5 Then
                        EndPos.Y = Yup
                    End If
                    If Abs(StartPos.Y - Ydown) < 10 ^ -5 Then
                        EndPos.Y = Ydown
                    End If
                    Exit Do
                End If
                ' The next pass continues from the contact point with the shortened, turned path.
                Path = NewPath
            End If
        Loop

        ' Any coordinate still beyond a wall is mirrored back across it once; for example, X =
        ' -0.3 with a left wall at 0 becomes 0.3.
        If InBox(EndPos, Xleft, Xright, Yup, Ydown) = False Then
            If EndPos.X < Min(Xleft, Xright) Then
                EndPos.X = 2 * Min(Xleft, Xright) - EndPos.X
            ElseIf EndPos.X > Max(Xleft, Xright) Then
                EndPos.X = 2 * Max(Xleft, Xright) - EndPos.X
            End If
            If EndPos.Y < Min(Yup, Ydown) Then
                EndPos.Y = 2 * Min(Yup, Ydown) - EndPos.Y
            ElseIf EndPos.Y > Max(Yup, Ydown) Then
                EndPos.Y = 2 * Max(Yup, Ydown) - EndPos.Y
            End If
        End If
        ' Only X and Y of the dot are written; its other members keep their values.
        Dot.X = EndPos.X
        Dot.Y = EndPos.Y

    End Sub

End Class
