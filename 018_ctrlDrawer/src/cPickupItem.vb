''' <summary>
''' Three classes cooperate here. cParameter reads and writes a value through a getter and a setter
''' delegate, and also carries limits and flags. cPickupItem binds a target object, one of the six
''' Types and an equation string; Update evaluates the equation with its cPickupParser and writes
''' the result into the target's X or Y position, control-point distance, radius, or conic constant
''' or curvature. cPickupParser extends clsParser.clsParser with spx/spy (segment-point ID) and
''' cpx/cpy (segment ID, control-point ID), which read coordinates from the two pools given at
''' construction. The parameterless constructor and StringToObject leave the parser unset, so
''' CreateParser must run before Update.
''' </summary>
Public Class cParameter
    Delegate Function GetValueProc() As Object
    Delegate Sub SetValueProc(ByVal newvalue As Object)
    Public Description As String = ""
    Private mValue As Object

    ''' <summary>
    ''' Both limits default to 0 and are not checked by SetValue.
    ''' </summary>
    Public Ulimit As Double = 0, Llimit As Double = 0

    Private mProcGetValue As GetValueProc
    Private mProcSetValue As SetValueProc

    Private mCanBeVariable As Boolean = True, mReadOnly As Boolean = False
    Private mCanBePickUp As Boolean = False

    ''' <summary>
    ''' A Nothing delegate is simply left unset; GetValue then returns 0.0 and SetValue does
    ''' nothing.
    ''' </summary>
    Sub New(ByVal ProcGV As GetValueProc, ByVal ProcSV As SetValueProc)
        If Not ProcGV Is Nothing Then mProcGetValue = ProcGV
        If Not ProcSV Is Nothing Then mProcSetValue = ProcSV
    End Sub

    Function GetValue() As Object
        '----在類別中設定Delegate時,要先加上new........................
        If Not mProcGetValue Is Nothing Then
            Return mProcGetValue.Invoke
        End If
        Return 0.0#
    End Function

    Sub SetValue(ByVal newValue As Object)
        If Not mProcSetValue Is Nothing Then
            mProcSetValue.Invoke(newValue)
        End If
    End Sub

    Public Property CanBeVariable() As Boolean
        Get
            Return mCanBeVariable
        End Get
        Set(ByVal value As Boolean)
            mCanBeVariable = value
        End Set
    End Property

    Public Property CanBePickUp() As Boolean
        Get
            Return mCanBePickUp
        End Get
        Set(ByVal value As Boolean)
            mCanBePickUp = value
        End Set
    End Property

    ''' <summary>
    ''' Stored inverted in mReadOnly, whose False default makes a new parameter writable.
    ''' </summary>
    Public Property Writable() As Boolean
        Get
            Return Not mReadOnly
        End Get
        Set(ByVal value As Boolean)
            mReadOnly = Not value
        End Set
    End Property

End Class

