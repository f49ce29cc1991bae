' Serves as the abstract base for the curve segments of a drawing control (line, spline, sphere,
' ellipse and conic). It holds the shared state: endpoints, control point and parameter
' collections, optical and surface settings, Fresnel and facet options, colours, and the matrix
' that maps data coordinates to drawing coordinates. Derived classes supply evaluation, hit
' testing, drawing and splitting. A context menu is built in the constructor, and its clicks come
' back as events for subscribers to handle. Helpers convert points between data and drawing space,
' and between global space and a local frame that lies along the segment. ToString writes a
' line-based "Key:value" text, and the shared StringToObject reads that text back into the
' matching derived class.
Imports clsParser
Imports MathTool

Partial Public MustInherit Class cSegment
    ''' <summary>
    ''' The member order fixes the integer values, Line=0 through Conic=4, which GetSegmentTypeID
    ''' returns. The names also serve as context menu item names and as the Type text that
    ''' StringToObject matches, so renaming or reordering members changes all three at once.
    ''' </summary>
    Public Enum AvaliableSegmentTypes
        Line
        Spline
        Sphere
        Ellipse
        Conic
    End Enum
    ''' <summary>
    ''' Stored in mFacetMethod and written by ToString under the FacetizingMethod key.
    ''' StringToObject reads it back with Integer.Parse, so the numeric values of the members are
    ''' what persists, not their names.
    ''' </summary>
    Public Enum FacetizingMethods
        EqualProjectedWidth
        EqualLength
    End Enum
    ''' <summary>
    ''' Pop_Fresnel resets the type to Curved whenever Fresnel mode is switched on. Like the other
    ''' option enums, it is reloaded with Integer.Parse, so the member values must stay stable.
    ''' </summary>
    Public Enum FresnelTypes
        Curved
        Triangle
    End Enum
    ''' <summary>
    ''' The explicit values 0, 1 and 2 are what the saved text carries under FresnelMethod, so they
    ''' must stay unchanged for saved text to reload with the same method.
    ''' </summary>
    Public Enum FresnelizingMethods
        EquaWidth = 0
        EquaHeight = 1
        DOE = 2 'Diffraction grating
    End Enum
    ''' <summary>
    ''' Enum.GetNames returns the names ordered by their underlying values. The result feeds both
    ''' the type items of the context menu and the lookup in GetSegmentTypeID.
    ''' </summary>
    Public Shared Function GetAllAvaliableSegmentTypes() As String()
        Return System.Enum.GetNames(GetType(cSegment.AvaliableSegmentTypes))
    End Function
    Public Shared Function GetSegmentTypeID(ByVal TypeName As String) As Int32
        ' The name array and the value array both come back sorted by value, so index i in one
        ' matches index i in the other; for example "spline" is found at index 1, and value 1 is
        ' returned.
        Dim avaliabletypelist() As String = cSegment.GetAllAvaliableSegmentTypes()
        Dim AvaliableSegmentTypeValues() As Int32 = _
         CType(System.Enum.GetValues(GetType(cSegment.AvaliableSegmentTypes)), _
         Integer())

        Dim i As Int32
        For i = 0 To UBound(avaliabletypelist)
            ' Both sides are lowercased, so the match ignores case; for example "CONIC" returns 4.
            If LCase(TypeName) = LCase(avaliabletypelist(i)) Then
                Return AvaliableSegmentTypeValues(i)
            End If
        Next
        ' -1 signals a name that is not a member, such as "Circle".
        Return -1
    End Function



    '==================================='
    '          event declaration        '
    '==================================='
    Public Event SegmentSplited(ByVal sender As cSegment)
    ''' <summary>
    ''' Like the other events here, it carries only the segment itself. The base class raises it
    ''' from a menu handler and leaves the actual work to whoever subscribes.
    ''' </summary>
    Public Event ControlPointAdded(ByVal sender As cSegment)
    ''' <summary>
    ''' NewType is the Name of the clicked menu item. InitPopupMenu sets that Name to an
    ''' AvaliableSegmentTypes name, so a handler can pass it straight to GetSegmentTypeID.
    ''' </summary>
    Public Event ChangeType(ByVal sender As cSegment, ByVal NewType As String)
    ''' <summary>
    ''' Raised by Pop_Fresnel only after IsFresnel, IsFaceted and FresnelType have already been
    ''' updated, so handlers see the final flags.
    ''' </summary>
    Public Event Fresnelized(ByVal sender As cSegment)
    Public Event UnFresnelized(ByVal sender As cSegment)
    ''' <summary>
    ''' Raised by Pop_Facet after IsFaceted has been set and IsFresnel cleared, so handlers find
    ''' only facet mode active.
    ''' </summary>
    Public Event Facetized(ByVal sender As cSegment)
    Public Event UnFacetized(ByVal sender As cSegment)


    '=========================='
    '     basic member       '
    '=========================='
    'the following variables MUST be set in initialization subroutines in the derived classes
    Protected mType As String 'indicate the curve type
    ''' <summary>
    ''' UpdateCoordinate, GetTiltAngle, Length, GenerateEdge and ToString all use these endpoints
    ''' without checking them, so both must be assigned before any of those methods run.
    ''' </summary>
    Protected msPnt As cSegmentPoint 'start point
    Protected mePnt As cSegmentPoint 'ending point
    'number of control point
    '       0:line cause it is specified by start/end point only
    '       1:ellipse/hyperbola specified by start point/end point/ctrl point and eccentricity
    '       2:parabola specified by start point/end point and ctrl point
    Protected mCtrlPntCnt As Int32 = 0
    Protected mParamNum As Int32 = 0 'number of parameter value
    Protected mAssistLineNum As Int32 = 0 'number of assistant line
    Protected mDrawColor As Color = Color.AliceBlue
    Protected mHighlightColor As Color = Color.Yellow
    ''' <summary>
    ''' Both collections are VB Collections indexed from 1. They are created in the constructor and
    ''' can be replaced wholesale through SetCtrlPnt and SetParameters.
    ''' </summary>
    Protected mControlPntCollection As Microsoft.VisualBasic.Collection
    Protected mParameterCollection As Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Filled by InitPopupMenu during construction and shown by ShowPopupMenu, which first
    ''' refreshes the Fresnel and Facet check marks.
    ''' </summary>
    Protected mPopupMenu As System.Windows.Forms.ContextMenuStrip
    ''' <summary>
    ''' UpdateCoordinate sets this to the drawing distance divided by the data distance between the
    ''' endpoints. It keeps its old value when the data endpoints coincide.
    ''' </summary>
    Friend mCoord As Single 'mathematic coordinate / drawing unit
    Friend msPntCoord As System.Drawing.Point 'start point coordinate
    Friend mePntCoord As System.Drawing.Point 'end point coordiante
    ''' <summary>
    ''' DrawControlPnt sets this to True whenever there is at least one control point to draw.
    ''' </summary>
    Protected mEditing As Boolean = False 'whether in editing state

    Protected mObjectID As Int32 = -1 'to identify the buddy object

    Protected mID As Int32
    Protected mDrawWidth As Int32 = 1
    Protected mHighlightDrawWidth As Int32 = 3

    ''' <summary>
    ''' Maps data coordinates to drawing coordinates and is used by DataPntToDrawPnt,
    ''' DrawPntToDataPnt and DrawControlPnt, so it must be assigned before any of them run.
    ''' StringToObject passes the matrix to each derived constructor.
    ''' </summary>
    Protected mTransformMatrix As Drawing2D.Matrix
    Protected mCurve() As System.Drawing.PointF
    Protected mLocalCurve() As System.Drawing.PointF
    Protected mLocalFresnelCurve() As System.Drawing.PointF
    Protected mCurvePoints As Int32 = -1  'how many points used to draw the curve
    '                                       note that this property is set inside EvaluateCurve subroutine
    Protected mAliasName As String = "" 'name for this segment

    ''' <summary>
    ''' OBB exposes this field read-only and returns this same instance, not a copy.
    ''' </summary>
    Protected mOBB As New cOBB 'oriented bounding box

    Protected mIsReflector As Boolean = False
    ''' <summary>
    ''' Neither ToString nor StringToObject handles the refractive index, so a segment rebuilt from
    ''' text keeps this default of 1.5.
    ''' </summary>
    Protected mRN As Single = 1.5 'refractive index
    Protected mIsFresnel As Boolean = False
    ''' <summary>
    ''' The Fringe setter ignores anything below 0.00001, so this default stays until a larger value
    ''' is assigned.
    ''' </summary>
    Protected mFringe As Single = 0.8175
    Protected mPrismNum As Integer = 7
    Protected mFresnelDepth As Single = 0
    Protected mFresnelHeight As Single = 1
    Protected mFresnelType As FresnelTypes = FresnelTypes.Curved
    Protected mFresnelMethod As FresnelizingMethods = FresnelizingMethods.EquaWidth
    Protected mFresnelMinorSegNum As Int32 = 7
    ''' <summary>
    ''' These surface property strings are saved and reloaded as text. StringToObject keeps only the
    ''' piece after the first colon, so any text after a second colon is dropped on reload.
    ''' </summary>
    Protected mSurfPropCatalog As String = ""
    Protected mSurfPropProperty As String = ""

    ''' <summary>
    ''' Pop_Fresnel and Pop_Facet keep facet mode and Fresnel mode mutually exclusive. Setting
    ''' IsFaceted or IsFresnel directly does not enforce this.
    ''' </summary>
    Protected mIsFaceted As Boolean = False
    ''' <summary>
    ''' Default number of facets; the FacetSegNum setter turns 0 into 1.
    ''' </summary>
    Protected mFacetSegNum As Int32 = 10
    Protected mFacetMethod As FacetizingMethods = FacetizingMethods.EqualProjectedWidth

    '==========================='
    '  basic function & sub    '
    '==========================='
    MustOverride Function EvaluateCurve(Optional ByVal SamplingPnt As Integer = 100) As System.Drawing.PointF()
    '--------------------------------
    '   IsOnCurve
    '       this function is used to test whether a point is on the curve
    '--------------------------------
    MustOverride Function IsOnCurve(ByVal Pnt As System.Drawing.PointF) As Boolean
    '--------------------------------
    '   DrawCurve
    '       this sub is used to draw the curve
    '--------------------------------
    MustOverride Sub DrawCurve(ByVal g As Graphics, ByVal sPntCoord As System.Drawing.Point, ByVal ePntCoord As System.Drawing.Point)
    '--------------------------------
    '   DrawHighlightCurve
    '       this sub is used to draw the curve
    '--------------------------------
    MustOverride Sub DrawHighlightCurve(ByVal g As Graphics, ByVal sPntCoord As System.Drawing.Point, ByVal ePntCoord As System.Drawing.Point)
    '----------------------
    '    Split
    '       split the original segment to two segment at SegPnt
    '----------------------
    MustOverride Sub Split(ByVal SegPnt As cSegmentPoint, ByRef Curve1 As cSegment, ByRef Curve2 As cSegment)




    '==========================='
    '      Properties       '
    '==========================='
    Public Property DrawWidth() As Int32
        Get
            Return mDrawWidth
        End Get
        Set(ByVal value As Int32)
            mDrawWidth = value
        End Set
    End Property
    Public Property HighlightDrawWidth() As Int32
        Get
            Return mHighlightDrawWidth
        End Get
        Set(ByVal value As Int32)
            mHighlightDrawWidth = value
        End Set
    End Property
    Public Property FresnelType() As FresnelTypes
        Get
            Return mFresnelType
        End Get
        Set(ByVal value As FresnelTypes)
            mFresnelType = value
        End Set
    End Property
    Public Property IsFresnel() As Boolean
        Get
            Return mIsFresnel
        End Get
        Set(ByVal value As Boolean)
            mIsFresnel = value
        End Set
    End Property
    Public Property Fringe() As Single
        Get
            Return mFringe
        End Get
        Set(ByVal value As Single)
            ' Values below 0.00001, including zero and negatives, are ignored without error and
            ' the previous fringe stays; for example, assigning 0 leaves the default 0.8175.
            If value < 0.00001 Then Exit Property

            mFringe = value
        End Set
    End Property
    Public Property PrismNumber() As Integer
        Get
            Return mPrismNum
        End Get
        Set(ByVal value As Integer)
            mPrismNum = value
        End Set
    End Property
    Public Property FresnelingMethod() As FresnelizingMethods
        Get
            Return mFresnelMethod
        End Get
        Set(ByVal value As FresnelizingMethods)
            mFresnelMethod = value
        End Set
    End Property
    Public Property FresnelHeight() As Single
        Get
            Return mFresnelHeight
        End Get
        Set(ByVal value As Single)
            mFresnelHeight = value
        End Set
    End Property
    Public Property ID() As Int32
        Get
            Return mID
        End Get
        Set(ByVal Value As Int32)
            mID = Value
        End Set
    End Property
    Public Property ObjectID() As Integer
        Get
            Return mObjectID
        End Get
        Set(ByVal value As Integer)
            mObjectID = value
        End Set
    End Property
    Public Property IsReflector() As Boolean
        Get
            Return mIsReflector
        End Get
        Set(ByVal value As Boolean)
            mIsReflector = value
        End Set
    End Property
    Public Property RefractiveIndex() As Single
        Get
            Return mRN
        End Get
        Set(ByVal value As Single)
            mRN = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the segment's own box instance, so changes made through it affect this segment.
    ''' </summary>
    ReadOnly Property OBB() As cOBB
        Get
            Return mOBB
        End Get
    End Property

    ''' <summary>
    ''' StringToObject assigns fresh cSegmentPoint objects built from the saved ID alone. The saved
    ''' text holds no endpoint positions.
    ''' </summary>
    Public Overridable Property StartSegPnt() As cSegmentPoint
        Get
            Return msPnt
        End Get
        Set(ByVal value As cSegmentPoint)
            msPnt = value
        End Set
    End Property
    Public Overridable Property EndSegPnt() As cSegmentPoint
        Get
            Return mePnt
        End Get
        Set(ByVal value As cSegmentPoint)
            mePnt = value
        End Set
    End Property
    Public Property DrawColor() As Color
        Get
            Return mDrawColor
        End Get
        Set(ByVal value As Color)
            mDrawColor = value
        End Set
    End Property
    Public Property HighlightColor() As Color
        Get
            Return mHighlightColor
        End Get
        Set(ByVal value As Color)
            mHighlightColor = value
        End Set
    End Property
    ''' <summary>
    ''' mType is set by the derived classes. ToString writes it on the second line, and
    ''' StringToObject compares that line with exact case: "Line", "Spline", "Sphere", "Ellipse" or
    ''' "Conic".
    ''' </summary>
    ReadOnly Property Type() As String
        Get
            Return mType
        End Get
    End Property
    ''' <summary>
    ''' The setter keeps the given reference, so later changes to that Matrix object also change
    ''' this segment's data-to-drawing mapping.
    ''' </summary>
    Public Property TransformMatrix() As System.Drawing.Drawing2D.Matrix
        Get
            Return mTransformMatrix
        End Get
        Set(ByVal value As System.Drawing.Drawing2D.Matrix)
            mTransformMatrix = value
        End Set
    End Property
    ''' <summary>
    ''' Backed by mAliasName and saved under the Name key; like the surface strings, text after a
    ''' second colon does not survive reloading.
    ''' </summary>
    Public Property Name() As String
        Get
            Return mAliasName
        End Get
        Set(ByVal value As String)
            mAliasName = value
        End Set
    End Property
    Public Property SurfPropCatalog() As String
        Get
            Return mSurfPropCatalog
        End Get
        Set(ByVal value As String)
            mSurfPropCatalog = value
        End Set
    End Property
    Public Property SurfPropProperty() As String
        Get
            Return mSurfPropProperty
        End Get
        Set(ByVal value As String)
            mSurfPropProperty = value
        End Set
    End Property
    Public Property IsFaceted() As Boolean
        Get
            Return mIsFaceted
        End Get
        Set(ByVal value As Boolean)
            mIsFaceted = value
        End Set
    End Property
    Public Property FacetSegNum() As Int32
        Get
            Return mFacetSegNum
        End Get
        Set(ByVal value As Int32)
            ' Assigning 0 yields one facet; negative values are stored unchanged.
            If value = 0 Then value = 1
            mFacetSegNum = value
        End Set
    End Property
    Public Property FacetizingMethod() As FacetizingMethods
        Get
            Return mFacetMethod
        End Get
        Set(ByVal value As FacetizingMethods)
            mFacetMethod = value
        End Set
    End Property

    '================================='
    '       control point          '
    '================================='
    Overridable Function GetCtrlPnt() As Microsoft.VisualBasic.Collection
        ' Returns the live collection, not a copy, so items that callers add or remove through it
        ' bypass the ID numbering in AddCtrlPnt.
        Return mControlPntCollection
    End Function
    Overridable Function GetCtrlPntbyID(ByVal CtrlPntID As Int32) As cSegmentPoint
        ' Scans the collection linearly by cSegmentPoint.ID. If IDs repeat, the first match wins,
        ' and Nothing comes back when no point matches.
        Dim pnt As cSegmentPoint
        For Each pnt In mControlPntCollection
            If pnt.ID = CtrlPntID Then
                Return pnt
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Only the collection reference is replaced; mCtrlPntCnt keeps its value, so IDs later handed
    ''' out by AddCtrlPnt continue from the old counter.
    ''' </summary>
    Overridable Sub SetCtrlPnt(ByVal NewCtrlPntCollection As Microsoft.VisualBasic.Collection)
        mControlPntCollection = NewCtrlPntCollection
    End Sub
    Overridable Sub AddCtrlPnt(ByVal NewCtrlPnt As cSegmentPoint)
        ' An ID of -1 marks an unnumbered point, which receives the counter's value; a preset ID
        ' only raises the counter. Example: with the counter at 2, adding ID -1 gives the point 2
        ' and the counter 3; adding ID 7 moves the counter to 8; adding ID 4 leaves it at 8.
        ' Duplicate IDs are not rejected.
        If NewCtrlPnt.ID = -1 Then
            NewCtrlPnt.ID = mCtrlPntCnt
            mCtrlPntCnt += 1
        Else
            If mCtrlPntCnt <= NewCtrlPnt.ID Then
                mCtrlPntCnt = NewCtrlPnt.ID + 1
            End If
        End If
        mControlPntCollection.Add(NewCtrlPnt)
    End Sub
    Overridable Sub RemoveCtrlPnt(ByRef CtrlPnt As cSegmentPoint)
        ' With no collection there is nothing to remove.
        If mControlPntCollection Is Nothing Then Exit Sub

        Dim j As Integer
        Dim pnt As cSegmentPoint
        ' Points are compared by reference with Is, not by ID, and only the first match is
        ' removed. Leaving right after Remove keeps the loop from indexing past the shortened
        ' collection.
        For j = 1 To mControlPntCollection.Count
            pnt = mControlPntCollection.Item(j)
            If pnt Is CtrlPnt Then
                mControlPntCollection.Remove(j)
                Exit Sub
            End If
        Next


    End Sub

    ''' <summary>
    ''' The base class never fills this collection; what it holds is up to the derived classes.
    ''' </summary>
    Overridable Function GetParameters() As Microsoft.VisualBasic.Collection
        Return mParameterCollection
    End Function
    Overridable Sub SetParameters(ByVal NewParameterCollection As Microsoft.VisualBasic.Collection)
        mParameterCollection = NewParameterCollection
    End Sub


    '=======================================
    '     some internal function        
    '=======================================
    '-------------------------------
    '   dist
    '-------------------------------
    Friend Function dist( _
    ByVal pnt1 As System.Drawing.PointF, _
    ByVal pnt2 As System.Drawing.PointF) As Double
        ' Euclidean distance computed in Double; for example (0,0) and (3,4) give 5.
        Dim d As Double = 0
        d = Math.Sqrt((pnt1.X - pnt2.X) ^ 2 + ((pnt1.Y - pnt2.Y) ^ 2))

        Return d
    End Function
    Friend Function dist( _
    ByVal pnt1 As Point, _
    ByVal pnt2 As Point) As Double
        ' The same formula for integer drawing coordinates, used by UpdateCoordinate on msPntCoord
        ' and mePntCoord.
        Dim d As Double = 0
        d = Math.Sqrt((pnt1.X - pnt2.X) ^ 2 + ((pnt1.Y - pnt2.Y) ^ 2))

        Return d
    End Function
    Friend Function dist(ByVal pnt1 As Double, ByVal pnt2 As Double) As Double
        ' One-dimensional overload returning the absolute difference; for example 2 and -3 give 5.
        Return Math.Abs(pnt1 - pnt2)
    End Function
    '-----------------------------
    '   UpdateCoordinate
    '   this sub is used to actualize the mathematic coordiante & drawing unit
    '------------------------------
    Friend Sub UpdateCoordinate()

        ' Endpoints closer than 1e-8 would make the divisor nearly zero, so the update is skipped
        ' and mCoord keeps its previous value.
        If dist(msPnt.Position, mePnt.Position) < 0.00000001 Then
            Exit Sub
        End If
        ' Ratio of drawing length to data length. For example, drawing endpoints 100 pixels apart
        ' over data endpoints 2 units apart give 50 drawing units per data unit. msPntCoord and
        ' mePntCoord must be current before this runs.
        Dim coord As Single = (dist(msPntCoord, mePntCoord)) / (dist(msPnt.Position, mePnt.Position))

        mCoord = coord
    End Sub
    '----------------------------------
    '   DataPntToDrawPnt
    '-----------------------------------
    Friend Function DataPntToDrawPnt(ByVal DataPnt As System.Drawing.PointF) As System.Drawing.Point
        ' Matrix.TransformPoints rewrites an array in place, so the single point is wrapped in a
        ' one-element array and read back from index 0.
        Dim TransformPnt() As System.Drawing.PointF = {DataPnt}
        mTransformMatrix.TransformPoints(TransformPnt)
        ' The Single coordinates become Integer pixels through VB's implicit conversion, which
        ' rounds to the nearest whole number with ties to even instead of truncating; for example
        ' 10.5 becomes 10 and 11.5 becomes 12.
        Dim DrawPnt As New Point(TransformPnt(0).X, TransformPnt(0).Y)
        Return DrawPnt
    End Function
    '----------------------------------
    '   DrawPntToDataPnt
    '-----------------------------------
    Friend Function DrawPntToDataPnt(ByVal DrawPnt As System.Drawing.Point) As System.Drawing.PointF
        Dim TransformPnt() As System.Drawing.PointF = {New PointF(DrawPnt.X, DrawPnt.Y)}
        ' The shared matrix is cloned because Invert changes the matrix it is called on, and the
        ' clone is disposed once the point is mapped. Invert throws for a matrix that cannot be
        ' inverted, such as one with a zero scale.
        Dim TransformMatrix As System.Drawing.Drawing2D.Matrix = mTransformMatrix.Clone
        TransformMatrix.Invert()
        TransformMatrix.TransformPoints(TransformPnt)
        TransformMatrix.Dispose()
        Return TransformPnt(0)

    End Function

    '-----------------------------------
    '   ShowPopupMenu
    '       do not just use the contextmenu, this sub allow the derived class
    '    to change the contextmenu items states before show it
    '-----------------------------------
    Friend Sub ShowPopupMenu(ByVal AttachedControl As Windows.Forms.Control, ByVal Position As Point)
        ' Without a menu, nothing is shown.
        If mPopupMenu Is Nothing Then Exit Sub

        Dim popItem As Object
        ' Items holds both menu items and separators, so each entry is handled as Object through
        ' late binding; a separator's empty Text matches neither test below.
        For Each popItem In mPopupMenu.Items
            'do some state modification work by derived class
            If popItem.Text = "Fresnel" Then
                popItem.Checked = IsFresnel
            ElseIf popItem.Text = "Facet" Then
                popItem.Checked = IsFaceted
            End If
        Next

        ' The menu opens at Position relative to AttachedControl, after the check marks above are
        ' refreshed.
        mPopupMenu.Show(AttachedControl, Position)
    End Sub

    '=================================
    '            Public              '
    '      function & sub     '
    '=================================
    Sub New()
        MyBase.New()

        ' The collections are created before InitPopupMenu runs. Because InitPopupMenu is
        ' overridable and called from this constructor, an override runs before the derived
        ' class's own field initializers and constructor body, so it can rely only on state set up
        ' here.
        mControlPntCollection = New Microsoft.VisualBasic.Collection
        mParameterCollection = New Microsoft.VisualBasic.Collection
        mPopupMenu = New System.Windows.Forms.ContextMenuStrip
        Me.InitPopupMenu()
    End Sub
    '-------------------------------------
    '      InitPopupMenu
    '       this subroutine is used to initialize popuup menu for this segment
    '-------------------------------------
    Protected Overridable Sub InitPopupMenu()
        ' Builds seven entries: "Add Segment Point", which raises SegmentSplited; a separator; and
        ' one item per AvaliableSegmentTypes name, each wired to Pop_ChangeType. An override that
        ' does not call this base version loses these entries.
        Dim item As ToolStripMenuItem

        '=========='
        '   split  '
        '=========='
        item = New ToolStripMenuItem
        item.Name = "Add Segment Point"
        item.Text = "Add Segment Point"
        item.Checked = False
        item.Enabled = True
        item.Visible = True
        'bind event process handler to menu item clicked event
        AddHandler item.Click, AddressOf Pop_AddSegPnt
        'add menu item to popup menu
        mPopupMenu.Items.Add(item)

        '============'
        '   add point
        '============'
        'no need to add point for segment defined by 2 point in the cFreeFormDrawer


        '============'
        '  change type
        '============'
        Dim sep As New ToolStripSeparator
        mPopupMenu.Items.Add(sep)
        ' The number of type items follows the enum, so adding a member to AvaliableSegmentTypes
        ' adds a menu item automatically.
        Dim typelist() As String = cSegment.GetAllAvaliableSegmentTypes()
        Dim i As Int32
        For i = 0 To UBound(typelist)
            item = New ToolStripMenuItem
            ' Pop_ChangeType reports item.Name, so the Name must stay exactly the enum name; Text
            ' is only the caption.
            item.Name = typelist(i)
            item.Text = typelist(i)
            item.Checked = False
            item.Enabled = True
            item.Visible = True

            'bind
            AddHandler item.Click, AddressOf Pop_ChangeType
            mPopupMenu.Items.Add(item)
        Next

    End Sub
    '------------------------'
    '    PopMenu Event        '
    '-----------------------'
    Private Sub Pop_AddSegPnt(ByVal sender As Object, ByVal e As System.EventArgs)
        'ask the derived class to split the segment
        RaiseEvent SegmentSplited(Me)
    End Sub
    Protected Sub Pop_AddCtrlPnt(ByVal sender As Object, ByVal e As System.EventArgs)
        'ask the derived class to add control point
        RaiseEvent ControlPointAdded(Me)
    End Sub
    Protected Sub Pop_ChangeType(ByVal sender As Object, ByVal e As System.EventArgs)
        ' CType throws InvalidCastException if sender is not a ToolStripMenuItem, so this handler
        ' must be bound only to menu items.
        Dim mItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

        RaiseEvent ChangeType(Me, mItem.Name)
    End Sub
    Protected Sub Pop_Fresnel(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        ' The item's Checked value at click time is taken as the requested state. When it is True,
        ' the Facet check mark and flag are cleared and FresnelType is forced to Curved before
        ' Fresnelized is raised, so handlers see only one mode active.
        If mItem.Checked Then
            'make fresnelized surface
            IsFresnel = True
            Dim item As Object
            ' The Facet item is found by Name, and only its first match is unchecked; if there is
            ' none, the loop simply ends.
            For Each item In mPopupMenu.Items
                If item.Name = "Facet" Then
                    item.Checked = False 'Facet sign modification
                    Exit For
                End If
            Next

            'leave facetized mode
            IsFaceted = False 'exclusive menu

            'change to curved fresnelized mode
            FresnelType = FresnelTypes.Curved
            'Trigger event to notify that we want to fresnelize this surface
            RaiseEvent Fresnelized(Me)
        Else
            'destroy fresnelized surface
            IsFresnel = False

            'Trigger event to notify that we want to unfreneslize this surface
            RaiseEvent UnFresnelized(Me)
        End If
    End Sub
    Protected Sub Pop_Facet(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        ' Mirrors Pop_Fresnel: turning facets on unchecks the Fresnel item, clears IsFresnel and
        ' then raises Facetized, while turning them off clears only IsFaceted before raising
        ' UnFacetized.
        If mItem.Checked Then
            'make facetized surface
            IsFaceted = True

            'restore fresnel sign modification
            Dim item As Object
            ' The Fresnel item is found by Name, and the loop stops at the first match.
            For Each item In mPopupMenu.Items
                If item.Name = "Fresnel" Then
                    item.Checked = False
                    Exit For
                End If
            Next
            IsFresnel = False

            'Trigger event to notify that we want to facetize this surface
            RaiseEvent Facetized(Me)

        Else
            'destroy facetized surface
            IsFaceted = False
            'Trigger event to notify that we want to unfaceteslize this surface
            RaiseEvent UnFacetized(Me)
        End If

    End Sub

    Sub DrawControlPnt(ByVal g As Graphics)
        ' Returns before touching mEditing when there are no control points to draw.
        If mControlPntCollection.Count = 0 Then Exit Sub
        Dim pnt As cSegmentPoint
        Dim pntCoord As Point
        'change the editing flag
        mEditing = True
        Dim i As Integer
        For i = 1 To mControlPntCollection.Count
            pnt = mControlPntCollection.Item(i)
            ' Each point's data position is mapped through mTransformMatrix before the point draws
            ' itself, so the matrix must already be set.
            pntCoord = Me.DataPntToDrawPnt(pnt.Position)
            pnt.DrawPoint(g, pntCoord)
        Next
    End Sub
    '-----------------------------
    '  IsOnCtrlPnt
    '   check all ctrl point of this segment. if PNT is on ctrl pnt, return the
    'ctrl pnt id; else return 0
    '-----------------------------
    Function IsOnCtrlPnt(ByVal Pnt As System.Drawing.PointF) As Int32
        ' With an empty collection the function returns the Integer default 0, the same value that
        ' means "no hit".
        If mControlPntCollection.Count = 0 Then Exit Function
        Dim ctrlpnt As cSegmentPoint
        Dim i As Integer
        ' The value returned is the 1-based position in the collection, not cSegmentPoint.ID, and
        ' the first point reporting a hit wins; for example, a hit on the second stored point
        ' returns 2.
        For i = 1 To mControlPntCollection.Count
            ctrlpnt = mControlPntCollection.Item(i)

            If ctrlpnt.IsOnPoint(Pnt) Then
                Return i
            End If
        Next
        'no point can be snapped
        Return 0
    End Function
    '-------------------------------
    '  GetMirrorCtrlPnt()
    '-------------------------------
    Function GetMirrorCtrlPnt(ByVal CtrlPnt As cSegmentPoint) As cSegmentPoint
        ' A missing collection gives Nothing.
        If mControlPntCollection Is Nothing Then Return Nothing

        Dim i As Integer
        Dim pnt As cSegmentPoint
        Dim pntpos As PointF
        For i = 1 To mControlPntCollection.Count
            pnt = mControlPntCollection.Item(i)
            pntpos = pnt.Position

            ' Only X is compared, after rounding both values to 5 decimals, against the negated X
            ' of the given point; Y is ignored. For example, a given X of 2.000001 rounds to 2.0
            ' and matches a stored point at -2.0. A given X of 0 matches the first stored point at
            ' X 0, which may be the given point itself.
            If Math.Round(pntpos.X, 5) = -1 * Math.Round(CtrlPnt.Position.X, 5) Then
                Return pnt
            End If

        Next
        Return Nothing
    End Function
    '--------------------------------
    '   GetTiltAngle
    '--------------------------------
    Function GetTiltAngle() As Single
        'this function returns the segment tilt angle
        Dim theta As Single
        ' Differences are taken end minus start in data coordinates.
        Dim xdiff As Single = Me.mePnt.Position.X - Me.msPnt.Position.X
        Dim ydiff As Single = Me.mePnt.Position.Y - Me.msPnt.Position.Y

        'handle zero denominator, it is assumed at msLine facet
        If xdiff = 0 Then
            ' A vertical segment is handled before Atan2. Positive ydiff gives -90 and negative
            ' gives 90, matching the negated Atan2, but coincident endpoints (ydiff 0) return 90
            ' where Atan2 would give 0.
            If ydiff > 0 Then
                Return -90
            Else
                Return 90
            End If
        End If

        ' Atan2 gives the angle in radians from +x toward +y, and it is converted to degrees.
        theta = Math.Atan2(ydiff, xdiff) * 180 / Math.PI
        ' The sign is flipped so that rotating by the result brings the segment onto the positive
        ' x axis; for example, start (0,0) and end (1,1) give 45 from Atan2, and the function
        ' returns -45.
        Return -1 * theta '2007.2.9
    End Function
    '-------------------------------
    '   GetGlobaltoLocalConversionMatrix
    '-------------------------------
    Function GetGlobaltoLocalConversionMatrix() As System.Drawing.Drawing2D.Matrix
        'this function returns a matrix used to conversion between 
        'global coordinate and local coordiante (in which driection of the segment
        'is along the x axis)
        Dim theta As Single = GetTiltAngle()
        'CreateGlobaltoLocalConversionMatrix
        Dim rotatematrix As New System.Drawing.Drawing2D.Matrix
        ' The rotation is about the start point, so the start stays fixed and the end lands on the
        ' horizontal line through it. For example, start (1,1) and end (2,2) give -45 and map the
        ' end to about (2.414, 1). Each call returns a new Matrix that the caller owns.
        rotatematrix.RotateAt(theta, Me.msPnt.Position)

        Return rotatematrix
    End Function
    '-------------------------------
    '   CvtGlobaltoLocal
    '------------------------------
    Function ConvertGlobalPositionToLocalPosition(ByVal lPos() As System.Drawing.PointF) As System.Drawing.PointF()

        Dim rotatematrix As System.Drawing.Drawing2D.Matrix = GetGlobaltoLocalConversionMatrix()
        ' Clone copies the PointF values into a new array, so TransformPoints rewrites the copy
        ' and the caller's array is left untouched.
        Dim rotatedLocalPointArray() As System.Drawing.PointF = lPos.Clone
        rotatematrix.TransformPoints(rotatedLocalPointArray)
        Return rotatedLocalPointArray
    End Function
    '-------------------------------
    '   CvtLocalToGlobal
    '------------------------------
    Function ConvertLocalPositionToGlobalPosition(ByVal gPos() As System.Drawing.PointF) As System.Drawing.PointF()

        Dim rotatematrix As System.Drawing.Drawing2D.Matrix = GetGlobaltoLocalConversionMatrix()
        Dim rotatedGlobalPointArray() As System.Drawing.PointF = gPos.Clone
        ' Inverting the global-to-local rotation gives local-to-global, so converting a point one
        ' way and then the other returns it to where it started, up to Single rounding.
        rotatematrix.Invert()
        rotatematrix.TransformPoints(rotatedGlobalPointArray)
        Return rotatedGlobalPointArray
    End Function
    '-------------------------------
    '   Length
    '-------------------------------
    Overridable Function Length() As Double
        ' Straight-line distance between the endpoints for every curve type, unless a derived
        ' class overrides it.
        Return dist(msPnt.Position, mePnt.Position)
    End Function
    '------------------------------
    '    GenerateEdge
    '       generate edge command for dde communication with Sollator
    '------------------------------
    Overridable Function GenerateEdge(ByVal DDE As clsTPBasicClass.clsTPBasicClass, ByVal name As String, ByVal unit As Integer, Optional ByVal reverse As Boolean = False) As Integer
        Dim command As String = ""
        Dim x1 As Single
        Dim y1 As Single
        Dim x2 As Single
        Dim y2 As Single

        ' Coordinates are rounded to 5 decimals before scaling by 10 ^ unit; for example, x
        ' 1.234567 with unit 1 becomes 1.23457 and then 12.3457.
        x1 = Math.Round(Me.msPnt.Position.X, 5)
        y1 = Math.Round(Me.msPnt.Position.Y, 5)
        x2 = Math.Round(Me.mePnt.Position.X, 5)
        y2 = Math.Round(Me.mePnt.Position.Y, 5)

        ' Data Y goes into the third position coordinate, with 0.0 in the middle. reverse only
        ' swaps which endpoint is written first, and both forms define a name made of the given
        ' name plus "-1".
        If reverse = False Then
            command = "(define " & name & "-1 (edge:linear (position " & _CStr(x1 * 10 ^ unit, 5) & " 0.0 " & _CStr(y1 * 10 ^ unit, 5) & ") (position " & _CStr(x2 * 10 ^ unit, 5) & " 0.0 " & _CStr(y2 * 10 ^ unit, 5) & "))) "
        Else
            command = "(define " & name & "-1 (edge:linear (position " & _CStr(x2 * 10 ^ unit, 5) & " 0.0 " & _CStr(y2 * 10 ^ unit, 5) & ") (position " & _CStr(x1 * 10 ^ unit, 5) & " 0.0 " & _CStr(y1 * 10 ^ unit, 5) & "))) "
        End If

        ' The whole command goes out in one SendCommand call. The function returns 1 regardless of
        ' what the call does.
        DDE.SendCommand(command)

        Return 1

    End Function
    '-----------------------------
    '    ToString
    '       Write coords list to string
    '-----------------------------
    Function ToString() As String
        ' Lines are joined with CR LF; StringToObject strips CR, so text with either line ending
        ' reloads.
        Dim separator As String = Chr(13) & Chr(10)
        Dim text As String = ""

        ' The header and Type lines are the only fixed positions, and StringToObject checks both.
        ' The other keys are matched by name, so their order does not matter to the reader.
        text = "[cSegment]" & separator
        text = text & "Type:" & Me.mType & separator
        text = text & "ID:" & mID & separator
        text = text & "sPntID:" & Me.msPnt.ID & separator
        text = text & "ePntID:" & Me.mePnt.ID & separator
        text = text & "ObjectID:" & Me.mObjectID & separator
        text = text & "IsReflector:" & Me.mIsReflector & separator
        text = text & "IsFresnel:" & Me.mIsFresnel & separator
        ' Enum values are concatenated as their numeric values, which matches the Integer.Parse
        ' used for these keys in StringToObject.
        text = text & "FresnelMethod:" & Me.FresnelingMethod & separator
        text = text & "FresnelType:" & Me.FresnelType & separator
        text = text & "Fringe:" & _CStr(Me.mFringe) & separator
        text = text & "FresnelHeight:" & _CStr(Me.FresnelHeight) & separator
        text = text & "PrismNum:" & Me.mPrismNum & separator
        text = text & "SurfPropCatalog:" & Me.mSurfPropCatalog & separator
        text = text & "SurfPropProperty:" & Me.mSurfPropProperty & separator
        text = text & "IsFaceted:" & Me.mIsFaceted & separator
        text = text & "FacetizingMethod:" & Me.FacetizingMethod & separator
        text = text & "FacetSegNum:" & Me.FacetSegNum & separator
        text = text & "Name:" & Me.mAliasName & separator

        ' The control point count must be the last key, because StringToObject treats every line
        ' after it as control point text.
        text = text & "CtrlPnt:" & mControlPntCollection.Count & separator

        Dim i As Int32
        Dim ctrlPnt As cSegmentPoint
        For i = 1 To mControlPntCollection.Count
            ctrlPnt = mControlPntCollection.Item(i)
            ' Each control point appends its own block; StringToObject later splits these blocks
            ' at lines containing "[".
            text = text & ctrlPnt.ToString()
        Next

        Return text

    End Function


    Shared Function StringToObject(ByVal str As String, ByVal TransformMatrix As System.Drawing.Drawing2D.Matrix) As cSegment
        ' CR is removed and the text is split on LF alone, so CRLF and LF text are read the same
        ' way.
        str = str.Replace(vbCr, "")
        Dim vStr() As String
        Dim vItem() As String
        Dim line As cLine
        Dim splineseg As cSpline
        Dim i As Int32

        vStr = str.Split(vbLf)
        If vStr Is Nothing Then Return Nothing

        ' The first line must be exactly "[cSegment]"; otherwise Nothing is returned.
        If Not vStr(0) = "[cSegment]" Then Return Nothing

        ' The second line must be "Type:<name>". The comparisons below are case-sensitive, unlike
        ' GetSegmentTypeID, and a type that matches none of them ends in Nothing.
        vItem = vStr(1).Split(":")

        '---------------'
        '     line      '
        '---------------'
        If vItem(1) = "Line" Then
            ' The line branch reads only the ID, endpoint IDs, object ID, name, reflector flag and
            ' surface property keys; Fresnel, facet and control point lines are skipped for lines.
            line = New cLine(TransformMatrix)

            ' Each later line is split on every colon and only the first two pieces are used. Keys
            ' are lowercased before matching, so key case does not matter, and unknown keys are
            ' ignored.
            For i = 2 To UBound(vStr)
                vItem = vStr(i).Split(":")
                Select Case LCase(vItem(0))
                    Case "id"
                        line.ID = CInt(vItem(1))
                    Case "spntid"
                        ' Only the saved ID is restored into a new point, because positions are
                        ' not part of this text.
                        Dim segpnt As New cSegmentPoint(CInt(vItem(1)))
                        line.StartSegPnt = segpnt
                    Case "epntid"
                        Dim segpnt As New cSegmentPoint(CInt(vItem(1)))
                        line.EndSegPnt = segpnt
                    Case "objectid"
                        line.ObjectID = CInt(vItem(1))
                    Case "name"
                        line.Name = vItem(1)
                    Case "isreflector"
                        ' Only "true", in any letter case, reads as True; any other value reads as
                        ' False.
                        If LCase(vItem(1)) = "true" Then
                            line.IsReflector = True
                        Else
                            line.IsReflector = False
                        End If
                    Case "surfpropcatalog"
                        line.SurfPropCatalog = vItem(1)
                    Case "surfpropproperty"
                        line.SurfPropProperty = vItem(1)
                End Select
            Next
            Return line
        End If


        '--------------------'
        '       Spline       '
        '--------------------'
        If vItem(1) = "Spline" Then
            ' The spline branch reads every key that ToString writes, including the control point
            ' block. The sphere, ellipse and conic branches repeat it with their own classes.
            splineseg = New cSpline(TransformMatrix)

            Dim ctrlpntnum As Integer
            Dim ctrlpnt As cSegmentPoint
            Dim ctrlpntstr As String
            Dim ctrlpnti As Integer
            Dim ctrlpntj As Integer
            Dim m As Integer

            For i = 2 To UBound(vStr)
                vItem = vStr(i).Split(":")
                Select Case LCase(vItem(0))
                    Case "id"
                        splineseg.ID = CInt(vItem(1))
                    Case "spntid"
                        Dim segpnt As New cSegmentPoint(CInt(vItem(1)))
                        splineseg.StartSegPnt = segpnt
                    Case "epntid"
                        Dim segpnt As New cSegmentPoint(CInt(vItem(1)))
                        splineseg.EndSegPnt = segpnt
                    Case "objectid"
                        splineseg.ObjectID = CInt(vItem(1))
                    Case "name"
                        splineseg.Name = vItem(1)
                    Case "isreflector"
                        If LCase(vItem(1)) = "true" Then
                            splineseg.IsReflector = True
                        Else
                            splineseg.IsReflector = False
                        End If
                    Case "isfresnel"
                        If LCase(vItem(1)) = "true" Then
                            splineseg.IsFresnel = True
                        Else
                            splineseg.IsFresnel = False
                        End If
                    Case "fresneltype"
                        ' The Integer.Parse result is converted implicitly to the enum type;
                        ' FresnelMethod and FacetizingMethod are read the same way.
                        splineseg.FresnelType = Integer.Parse(vItem(1))
                    Case "fresnelmethod"
                        splineseg.FresnelingMethod = Integer.Parse(vItem(1))
                    Case "fresnelheight"
                        splineseg.FresnelHeight = _CSng(vItem(1))
                    Case "fringe"
                        ' _CDbl's result is narrowed to Single by the Fringe setter, which also
                        ' ignores values below 0.00001.
                        splineseg.Fringe = _CDbl(vItem(1))
                    Case "prismnum"
                        splineseg.PrismNumber = Integer.Parse(vItem(1))
                    Case "surfpropcatalog"
                        splineseg.SurfPropCatalog = vItem(1)
                    Case "surfpropproperty"
                        splineseg.SurfPropProperty = vItem(1)
                    Case "isfaceted"
                        If LCase(vItem(1)) = "true" Then
                            splineseg.IsFaceted = True
                        Else
                            splineseg.IsFaceted = False
                        End If
                    Case "facetizingmethod"
                        splineseg.FacetizingMethod = Integer.Parse(vItem(1))
                    Case "facetsegnum"
                        ' Goes through the setter, so a saved 0 becomes 1.
                        splineseg.FacetSegNum = Integer.Parse(vItem(1))
                    Case "ctrlpnt"
                        ctrlpntnum = CInt(vItem(1))

                        ' A count of 0 or less skips the block entirely.
                        If ctrlpntnum > 0 Then
                            ' Example: "CtrlPnt:2" sits at index 20, and the blocks start at 21
                            ' and 23. The first pass buffers 21 and 22, meets "[" at 23, adds the
                            ' first point and sets j and i to 23. The second pass buffers 23 and
                            ' 24, runs off the end, and adds the second point from the leftover
                            ' buffer, setting i to 24.
                            ctrlpntj = i + 1
                            ctrlpnti = -1
                            m = 0
                            While m <> ctrlpntnum
                                ctrlpntstr = vStr(ctrlpntj) & Chr(13) & Chr(10)
                                For ctrlpnti = ctrlpntj + 1 To UBound(vStr)
                                    ' Any line with "[" anywhere is taken as the start of the next
                                    ' point's block, so the lines inside a point block must not
                                    ' contain "[".
                                    If InStr(vStr(ctrlpnti), "[") > 0 Then
                                        ctrlpnt = cSegmentPoint.StringToObject(ctrlpntstr)
                                        ctrlpnt.Parent = splineseg
                                        ctrlpntstr = ""
                                        ' AddCtrlPnt keeps each point's saved ID and raises
                                        ' mCtrlPntCnt above it. Parent is set before the point is
                                        ' added.
                                        splineseg.AddCtrlPnt(ctrlpnt)
                                        m += 1
                                        ctrlpntj = ctrlpnti
                                        ' i is moved to the next header line, so after the While
                                        ' ends, the outer loop resumes past the consumed block.
                                        i = ctrlpnti
                                        Exit For
                                    Else
                                        ctrlpntstr = ctrlpntstr & vStr(ctrlpnti) & Chr(13) & Chr(10)
                                    End If
                                Next
                                ' When the inner loop reaches the end without finding another "[",
                                ' the buffer holds the final point. i is then set to the last
                                ' index so the outer loop ends.
                                If ctrlpntstr <> "" Then
                                    'last control point
                                    ctrlpnt = cSegmentPoint.StringToObject(ctrlpntstr)
                                    ctrlpnt.Parent = splineseg
                                    ctrlpntstr = ""
                                    splineseg.AddCtrlPnt(ctrlpnt)
                                    m += 1
                                    i = UBound(vStr)
                                End If
                            End While
                        End If

                End Select
            Next

            Return splineseg
        End If

        '-------------------'
        '      Sphere       '
        '-------------------'
        If vItem(1) = "Sphere" Then
            ' Same keys and the same control point block parsing as the spline branch, building a
            ' cSphere.
            Dim sphereseg As cSphere = New cSphere(TransformMatrix)

            Dim ctrlpntnum As Integer
            Dim ctrlpnt As cSegmentPoint
            Dim ctrlpntstr As String
            Dim ctrlpnti As Integer
            Dim ctrlpntj As Integer
            Dim m As Integer

            For i = 2 To UBound(vStr)
                vItem = vStr(i).Split(":")
                Select Case LCase(vItem(0))
                    Case "id"
                        sphereseg.ID = CInt(vItem(1))
                    Case "spntid"
                        Dim segpnt As New cSegmentPoint(CInt(vItem(1)))
                        sphereseg.StartSegPnt = segpnt
                    Case "epntid"
                        Dim segpnt As New cSegmentPoint(CInt(vItem(1)))
                        sphereseg.EndSegPnt = segpnt
                    Case "objectid"
                        sphereseg.ObjectID = CInt(vItem(1))
                    Case "name"
                        sphereseg.Name = vItem(1)
                    Case "isreflector"
                        If LCase(vItem(1)) = "true" Then
                            sphereseg.IsReflector = True
                        Else
                            sphereseg.IsReflector = False
                        End If
                    Case "isfresnel"
                        If LCase(vItem(1)) = "true" Then
                            sphereseg.IsFresnel = True
                        Else
                            sphereseg.IsFresnel = False
                        End If
                    Case "fresneltype"
                        sphereseg.FresnelType = Integer.Parse(vItem(1))
                    Case "fresnelmethod"
                        sphereseg.FresnelingMethod = Integer.Parse(vItem(1))
                    Case "fresnelheight"
                        sphereseg.FresnelHeight = _CSng(vItem(1))
                    Case "fringe"
                        sphereseg.Fringe = _CDbl(vItem(1))
                    Case "prismnum"
                        sphereseg.PrismNumber = Integer.Parse(vItem(1))
                    Case "surfpropcatalog"
                        sphereseg.SurfPropCatalog = vItem(1)
                    Case "surfpropproperty"
                        sphereseg.SurfPropProperty = vItem(1)
                    Case "isfaceted"
                        If LCase(vItem(1)) = "true" Then
                            sphereseg.IsFaceted = True
                        Else
                            sphereseg.IsFaceted = False
                        End If
                    Case "facetizingmethod"
                        sphereseg.FacetizingMethod = Integer.Parse(vItem(1))
                    Case "facetsegnum"
                        sphereseg.FacetSegNum = Integer.Parse(vItem(1))
                    Case "ctrlpnt"
                        ctrlpntnum = CInt(vItem(1))

                        If ctrlpntnum > 0 Then
                            ctrlpntj = i + 1
                            ctrlpnti = -1
                            m = 0
                            While m <> ctrlpntnum
                                ctrlpntstr = vStr(ctrlpntj) & Chr(13) & Chr(10)
                                For ctrlpnti = ctrlpntj + 1 To UBound(vStr)
                                    If InStr(vStr(ctrlpnti), "[") > 0 Then
                                        ctrlpnt = cSegmentPoint.StringToObject(ctrlpntstr)
                                        ctrlpnt.Parent = sphereseg
                                        ctrlpntstr = ""
                                        sphereseg.AddCtrlPnt(ctrlpnt)
                                        m += 1
                                        ctrlpntj = ctrlpnti
                                        i = ctrlpnti
                                        Exit For
                                    Else
                                        ctrlpntstr = ctrlpntstr & vStr(ctrlpnti) & Chr(13) & Chr(10)
                                    End If
                                Next
                                If ctrlpntstr <> "" Then
                                    'last control point
                                    ctrlpnt = cSegmentPoint.StringToObject(ctrlpntstr)
                                    ctrlpnt.Parent = sphereseg
                                    ctrlpntstr = ""
                                    sphereseg.AddCtrlPnt(ctrlpnt)
                                    m += 1
                                    i = UBound(vStr)
                                End If
                            End While
                        End If

                End Select
            Next

            Return sphereseg
        End If

        '-------------------'
        '      Ellipse      '
        '-------------------'
        If vItem(1) = "Ellipse" Then
            ' Same keys and the same control point block parsing as the spline branch, building a
            ' cEllipse.
            Dim ellipseseg As cEllipse = New cEllipse(TransformMatrix)

            Dim ctrlpntnum As Integer
            Dim ctrlpnt As cSegmentPoint
            Dim ctrlpntstr As String
            Dim ctrlpnti As Integer
            Dim ctrlpntj As Integer
            Dim m As Integer

            For i = 2 To UBound(vStr)
                vItem = vStr(i).Split(":")
                Select Case LCase(vItem(0))
                    Case "id"
                        ellipseseg.ID = CInt(vItem(1))
                    Case "spntid"
                        Dim segpnt As New cSegmentPoint(CInt(vItem(1)))
                        ellipseseg.StartSegPnt = segpnt
                    Case "epntid"
                        Dim segpnt As New cSegmentPoint(CInt(vItem(1)))
                        ellipseseg.EndSegPnt = segpnt
                    Case "objectid"
                        ellipseseg.ObjectID = CInt(vItem(1))
                    Case "name"
                        ellipseseg.Name = vItem(1)
                    Case "isreflector"
                        If LCase(vItem(1)) = "true" Then
                            ellipseseg.IsReflector = True
                        Else
                            ellipseseg.IsReflector = False
                        End If
                    Case "isfresnel"
                        If LCase(vItem(1)) = "true" Then
                            ellipseseg.IsFresnel = True
                        Else
                            ellipseseg.IsFresnel = False
                        End If
                    Case "fresneltype"
                        ellipseseg.FresnelType = Integer.Parse(vItem(1))
                    Case "fresnelmethod"
                        ellipseseg.FresnelingMethod = Integer.Parse(vItem(1))
                    Case "fresnelheight"
                        ellipseseg.FresnelHeight = _CSng(vItem(1))
                    Case "fringe"
                        ellipseseg.Fringe = _CDbl(vItem(1))
                    Case "prismnum"
                        ellipseseg.PrismNumber = Integer.Parse(vItem(1))
                    Case "surfpropcatalog"
                        ellipseseg.SurfPropCatalog = vItem(1)
                    Case "surfpropproperty"
                        ellipseseg.SurfPropProperty = vItem(1)
                    Case "isfaceted"
                        If LCase(vItem(1)) = "true" Then
                            ellipseseg.IsFaceted = True
                        Else
                            ellipseseg.IsFaceted = False
                        End If
                    Case "facetizingmethod"
                        ellipseseg.FacetizingMethod = Integer.Parse(vItem(1))
                    Case "facetsegnum"
                        ellipseseg.FacetSegNum = Integer.Parse(vItem(1))
                    Case "ctrlpnt"
                        ctrlpntnum = CInt(vItem(1))

                        If ctrlpntnum > 0 Then
                            ctrlpntj = i + 1
                            ctrlpnti = -1
                            m = 0
                            While m <> ctrlpntnum
                                ctrlpntstr = vStr(ctrlpntj) & Chr(13) & Chr(10)
                                For ctrlpnti = ctrlpntj + 1 To UBound(vStr)
                                    If InStr(vStr(ctrlpnti), "[") > 0 Then
                                        ctrlpnt = cSegmentPoint.StringToObject(ctrlpntstr)
                                        ctrlpnt.Parent = ellipseseg
                                        ctrlpntstr = ""
                                        ellipseseg.AddCtrlPnt(ctrlpnt)
                                        m += 1
                                        ctrlpntj = ctrlpnti
                                        i = ctrlpnti
                                        Exit For
                                    Else
                                        ctrlpntstr = ctrlpntstr & vStr(ctrlpnti) & Chr(13) & Chr(10)
                                    End If
                                Next
                                If ctrlpntstr <> "" Then
                                    'last control point
                                    ctrlpnt = cSegmentPoint.StringToObject(ctrlpntstr)
                                    ctrlpnt.Parent = ellipseseg
                                    ctrlpntstr = ""
                                    ellipseseg.AddCtrlPnt(ctrlpnt)
                                    m += 1
                                    i = UBound(vStr)
                                End If
                            End While
                        End If

                End Select
            Next

            Return ellipseseg
        End If

        '-------------------'
        '       Conic       '
        '-------------------'
        If vItem(1) = "Conic" Then
            ' Same keys and the same control point block parsing as the spline branch, building a
            ' cConic.
            Dim conicseg As cConic = New cConic(TransformMatrix)

            Dim ctrlpntnum As Integer
            Dim ctrlpnt As cSegmentPoint
            Dim ctrlpntstr As String
            Dim ctrlpnti As Integer
            Dim ctrlpntj As Integer
            Dim m As Integer

            For i = 2 To UBound(vStr)
                vItem = vStr(i).Split(":")
                Select Case LCase(vItem(0))
                    Case "id"
                        conicseg.ID = CInt(vItem(1))
                    Case "spntid"
                        Dim segpnt As New cSegmentPoint(CInt(vItem(1)))
                        conicseg.StartSegPnt = segpnt
                    Case "epntid"
                        Dim segpnt As New cSegmentPoint(CInt(vItem(1)))
                        conicseg.EndSegPnt = segpnt
                    Case "objectid"
                        conicseg.ObjectID = CInt(vItem(1))
                    Case "name"
                        conicseg.Name = vItem(1)
                    Case "isreflector"
                        If LCase(vItem(1)) = "true" Then
                            conicseg.IsReflector = True
                        Else
                            conicseg.IsReflector = False
                        End If
                    Case "isfresnel"
                        If LCase(vItem(1)) = "true" Then
                            conicseg.IsFresnel = True
                        Else
                            conicseg.IsFresnel = False
                        End If
                    Case "fresneltype"
                        conicseg.FresnelType = Integer.Parse(vItem(1))
                    Case "fresnelmethod"
                        conicseg.FresnelingMethod = Integer.Parse(vItem(1))
                    Case "fresnelheight"
                        conicseg.FresnelHeight = _CSng(vItem(1))
                    Case "fringe"
                        conicseg.Fringe = _CDbl(vItem(1))
                    Case "prismnum"
                        conicseg.PrismNumber = Integer.Parse(vItem(1))
                    Case "surfpropcatalog"
                        conicseg.SurfPropCatalog = vItem(1)
                    Case "surfpropproperty"
                        conicseg.SurfPropProperty = vItem(1)
                    Case "isfaceted"
                        If LCase(vItem(1)) = "true" Then
                            conicseg.IsFaceted = True
                        Else
                            conicseg.IsFaceted = False
                        End If
                    Case "facetizingmethod"
                        conicseg.FacetizingMethod = Integer.Parse(vItem(1))
                    Case "facetsegnum"
                        conicseg.FacetSegNum = Integer.Parse(vItem(1))
                    Case "ctrlpnt"
                        ctrlpntnum = CInt(vItem(1))

                        If ctrlpntnum > 0 Then
                            ctrlpntj = i + 1
                            ctrlpnti = -1
                            m = 0
                            While m <> ctrlpntnum
                                ctrlpntstr = vStr(ctrlpntj) & Chr(13) & Chr(10)
                                For ctrlpnti = ctrlpntj + 1 To UBound(vStr)
                                    If InStr(vStr(ctrlpnti), "[") > 0 Then
                                        ctrlpnt = cSegmentPoint.StringToObject(ctrlpntstr)
                                        ctrlpnt.Parent = conicseg
                                        ctrlpntstr = ""
                                        conicseg.AddCtrlPnt(ctrlpnt)
                                        m += 1
                                        ctrlpntj = ctrlpnti
                                        i = ctrlpnti
                                        Exit For
                                    Else
                                        ctrlpntstr = ctrlpntstr & vStr(ctrlpnti) & Chr(13) & Chr(10)
                                    End If
                                Next
                                If ctrlpntstr <> "" Then
                                    'last control point
                                    ctrlpnt = cSegmentPoint.StringToObject(ctrlpntstr)
                                    ctrlpnt.Parent = conicseg
                                    ctrlpntstr = ""
                                    conicseg.AddCtrlPnt(ctrlpnt)
                                    m += 1
                                    i = UBound(vStr)
                                End If
                            End While
                        End If

                End Select
            Next

            Return conicseg
        End If

        ' Reached only when the Type value matches none of the five exact names.
        Return Nothing

    End Function
    ''' <summary>
    ''' Returns the product of the distinct prime factors of the input, found by trial division. For
    ''' example, 12 gives 2·3 = 6, 18 gives 6, 10 gives 10 and 7 gives 7.
    ''' </summary>
    Protected Function SimplifyInteger(ByVal OriginInt As Integer) As Integer
        Dim i As Integer
        Dim coef As Integer
        Dim temp As Integer

        coef = 1
        ' The upper bound is computed once, from the original value. A composite i never divides,
        ' because its prime factors were already divided out; for example, 4 never divides 12 once
        ' every 2 has been removed.
        For i = 2 To OriginInt \ 2
            temp = 0
            While OriginInt Mod i = 0
                ' The division is exact because Mod is 0, so CInt only converts the type.
                OriginInt = CInt(OriginInt / i)
                temp = temp + 1
            End While
            If temp > 0 Then coef = coef * i
        Next

        ' After the loop, the leftover is 1 unless the input was prime, in which case it is the
        ' input itself. Inputs of 1, 0 or below skip the loop and come back unchanged.
        Return coef * OriginInt
    End Function
End Class