Public Class cPickupItem
    Private mObj As Object
    Private mParser As cPickupParser
    Private mType As Types
    Private mEq As String = ""

    ''' <summary>
    ''' Each item gets its own parser over the pools passed in, so the spx/cpx lookups see whatever
    ''' those collections hold when Update runs.
    ''' </summary>
    Sub New(ByRef Obj As Object, ByVal type As Types, ByVal PickupEq As String, ByVal SegPool As Collection, ByVal SegPntPool As Collection)
        mObj = Obj
        mType = type
        mEq = PickupEq
        mParser = New cPickupParser(SegPool, SegPntPool)
    End Sub

    Sub New()
    End Sub

    Sub CreateParser(ByVal SegPool As Collection, ByVal SegPntPool As Collection)
        mParser = New cPickupParser(SegPool, SegPntPool)
    End Sub

    Enum Types
        PosX
        PosY
        SphereControlPointDistance
        Radius
        ConicConstant
        ConicCurvature
    End Enum

    Property Type() As Types
        Get
            Return mType
        End Get
        Set(ByVal value As Types)
            mType = value
        End Set
    End Property

    Property Target() As Object
        Get
            Return mObj
        End Get
        Set(ByVal value As Object)
            mObj = value
        End Set
    End Property

    Property PickupEq() As String
        Get
            Return mEq
        End Get
        Set(ByVal value As String)
            mEq = value
        End Set
    End Property

    ''' <summary>
    ''' Each case evaluates mEq once. PosX and PosY write Position through late binding on the
    ''' Object target. The other cases cast mObj to cSegmentPoint, cSphere or cConic, so the Type
    ''' must match the target's class.
    ''' </summary>
    Sub Update()
        Dim spl As cSpline
        Dim segp As cSegmentPoint
        Dim s As cSphere
        Dim cc As cConic

        Select Case mType
            Case Types.PosX
                ' Only X is replaced; Y is copied from the current position, and PosY mirrors
                ' this.
                mObj.Position = New PointF(mParser.Evaluate(mEq), mObj.Position.Y)
            Case Types.PosY
                mObj.Position = New PointF(mObj.Position.X, mParser.Evaluate(mEq))
            Case Types.SphereControlPointDistance
                segp = mObj
                spl = segp.Parent
                spl.SetControlPoint(segp, mParser.Evaluate(mEq))
            Case Types.Radius
                s = mObj
                s.SetRadius(mParser.Evaluate(mEq))
            Case Types.ConicConstant
                cc = mObj
                ' The conic cases read back the value they do not change, so setting the constant
                ' keeps the current curvature and the reverse.
                cc.SetCCandCV(mParser.Evaluate(mEq), cc.Curvature)
            Case Types.ConicCurvature
                cc = mObj
                cc.SetCCandCV(cc.ConicCostant, mParser.Evaluate(mEq))
        End Select
    End Sub

    ''' <summary>
    ''' Target is written as "segmentID/pointID" for a segment point with a parent, as just the
    ''' point ID without one, or as "[Segment]ID" for a segment. Any other target writes no Target
    ''' line. Type is written as the enum integer, for example Radius gives "Type:3".
    ''' </summary>
    Shadows Function ToString() As String
        Dim str As String = ""
        Dim lf As String = vbCrLf

        str = "[cPickup]" & lf
        If TypeOf mObj Is cSegmentPoint Then
            Dim sp As cSegmentPoint = mObj
            str &= "Target:"
            If sp.Parent Is Nothing Then
                str &= sp.ID.ToString & lf
            Else
                Dim ctrls As cSegment = sp.Parent
                str &= ctrls.ID.ToString & "/" & sp.ID.ToString & lf
            End If
        ElseIf TypeOf mObj Is cSegment Then
            Dim s As cSegment = mObj
            str &= "Target:[Segment]" & s.ID.ToString & lf
        End If
        str &= "Type:" & CStr(mType) & lf
        str &= "Eq:" & mEq & lf
        Return str
    End Function

    ''' <summary>
    ''' Uses the same header-and-split scheme as cObjectInfo. Eq keeps only the text before any
    ''' second ":", and no parser is created here.
    ''' </summary>
    Shared Function StringToObject(ByVal str As String) As cPickupItem
        str = str.Replace(vbCr, "")
        Dim substr() As String = str.Split(vbLf)
        If substr Is Nothing Then Return Nothing
        If substr(0) <> "[cPickup]" Then Return Nothing
        Dim Obj As New cPickupItem
        Dim substr2() As String
        Dim id As Integer

        For id = 1 To UBound(substr)
            substr2 = substr(id).Split(":")
            Select Case LCase(substr2(0))
                Case "target" : Obj.Target = (substr2(1))
                ' Read as an integer to match ToString's CStr(mType).
                Case "type" : Obj.Type = CInt(substr2(1))
                Case "eq" : Obj.PickupEq = substr2(1)
            End Select
        Next
        Return Obj
    End Function

    Shared Function GetAllPickupTypes() As String()
        Return [Enum].GetNames(GetType(Types))
    End Function

    ''' <summary>
    ''' GetNames and GetValues both list members in value order, so index i pairs a name with its
    ''' value. "radius" gives 3, and an unknown name gives -1.
    ''' </summary>
    Shared Function GetPickupTypeID(ByVal TypeName As String) As Integer
        Dim strings() As String = GetAllPickupTypes()
        Dim vals() As Integer = CType([Enum].GetValues(GetType(Types)), Integer())
        Dim i As Integer
        For i = 0 To strings.Length - 1
            If LCase(TypeName) = LCase(strings(i)) Then
                Return vals(i)
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' The reverse lookup: 5 gives "ConicCurvature", and an ID outside the enum gives "".
    ''' </summary>
    Shared Function GetTypeName(ByVal ID As Integer) As String
        Dim strings() As String = GetAllPickupTypes()
        Dim vals() As Integer = CType([Enum].GetValues(GetType(Types)), Integer())
        Dim i As Integer
        For i = 0 To strings.Length - 1
            If ID = vals(i) Then
                Return strings(i)
            End If
        Next
        Return ""
    End Function
End Class

Public Class cPickupParser
    Inherits clsParser.clsParser
    Private mSegPool As Collection
    Private mSegPntPool As Collection

    Public Sub New(ByRef SegmentPool As Collection, ByRef SegPntPool As Collection)
        mSegPool = SegmentPool
        mSegPntPool = SegPntPool
    End Sub

    ''' <summary>
    ''' For cpx and cpy it sets the inherited mArgNum to 2 before returning True; spx and spy leave
    ''' mArgNum untouched.
    ''' </summary>
    Protected Overrides Function IsFunctionExt(ByVal fn As String) As Boolean
        Select Case LCase(fn)
            Case "spx", "spy"
                Return True
            Case "cpx", "cpy"
                mArgNum = 2
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' An ID not present in the pool yields 0 instead of an error, and names other than spx and spy
    ''' yield 0.0.
    ''' </summary>
    Protected Overrides Function ExecFuncExt(ByVal fn As String, ByVal v As Object) As Object
        Select Case LCase(fn)
            Case "spx"
                Dim p As cSegmentPoint = FindSegPnt(CInt(v))
                If p Is Nothing Then Return 0
                Return p.Position.X
            Case "spy"
                Dim p As cSegmentPoint = FindSegPnt(CInt(v))
                If p Is Nothing Then Return 0
                Return p.Position.Y
        End Select
        Return 0.0#
    End Function

    Protected Overrides Function ExecFunc2Ext(ByVal fn As String, ByVal arg1 As Object, ByVal arg2 As Object) As Object
        Select Case LCase(fn)
            Case "cpx"
                Dim p As cSegmentPoint = FindControlPnt(CInt(arg1), CInt(arg2))
                If p Is Nothing Then Return 0
                Return p.Position.X
            Case "cpy"
                Dim p As cSegmentPoint = FindControlPnt(CInt(arg1), CInt(arg2))
                If p Is Nothing Then Return 0
                Return p.Position.Y
        End Select
        Return 0.0#
    End Function

    ''' <summary>
    ''' A linear scan that returns the first point with the ID, so with duplicate IDs the earliest
    ''' in pool order wins.
    ''' </summary>
    Private Function FindSegPnt(ByVal id As Integer) As cSegmentPoint
        For Each p As cSegmentPoint In mSegPntPool
            If p.ID = id Then Return p
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Checks control points of every segment whose ID matches, in pool order, and returns the
    ''' first control point with CPID. Pool entries must be cSegment, or the For Each conversion
    ''' throws.
    ''' </summary>
    Private Function FindControlPnt(ByVal SegID As Integer, ByVal CPID As Integer) As cSegmentPoint
        For Each s As cSegment In mSegPool
            If s.ID = SegID Then
                For Each p As cSegmentPoint In s.GetCtrlPnt
                    If p.ID = CPID Then Return p
                Next
            End If
        Next
        Return Nothing
    End Function
End Class
