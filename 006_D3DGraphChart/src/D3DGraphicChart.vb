' Implements a WinForms control that draws a grid of Z values over X and Y axes, or a spherical
' (polar) plot, through the c3DGraphicEngine wrapper around Direct3D. Callers size and fill the
' grid with SetBufferSize, SetXAxis, SetYAxis and SetData, build a colour bar with SetColorBar,
' call InitializeD3DDevice, and then call Draw3DMap; both drawing paths return early until the
' device, a data buffer and a colour bar all exist. The Cartesian path runs DrawAxis first, which
' settles the scale box and the shared scaling matrix that the axis lines, tick labels, stage and
' mesh all pass through. The camera (eye, look-at point, up vector, FOV) is kept in fields here
' and pushed to the engine by SetView, which the view properties, mouse handlers and popup-menu
' event handlers all call. The nested cOperation class holds which mouse and modifier combinations
' start rotating, panning, zooming or the popup menu, and raises events back to this class when
' menu items are clicked.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Public Class D3DGraphicChart

#Region "Types and Enumerations"

    ''' <summary>
    ''' Chosen through ChartType: SolidMap keeps each point's Z, PlanarMap sets Z to 0 before
    ''' scaling so the grid lies flat and only colour varies, and ColorData skips the colour-bar
    ''' lookup so colours passed to SetData(Color(,)) are drawn as given.
    ''' </summary>
    Public Enum ChartTypes
        SolidMap
        PlanarMap
        ColorData
    End Enum

    ''' <summary>
    ''' Picks which direction in the XY plane the polar angle 0 points to; DrawHalfPlane and
    ''' DrawGlobalAxisTick turn it into a rotation about Z of 0, 90, 180 or 270 degrees, and the
    ''' value is also handed to clsCandelaPlotEngine.
    ''' </summary>
    Public Enum PolarZeroAxis
        PositiveXAxis
        PositiveYAxis
        NegativeXAxis
        NegativeYAxis
    End Enum

    ''' <summary>
    ''' PlotType decides which branch Draw3DMap takes: Polar hands everything to DrawPolarPlot, and
    ''' Cartesian builds the scaled height map.
    ''' </summary>
    Public Enum PlotTypes
        Cartesian
        Polar
    End Enum

    ''' <summary>
    ''' GreyGradient and ColorBar_Abs are built by SetColorBar(ColorModes, ...); ColorBar_Normalized
    ''' falls into that method's empty Case Else, so no bar is built for it and isColorbarGenerated
    ''' keeps its previous value.
    ''' </summary>
    Public Enum ColorModes
        GreyGradient
        ColorBar_Abs
        ColorBar_Normalized
    End Enum

    ''' <summary>
    ''' Names the four grid cells around a point, as used by QuadNorm; Up and Right mean the +Y and
    ''' +X index neighbours.
    ''' </summary>
    Private Enum Quadrant
        UpRight
        UpLeft
        DownLeft
        DownRight
    End Enum

    ''' <summary>
    ''' One grid sample: X and Y come from the axis arrays, Z from the data, plus the colour and
    ''' normal used when building vertices. Because this is a Structure held in an array, an
    ''' assignment such as mZArray(i, j).Zvalue = ... writes into the array element itself, which
    ''' SetData relies on.
    ''' </summary>
    Private Structure MapPointData
        Dim mXvalue As Double
        Property Xvalue() As Double
            Get
                Return mXvalue
            End Get
            Set(ByVal value As Double)
                mXvalue = value
            End Set
        End Property

        Dim mYvalue As Double
        Property Yvalue() As Double
            Get
                Return mYvalue
            End Get
            Set(ByVal value As Double)
                mYvalue = value
            End Set
        End Property

        Dim mZvalue As Double
        Property Zvalue() As Double
            Get
                Return mZvalue
            End Get
            Set(ByVal value As Double)
                mZvalue = value
            End Set
        End Property

        Dim mDeleted As Boolean

        Public Sub New(ByVal Xvalue As Double, ByVal Yvalue As Double, ByVal Zvalue As Double)
            mXvalue = Xvalue
            mYvalue = Yvalue
            mZvalue = Zvalue
            mDeleted = False
        End Sub

        Public Sub New(ByVal Xvalue As Double, ByVal Yvalue As Double, ByVal Zvalue As Double, ByVal PntColor As Color)
            mXvalue = Xvalue
            mYvalue = Yvalue
            mZvalue = Zvalue
            mColor = PntColor
            mDeleted = False
        End Sub

        Public Sub New(ByVal Xvalue As Double, ByVal Yvalue As Double, ByVal Zvalue As Double, ByVal PntColor As Color, ByVal NormVec As Vector3)
            mXvalue = Xvalue
            mYvalue = Yvalue
            mZvalue = Zvalue
            mColor = PntColor
            mNorm = NormVec
            mDeleted = False
        End Sub

        ''' <summary>
        ''' Unlike the constructors, leaves the colour and the normal as they were.
        ''' </summary>
        Public Sub Setvalue(ByVal Xvalue As Double, ByVal Yvalue As Double, ByVal Zvalue As Double)
            mXvalue = Xvalue
            mYvalue = Yvalue
            mZvalue = Zvalue
            mDeleted = False
        End Sub

        Public Sub Delete()
            mDeleted = True
        End Sub

        Dim mColor As Color
        Property Color() As Color
            Get
                Return mColor
            End Get
            Set(ByVal value As Color)
                mColor = value
            End Set
        End Property

        ''' <summary>
        ''' Picks this point's colour by its Z: below the first bar's low value gives black;
        ''' otherwise the first bar in array order whose inclusive range holds Z wins, and if none
        ''' does, the colour is left unchanged. cArr needs at least one element. Example with bars
        ''' [0, 1] and [1, 2]: Z = 1 lies in both and takes the first bar's colour.
        ''' </summary>
        Public Sub SetColor(ByVal cArr() As cColorBar)
            Dim i As Integer
            If mZvalue < cArr(0).Lowvalue Then
                'if the current data is lower than the lowest bar 
                mColor = Color.Black
                Exit Sub
            End If
            For i = 0 To UBound(cArr)
                If cArr(i).isInRange(mZvalue) Then
                    'if the current data is located in the range
                    mColor = cArr(i).Colour
                    Exit Sub
                End If
            Next i
        End Sub

        Dim mNorm As Vector3
        Property NormVec() As Vector3
            Get
                Return mNorm
            End Get
            Set(ByVal value As Vector3)
                mNorm = value
            End Set
        End Property

    End Structure

    ''' <summary>
    ''' A colour band covering Lowvalue to Highvalue, inclusive at both ends. Neighbouring bands
    ''' built by SetColorBar share an end value, so lookups that scan in order give a boundary value
    ''' to the lower band.
    ''' </summary>
    Public Class cColorBar
        Dim mHvalue As Double
        Property Highvalue() As Double
            Get
                Return mHvalue
            End Get
            Set(ByVal value As Double)
                mHvalue = value
            End Set
        End Property

        Dim mLvalue As Double
        Property Lowvalue() As Double
            Get
                Return mLvalue
            End Get
            Set(ByVal value As Double)
                mLvalue = value
            End Set
        End Property

        Dim mColor As Color
        Property Colour() As Color
            Get
                Return mColor
            End Get
            Set(ByVal value As Color)
                mColor = value
            End Set
        End Property

        ''' <summary>
        ''' Inclusive at both ends; when Lowvalue exceeds Highvalue, no value is in range.
        ''' </summary>
        Public Function isInRange(ByVal v As Double) As Boolean
            If v >= mLvalue AndAlso v <= mHvalue Then
                Return True
            End If
            Return False
        End Function
    End Class

#End Region

#Region "User-defined Events"
    ''' <summary>
    ''' Raised by MouseUp for any button, even a plain click, and after each wheel step when scaling
    ''' is allowed, so listeners can read the new camera through EyePosition, LookAt and UpVector.
    ''' </summary>
    Public Event MouseInteractionDone()

#End Region

#Region "Operations Calculation Class"

    ''' <summary>
    ''' Declared WithEvents, so the Handles mOPClass.* handlers near the end of this class receive
    ''' the popup-menu events it raises.
    ''' </summary>
    Dim WithEvents mOPClass As cOperation
    ''' <summary>
    ''' Holds the interaction settings the mouse handlers consult, namely which actions are allowed
    ''' and which key and button combination starts each one, and owns the popup menu. A menu click
    ''' is matched back to its item type and raised as an event, which the chart turns into a light,
    ''' blend, wireframe or camera change.
    ''' </summary>
    Public Class cOperation

#Region "user-defined Events"
        ''' <summary>
        ''' State carries the item's check state converted to Boolean; with CheckOnClick the item
        ''' has already toggled when its Click fires.
        ''' </summary>
        Event LightSwitching(ByVal State As Boolean)
        Event AlphablendSwitching(ByVal State As Boolean)
        Event WiredSolidSwitching(ByVal State As Boolean)
        ''' <summary>
        ''' Carries the camera vectors given to AddPopupMenuItem for a ChangeView item; the chart's
        ''' handler treats zero vectors in it as leave-unchanged.
        ''' </summary>
        Event ViewChanging(ByVal ViewVectors As cViewVectors)
        Event XYView()
        Event YZView()
        Event XZView()
#End Region

#Region "Internal Variables"
        ''' <summary>
        ''' All four permissions start on; the chart's ClearPopupMenu and AddNewPopupMenuItem switch
        ''' AllowUserPopupMenu off and on.
        ''' </summary>
        Dim mAllowUserTranslation As Boolean = True
        Dim mAllowUserRotation As Boolean = True
        Dim mAllowUserScale As Boolean = True
        Dim mAllowUserPopupMenu As Boolean = True

        ''' <summary>
        ''' Defaults: Alt with the left button pans, the left button alone rotates, and the right
        ''' button opens the menu. The scale default, MouseWheel (8), can never equal the sum
        ''' MouseDown compares against, because a modifier total (a multiple of 16) plus a button
        ''' bit (1, 2 or 4) never makes 8, so zooming then comes only from the wheel handler.
        ''' </summary>
        Dim mUserTranslateKey As ActivateKey = ActivateKey.AltKey Or ActivateKey.MouseLeftButton
        Dim mUserRotateKey As ActivateKey = ActivateKey.MouseLeftButton
        Dim mUserScaleKey As ActivateKey = ActivateKey.MouseWheel
        Dim mUserPopupMenuKey As ActivateKey = ActivateKey.MouseRightButton
        ''' <summary>
        ''' Replaced wholesale by ResetPopupMenu, so a reference taken earlier from PopupMenu keeps
        ''' pointing at the old strip.
        ''' </summary>
        Dim mPopupMenu As New ContextMenuStrip
#End Region

#Region "Internal Classes, Types and Enumerations"


        ''' <summary>
        ''' Per-item record kept in mMenuItemData at the same index as the item's position in
        ''' mPopupMenu.Items; Special holds the cViewVectors for ChangeView items.
        ''' </summary>
        Private Class cMenuItemData
            Public Type As PopupMenuItems
            Public Special As Object
        End Class
        ''' <summary>
        ''' Camera triple for a ChangeView menu item. The parameterless constructor leaves all three
        ''' vectors at zero, which the chart's ViewChanging handler reads as keep the current value.
        ''' </summary>
        Public Class cViewVectors
            Dim mLookAt As Vector3
            Dim mEyePos As Vector3
            Dim mUpVector As Vector3
            Public Property LookAT() As Vector3
                Get
                    Return mLookAt
                End Get
                Set(ByVal value As Vector3)
                    mLookAt = value
                End Set
            End Property

            Public Property EyePos() As Vector3
                Get
                    Return mEyePos
                End Get
                Set(ByVal value As Vector3)
                    mEyePos = value
                End Set
            End Property

            Public Property UpVector() As Vector3
                Get
                    Return mUpVector
                End Get
                Set(ByVal value As Vector3)
                    mUpVector = value
                End Set
            End Property

            Sub New(ByVal LookAT As Vector3, ByVal EyePos As Vector3, ByVal UpVector As Vector3)
                mLookAt = LookAT
                mEyePos = EyePos
                mUpVector = UpVector
            End Sub

            Sub New()
            End Sub

        End Class

        ''' <summary>
        ''' Bit values, so combinations can be formed with Or; MouseDown compares a combination
        ''' against the held modifier total plus the pressed button's bit. Example: AltKey Or
        ''' MouseLeftButton is 32 + 2 = 34, matched when Alt is held and the left button is pressed.
        ''' </summary>
        Public Enum ActivateKey
            None = 0
            MouseRightButton = 1
            MouseLeftButton = 2
            MouseMiddleButton = 4
            MouseWheel = 8
            ShiftKey = 16
            AltKey = 32
            CtrlKey = 64
        End Enum

        ''' <summary>
        ''' When added, only Light, Alphablend, Wired, ChangeView and the three axis views get a
        ''' click handler, and Item_Click acts only on those types.
        ''' </summary>
        Public Enum PopupMenuItems
            Light
            Alphablend
            Wired
            ChangeView
            ColorsSetting
            XYView
            YZView
            XZView
            ' Items 001 and 023 add that only enable the menu; no entry of their own is shown.
            N_A
            Help
            Line
            [Property]
            About
        End Enum

#End Region

#Region "Private Routine"

        ''' <summary>
        ''' Shared Click handler for every menu item. It walks the strip to find the sender's
        ''' position i, which is also its index in mMenuItemData because both are appended together,
        ''' then raises the event for that item's type.
        ''' </summary>
        Private Sub Item_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim tsmiItem As ToolStripMenuItem
            Dim i As Integer = 0
            For Each tsmiItem In mPopupMenu.Items
                If sender Is tsmiItem Then
                    Select Case mMenuItemData(i).Type
                        Case PopupMenuItems.Light
                            ' CheckState converts to Boolean: Unchecked (0) gives False and
                            ' Checked (1) gives True.
                            RaiseEvent LightSwitching(tsmiItem.CheckState)
                        Case PopupMenuItems.Alphablend
                            RaiseEvent AlphablendSwitching(tsmiItem.CheckState)
                        Case PopupMenuItems.Wired
                            RaiseEvent WiredSolidSwitching(tsmiItem.CheckState)
                        Case PopupMenuItems.ChangeView
                            ' Special was set by the ChangeView overload of AddPopupMenuItem.
                            Dim cViewVector As cViewVectors = CType(mMenuItemData(i).Special, cViewVectors)
                            RaiseEvent ViewChanging(cViewVector)
                        Case PopupMenuItems.XYView
                            RaiseEvent XYView()
                        Case PopupMenuItems.XZView
                            RaiseEvent XZView()
                        Case PopupMenuItems.YZView
                            RaiseEvent YZView()
                        Case Else
                    End Select

                End If
                i += 1
            Next tsmiItem
        End Sub

#End Region

#Region "Instantinate and Public routine"

        ''' <summary>
        ''' mMenuItemNum counts the items added since the last reset. It is also the index the next
        ''' item takes in both mMenuItemData and the strip.
        ''' </summary>
        Dim mMenuItemNum As Integer = 0
        Dim mMenuItemData() As cMenuItemData

        ''' <summary>
        ''' Adds a checkable item. Only Light, Alphablend and Wired get a check mark and a click
        ''' handler; any other type is still appended and takes an index, but does nothing when
        ''' clicked.
        ''' </summary>
        Public Sub AddPopupMenuItem(ByVal ItemText As String, ByVal MenuItemType As PopupMenuItems, ByVal DefaultValue As Boolean)
            'add as Check item
            If mMenuItemNum = 0 Then
                ' Starting again at one element replaces any array left over from before
                ' ResetPopupMenu, so stale records cannot break the index match in Item_Click.
                ReDim mMenuItemData(0)
            Else
                ' Grows the array by one and keeps the earlier records; the new slot has index
                ' mMenuItemNum.
                ReDim Preserve mMenuItemData(mMenuItemNum)
            End If
            mMenuItemData(mMenuItemNum) = New cMenuItemData
            mMenuItemData(mMenuItemNum).Type = MenuItemType

            Dim tsmiMnew As New ToolStripMenuItem
            ' Names run Item0, Item1 and so on in the order added; Item_Click matches items by
            ' reference, not by these names.
            tsmiMnew.Name = "Item" & mMenuItemNum
            tsmiMnew.Text = ItemText
            Select Case MenuItemType
                Case PopupMenuItems.Light
                    tsmiMnew.Checked = DefaultValue
                    tsmiMnew.CheckOnClick = True
                    AddHandler tsmiMnew.Click, AddressOf Item_Click

                Case PopupMenuItems.Alphablend
                    tsmiMnew.Checked = DefaultValue
                    tsmiMnew.CheckOnClick = True
                    AddHandler tsmiMnew.Click, AddressOf Item_Click

                Case PopupMenuItems.Wired
                    tsmiMnew.Checked = DefaultValue
                    tsmiMnew.CheckOnClick = True
                    AddHandler tsmiMnew.Click, AddressOf Item_Click

            End Select
            mPopupMenu.Items.Add(tsmiMnew)
            mMenuItemNum += 1
        End Sub

        ''' <summary>
        ''' Adds a plain command item that, for ChangeView, hands ViewVectors to the chart when
        ''' clicked. The object is stored by reference, so later edits to it change what the item
        ''' applies.
        ''' </summary>
        Public Sub AddPopupMenuItem(ByVal ItemText As String, ByVal MenuItemType As PopupMenuItems, ByVal ViewVectors As cViewVectors)
            'add as MenuItems
            If mMenuItemNum = 0 Then
                ReDim mMenuItemData(0)
            Else
                ReDim Preserve mMenuItemData(mMenuItemNum)
            End If
            mMenuItemData(mMenuItemNum) = New cMenuItemData
            mMenuItemData(mMenuItemNum).Type = MenuItemType
            mMenuItemData(mMenuItemNum).Special = ViewVectors

            Dim tsmiMnew As New ToolStripMenuItem
            tsmiMnew.Name = "Item" & mMenuItemNum
            tsmiMnew.Text = ItemText
            Select Case MenuItemType
                Case PopupMenuItems.ChangeView
                    tsmiMnew.CheckOnClick = False
                    AddHandler tsmiMnew.Click, AddressOf Item_Click
            End Select
            mPopupMenu.Items.Add(tsmiMnew)
            mMenuItemNum += 1
        End Sub

        ''' <summary>
        ''' Adds one of the axis-aligned view commands with a fixed caption; any other type still
        ''' takes an index but gets no text and no handler.
        ''' </summary>
        Public Sub AddPopupMenuItem(ByVal MenuItemType As PopupMenuItems)
            'add as MenuItems
            If mMenuItemNum = 0 Then
                ReDim mMenuItemData(0)
            Else
                ReDim Preserve mMenuItemData(mMenuItemNum)
            End If
            mMenuItemData(mMenuItemNum) = New cMenuItemData
            mMenuItemData(mMenuItemNum).Type = MenuItemType

            Dim tsmiMnew As New ToolStripMenuItem
            tsmiMnew.Name = "Item" & mMenuItemNum
            Select Case MenuItemType
                Case PopupMenuItems.XYView
                    tsmiMnew.Text = "XYView"
                    tsmiMnew.CheckOnClick = False
                    AddHandler tsmiMnew.Click, AddressOf Item_Click
                Case PopupMenuItems.XZView
                    tsmiMnew.Text = "XZView"
                    tsmiMnew.CheckOnClick = False
                    AddHandler tsmiMnew.Click, AddressOf Item_Click
                Case PopupMenuItems.YZView
                    tsmiMnew.Text = "YZView"
                    tsmiMnew.CheckOnClick = False
                    AddHandler tsmiMnew.Click, AddressOf Item_Click
            End Select
            mPopupMenu.Items.Add(tsmiMnew)
            mMenuItemNum += 1
        End Sub

        ''' <summary>
        ''' Replaces the strip and starts mMenuItemNum over, so the next item added is again item 0
        ''' in both the strip and mMenuItemData.
        ''' </summary>
        Public Sub ResetPopupMenu()
            mPopupMenu = New ContextMenuStrip
            mMenuItemNum = 0
        End Sub

        Public ReadOnly Property PopupMenu() As ContextMenuStrip
            Get
                Return mPopupMenu
            End Get
        End Property

#End Region

#Region "Public Properities"

        Public Property AllowUserTranslation() As Boolean
            Get
                Return mAllowUserTranslation
            End Get
            Set(ByVal Value As Boolean)
                mAllowUserTranslation = Value
            End Set
        End Property

        Public Property AllowUserRotation() As Boolean
            Get
                Return mAllowUserRotation
            End Get
            Set(ByVal Value As Boolean)
                mAllowUserRotation = Value
            End Set
        End Property
        Public Property AllowUserScale() As Boolean
            Get
                Return mAllowUserScale
            End Get
            Set(ByVal Value As Boolean)
                mAllowUserScale = Value
            End Set
        End Property
        Public Property AllowUserPopupMenu() As Boolean
            Get
                Return mAllowUserPopupMenu
            End Get
            Set(ByVal Value As Boolean)
                mAllowUserPopupMenu = Value
            End Set
        End Property

        ''' <summary>
        ''' MouseDown tests these key properties for equality, not as masks: the combination must
        ''' equal exactly the held modifiers plus the pressed button.
        ''' </summary>
        Public Property RotationKey() As ActivateKey
            Get
                Return mUserRotateKey
            End Get
            Set(ByVal Value As ActivateKey)
                mUserRotateKey = Value
            End Set
        End Property
        Public Property TranslateKey() As ActivateKey
            Get
                Return mUserTranslateKey
            End Get
            Set(ByVal Value As ActivateKey)
                mUserTranslateKey = Value
            End Set
        End Property
        Public Property ScaleKey() As ActivateKey
            Get
                Return mUserScaleKey
            End Get
            Set(ByVal Value As ActivateKey)
                mUserScaleKey = Value
            End Set
        End Property
        Public Property PopupMenyKey() As ActivateKey
            Get
                Return mUserPopupMenuKey
            End Get
            Set(ByVal Value As ActivateKey)
                mUserPopupMenuKey = Value
            End Set
        End Property

#End Region

        Private Sub cOperation_LightSwitching(ByVal State As Boolean) Handles MyClass.LightSwitching

        End Sub
    End Class

#End Region

#Region "Public Properties"

#Region "Polar Plot"
    ''' <summary>
    ''' The polar-plot settings are read only by DrawPolarPlot and its helpers.
    ''' </summary>
    Dim mPlotType As PlotTypes
    Dim mShowPolarCutProfile As Boolean
    Dim mPolarCutProfileAngle As Double
    Dim mPolarZeroAxis As PolarZeroAxis

    Public Property ShowPolarCutProfile() As Boolean
        Get
            Return mShowPolarCutProfile
        End Get
        Set(ByVal value As Boolean)
            mShowPolarCutProfile = value
        End Set
    End Property

    ''' <summary>
    ''' In degrees, in the XY plane, before the ZeroAxis rotation. DrawHalfPlane uses -1 to mean no
    ''' line, so an angle of exactly -1 draws no assistant line.
    ''' </summary>
    Public Property PolarCutProfileAngle() As Double
        Get
            Return mPolarCutProfileAngle
        End Get
        Set(ByVal value As Double)
            mPolarCutProfileAngle = value
        End Set
    End Property
    Public Property ZeroAxis() As PolarZeroAxis
        Get
            Return mPolarZeroAxis
        End Get
        Set(ByVal value As PolarZeroAxis)
            mPolarZeroAxis = value
        End Set
    End Property

    Public Property PlotType() As PlotTypes
        Get
            Return mPlotType
        End Get
        Set(ByVal value As PlotTypes)
            mPlotType = value
        End Set
    End Property

#End Region

#Region "Popup Menu"
    ''' <summary>
    ''' Empties the menu and turns AllowUserPopupMenu off, so the menu key shows nothing until an
    ''' item is added through an overload that switches it back on.
    ''' </summary>
    Public Sub ClearPopupMenu()
        mOPClass.ResetPopupMenu()
        mOPClass.AllowUserPopupMenu = False
    End Sub

    ''' <summary>
    ''' Accepts only XYView, YZView and XZView; other types are ignored, although AllowUserPopupMenu
    ''' is still switched on.
    ''' </summary>
    Public Sub AddNewPopupMenuItem(ByVal ItemType As cOperation.PopupMenuItems)
        mOPClass.AllowUserPopupMenu = True
        Select Case ItemType
            Case cOperation.PopupMenuItems.XYView, cOperation.PopupMenuItems.YZView, cOperation.PopupMenuItems.XZView
                mOPClass.AddPopupMenuItem(ItemType)
        End Select
    End Sub

    ''' <summary>
    ''' Accepts only the checkable types Light, Alphablend and Wired. DefaultValue sets the initial
    ''' check mark only; it is not pushed to the chart's own Light, AlphaBlend or Wireframe.
    ''' </summary>
    Public Sub AddNewPopupMenuItem(ByVal ItemType As cOperation.PopupMenuItems, ByVal ItemText As String, ByVal DefaultValue As Boolean)
        mOPClass.AllowUserPopupMenu = True
        Select Case ItemType
            Case cOperation.PopupMenuItems.Light, cOperation.PopupMenuItems.Alphablend, cOperation.PopupMenuItems.Wired
                mOPClass.AddPopupMenuItem(ItemText, ItemType, DefaultValue)
        End Select
    End Sub

    ''' <summary>
    ''' Unlike the other two overloads, this one leaves AllowUserPopupMenu as it is.
    ''' </summary>
    Public Sub AddNewPopupMenuItem(ByVal ItemType As cOperation.PopupMenuItems, ByVal ItemText As String, ByVal ViewVectors As cOperation.cViewVectors)
        Select Case ItemType
            Case cOperation.PopupMenuItems.ChangeView
                mOPClass.AddPopupMenuItem(ItemText, ItemType, ViewVectors)
        End Select
    End Sub

    Public ReadOnly Property UserOperation() As cOperation
        Get
            Return mOPClass
        End Get
    End Property
#End Region

#Region "View"
    ' camera parameters
    Dim mOPoint As Vector3

    ''' <summary>
    ''' Eye position, look-at point and up vector form the camera. Once InitializeD3DDevice has run,
    ''' these setters push the camera to the engine and redraw at once; before that they only store
    ''' the value, which InitializeD3DDevice then passes on.
    ''' </summary>
    Dim mEyepos As Vector3
    Public Property EyePosition() As Vector3
        Get
            Return mEyepos
        End Get
        Set(ByVal Value As Vector3)
            mEyepos = Value
            If isInitialized Then
                SetView()
                D3DDev.Render()
            End If

        End Set
    End Property

    ''' <summary>
    ''' mScenter is the look-at point: rotation orbits around it, panning moves it, and zooming
    ''' moves the eye along the line toward it. It starts as the zero vector.
    ''' </summary>
    Dim mScenter As Vector3
    Public Property LookAt() As Vector3
        Get
            Return mScenter
        End Get
        Set(ByVal Value As Vector3)
            mScenter = Value
            If isInitialized Then
                SetView()
                D3DDev.Render()
            End If

        End Set
    End Property

    Dim mUpvector As Vector3
    Public Property UpVector() As Vector3
        Get
            Return mUpvector
        End Get
        Set(ByVal Value As Vector3)
            mUpvector = Value
            If isInitialized Then
                SetView()
                D3DDev.Render()
            End If

        End Set
    End Property

    ''' <summary>
    ''' Field of view in radians, set to pi/4 by the constructor; panning and rotation read the
    ''' engine's copy, D3DDev.FOV, to size their moves.
    ''' </summary>
    Dim mFOV As Double
    Public Property FOV() As Double
        Get
            Return mFOV
        End Get
        Set(ByVal Value As Double)
            mFOV = Value
            If isInitialized Then
                SetView()
                D3DDev.Render()
            End If
        End Set
    End Property


    ''' <summary>
    ''' Drag-mode flags set by MouseDown and cleared by MouseUp; MouseMove acts on whichever flag
    ''' equals 1, checking rotate, pan, scale and sphere in that order.
    ''' </summary>
    Dim mMovingViewPoint, mMovingCenter, mScaling, mMovingInteractiveSphere As Integer
    ''' <summary>
    ''' Index of the interactive sphere under the cursor, as last reported by the engine while no
    ''' drag is active; -1 means none, and MouseDown then starts a camera drag instead of a sphere
    ''' drag.
    ''' </summary>
    Dim mOnInteractiveSphereID As Integer
    Dim lastPos As Point
    ''' <summary>
    ''' Camera at the start of a drag. RotateView always rotates from these, so the rotation depends
    ''' on the total mouse offset since MouseDown, not on the last step.
    ''' </summary>
    Dim mStartUpVector As Vector3
    Dim mStartEyePos As Vector3

#End Region

#Region "Scale"
    ''' <summary>
    ''' Bounds of the plotted box in data units. With AutoScale on and a data buffer present,
    ''' DrawAxis overwrites them from the data and axis-origin extents; otherwise the caller's
    ''' values are used, and DrawAxis widens any zero-width range to one unit.
    ''' </summary>
    Dim mScaleXmin As Double
    Dim mScaleXmax As Double
    Dim mScaleYmin As Double
    Dim mScaleYmax As Double
    Dim mScaleZmin As Double
    Dim mScaleZmax As Double

    Dim mAutoScale As Boolean
    Property AutoScale() As Boolean
        Get
            Return mAutoScale
        End Get
        Set(ByVal Value As Boolean)
            mAutoScale = Value
        End Set
    End Property


    Property ScaleXmin() As Double
        Get
            Return mScaleXmin
        End Get
        Set(ByVal Value As Double)
            mScaleXmin = Value
        End Set
    End Property

    Property ScaleXmax() As Double
        Get
            ScaleXmax = mScaleXmax
        End Get
        Set(ByVal Value As Double)
            mScaleXmax = Value
        End Set
    End Property

    Property ScaleYmin() As Double
        Get
            ScaleYmin = mScaleYmin
        End Get
        Set(ByVal Value As Double)
            mScaleYmin = Value
        End Set
    End Property

    Property ScaleYmax() As Double
        Get
            ScaleYmax = mScaleYmax
        End Get
        Set(ByVal Value As Double)
            mScaleYmax = Value
        End Set
    End Property

    Property ScaleZmin() As Double
        Get
            ScaleZmin = mScaleZmin
        End Get
        Set(ByVal Value As Double)
            mScaleZmin = Value
        End Set
    End Property


    Property ScaleZmax() As Double
        Get
            ScaleZmax = mScaleZmax
        End Get
        Set(ByVal Value As Double)
            mScaleZmax = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Point where the three axis lines cross, in data units; with AutoScale on, DrawAxis widens
    ''' the box so that it contains this point.
    ''' </summary>
    Dim mAxisLocation As Vector3
    Public Property O_Position() As Vector3
        Get
            Return mAxisLocation
        End Get
        Set(ByVal Value As Vector3)
            mAxisLocation = Value
        End Set
    End Property

#Region "General Parameters and other system parameters "
    'scale information

    Dim mScalingMatrix As Matrix

    ''' <summary>
    ''' Target world length of each axis before the aspect ratio is applied; the constructor sets
    ''' each to 10, and CalScalingMatrix divides it by the data range.
    ''' </summary>
    Dim mXFixLength, mYFixLength, mZFixLength As Double
    ''' <summary>
    ''' The constructor turns all three on, and nothing in this class changes them afterwards. In
    ''' the polar plot, the X flag controls the theta labels and the Y flag the phi labels.
    ''' </summary>
    Dim mShowXAxisTick, mShowYAxisTick, mShowZAxisTick As Boolean
    Dim mXTitle, mYTitle, mZTitle As String
    ''' <summary>
    ''' On the Cartesian axes these are passed to CalAxisTick as the wanted number of labels; the
    ''' polar plot reuses X as the number of parallels and Y as the number of meridians.
    ''' </summary>
    Dim mXTickNum, mYTickNum, mZTickNum As Integer

    ''' <summary>
    ''' Fill colour of the polar plot's equator disc.
    ''' </summary>
    Dim mHalfPlaneColor As Color
    Dim mTickColor As Color

    ''' <summary>
    ''' Local copies of the engine's render states; the properties below store them here and push
    ''' them to D3DDev once it exists.
    ''' </summary>
    Dim mLight As Boolean
    Dim mAlphablend As Boolean
    Dim mWired As Boolean

    ''' <summary>
    ''' ShowIndicator reaches the engine only through InitializeD3DDevice; the other three are read
    ''' at the next Draw3DMap.
    ''' </summary>
    Dim mShowIndicator As Boolean
    Dim mShowAxis As Boolean
    Dim mShowTitle As Boolean
    Dim mShowStage As Boolean


#End Region

#Region "Configuration"
    Public Property XTickNum() As Integer
        Get
            Return mXTickNum
        End Get
        Set(ByVal Value As Integer)
            mXTickNum = Value
        End Set
    End Property

    Public Property YTickNum() As Integer
        Get
            Return mYTickNum
        End Get
        Set(ByVal Value As Integer)
            mYTickNum = Value
        End Set
    End Property

    Public Property ZTickNum() As Integer
        Get
            Return mZTickNum
        End Get
        Set(ByVal Value As Integer)
            mZTickNum = Value
        End Set
    End Property

    Public Property XTitle() As String
        Get
            Return mXTitle
        End Get
        Set(ByVal Value As String)
            mXTitle = Value
        End Set
    End Property

    Public Property YTitle() As String
        Get
            Return mYTitle
        End Get
        Set(ByVal Value As String)
            mYTitle = Value
        End Set
    End Property

    Public Property ZTitle() As String
        Get
            Return mZTitle
        End Get
        Set(ByVal Value As String)
            mZTitle = Value
        End Set
    End Property

    ''' <summary>
    ''' Relative stretch of the three axes. CalScalingMatrix divides each component by the largest
    ''' one, so only the ratios matter. Example: (2, 1, 1) keeps X at its full fixed length and
    ''' halves Y and Z.
    ''' </summary>
    Dim mAspectRatio As Vector3
    Public Property AspectRatio() As Vector3
        Get
            Return mAspectRatio
        End Get
        Set(ByVal Value As Vector3)
            mAspectRatio = Value
        End Set
    End Property

#End Region

#Region "System Parameters"

#Region "State Parameters"
    ''' <summary>
    ''' Once initialised, setting this re-applies the camera through SetView, which also moves the
    ''' light, before rendering.
    ''' </summary>
    Public Property Light() As Boolean
        Get
            Return mLight
        End Get
        Set(ByVal Value As Boolean)
            mLight = Value
            If isInitialized Then
                D3DDev.LightingON = Value
                SetView()
                D3DDev.Render()
            End If
        End Set
    End Property

    Public Property AlphaBlend() As Boolean
        Get
            Return mAlphablend
        End Get
        Set(ByVal Value As Boolean)
            mAlphablend = Value
            If isInitialized Then
                D3DDev.AlphablendON = Value
                SetView()
                D3DDev.Render()
            End If
        End Set
    End Property

    Public Property Wireframe() As Boolean
        Get
            Return mWired
        End Get
        Set(ByVal Value As Boolean)
            mWired = Value
            If isInitialized Then
                D3DDev.wireframe = Value
                SetView()
                D3DDev.Render()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setter only stores the value; it reaches the engine through InitializeD3DDevice.
    ''' </summary>
    Public Property ShowIndicator() As Boolean
        Get
            Return mShowIndicator
        End Get
        Set(ByVal Value As Boolean)
            mShowIndicator = Value
        End Set
    End Property

    Public Property ShowAxis() As Boolean
        Get
            Return mShowAxis
        End Get
        Set(ByVal Value As Boolean)
            mShowAxis = Value
        End Set
    End Property

    Public Property ShowTitle() As Boolean
        Get
            Return mShowTitle
        End Get
        Set(ByVal Value As Boolean)
            mShowTitle = Value
        End Set
    End Property

    Public Property ShowStage() As Boolean
        Get
            Return mShowStage
        End Get
        Set(ByVal Value As Boolean)
            mShowStage = Value
        End Set
    End Property

    ''' <summary>
    ''' Draw3DArrow draws the arrow list only while this is on, and only the polar plot calls
    ''' Draw3DArrow.
    ''' </summary>
    Public Property DrawArrowOrNot() As Boolean
        Get
            Return mDraw3DArrowOrNot
        End Get
        Set(ByVal Value As Boolean)
            mDraw3DArrowOrNot = Value
        End Set
    End Property

#End Region

#End Region

    ''' <summary>
    ''' True once InitializeD3DDevice has created the engine; many methods that use D3DDev return
    ''' early while this is False.
    ''' </summary>
    Public ReadOnly Property isInitialized() As Boolean
        Get
            isInitialized = mInitialized
        End Get
    End Property

    Public ReadOnly Property isColorbarGenerated() As Boolean
        Get
            Return mColorBarGenerated
        End Get
    End Property

    Public ReadOnly Property ColorNum() As Integer
        Get
            ColorNum = mColorNum
        End Get
    End Property

    Dim mChartType As ChartTypes
    Public Property ChartType() As ChartTypes
        Get
            Return mChartType
        End Get
        Set(ByVal Value As ChartTypes)
            mChartType = Value
        End Set
    End Property

    Dim mColorMode As ColorModes
    Public Property ColorMode() As ColorModes
        Get
            Return mColorMode
        End Get
        Set(ByVal Value As ColorModes)
            mColorMode = Value
        End Set
    End Property

    'call back related
    Dim mCallbackProc As UpdateDataProc
    ''' <summary>
    ''' mCallbackProc is set by SetCallbackProc; while mCallbackEnabled is True, SetView invokes it
    ''' and rebuilds the mesh on every camera change.
    ''' </summary>
    Dim mCallbackEnabled As Boolean
    'three arrows related
    Dim mDraw3DArrowOrNot As Boolean
    ''' <summary>
    ''' Filled by Set3DArrowList with references to the caller's arrow objects and read by
    ''' Draw3DArrow.
    ''' </summary>
    Dim mArrowList() As clsArrowPlotEngine

#End Region

#Region "Form related events"
    ''' <summary>
    ''' Sum of the ActivateKey bits for Alt, Ctrl and Shift held at the last key event. It is
    ''' rebuilt from scratch on every KeyDown and KeyUp, so the sum equals the Or of those bits.
    ''' Example: Ctrl with Shift gives 64 + 16 = 80.
    ''' </summary>
    Dim mCtrlKeys As Integer
    Private Sub D3DGraphicChart_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        mCtrlKeys = 0
        If e.Alt Then
            mCtrlKeys += cOperation.ActivateKey.AltKey
        End If
        If e.Control Then
            mCtrlKeys += cOperation.ActivateKey.CtrlKey
        End If
        If e.Shift Then
            mCtrlKeys += cOperation.ActivateKey.ShiftKey
        End If
    End Sub

    Private Sub D3DGraphicChart_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        mCtrlKeys = 0
        If e.Alt Then
            mCtrlKeys += cOperation.ActivateKey.AltKey
        End If
        If e.Control Then
            mCtrlKeys += cOperation.ActivateKey.CtrlKey
        End If
        If e.Shift Then
            mCtrlKeys += cOperation.ActivateKey.ShiftKey
        End If
    End Sub

    ''' <summary>
    ''' With Opaque and AllPaintingInWmPaint set, WinForms paints no background, so the Render call
    ''' in OnPaint does all the drawing. InitializeD3DDevice sets the same styles again.
    ''' </summary>
    Private Sub D3DGC_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.Opaque Or _
             ControlStyles.AllPaintingInWmPaint, True)

    End Sub

#End Region

#Region "Generating Functions"

#Region "Generating Scaling parameters"

    ''' <summary>
    ''' Builds the data-to-world scaling used by the axis, ticks, stage and mesh. Each axis maps its
    ''' data range onto its fixed length, then shrinks by its share of the largest aspect value.
    ''' Example: X from 0 to 100 with fixed length 10 gives 0.1, and aspect (1, 1, 0.5) halves Z
    ''' only. The matrix only scales, so data keep their position relative to the data origin. The
    ''' ranges must be non-zero, which DrawAxis ensures before calling.
    ''' </summary>
    Private Sub CalScalingMatrix()

        ' Declared as Singles because Matrix.Scaling takes single-precision values.
        Dim XScale, YScale, ZScale As Single
        Dim aspectMax As Double

        XScale = mXFixLength / (mScaleXmax - mScaleXmin)
        YScale = mYFixLength / (mScaleYmax - mScaleYmin)
        ZScale = mZFixLength / (mScaleZmax - mScaleZmin)

        aspectMax = Math.Max(mAspectRatio.X, Math.Max(mAspectRatio.Y, mAspectRatio.Z))
        XScale = XScale * (mAspectRatio.X / aspectMax)
        YScale = YScale * (mAspectRatio.Y / aspectMax)
        ZScale = ZScale * (mAspectRatio.Z / aspectMax)

        mScalingMatrix = Matrix.Scaling(XScale, YScale, ZScale)

    End Sub


#End Region

#Region "Initialize and setting Functions"

    ''' <summary>
    ''' Nothing until InitializeD3DDevice creates it, which is why public entry points check
    ''' isInitialized first.
    ''' </summary>
    Dim D3DDev As c3DGraphicEngine

    ''' <summary>
    ''' Defaults for what callers leave unset: a 10-unit scene box with equal aspect, five ticks
    ''' per axis, and a camera looking at the origin from (30, -30, 30) with Z up.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Created before anything else so that the popup-menu methods work before
        ' InitializeD3DDevice.
        mOPClass = New cOperation
        mXFixLength = 10
        mYFixLength = 10
        mZFixLength = 10
        mAspectRatio = New Vector3(1, 1, 1)
        mShowXAxisTick = True
        mShowYAxisTick = True
        mShowZAxisTick = True
        mXTickNum = 5
        mYTickNum = 5
        mZTickNum = 5
        mTickColor = Color.White
        mHalfPlaneColor = Color.DimGray
        mEyepos = New Vector3(30, -30, 30)
        mUpvector = New Vector3(0, 0, 1)
        mFOV = Math.PI / 4
        ' -1 is the no-sphere value that MouseDown tests.
        mOnInteractiveSphereID = -1
        ' -1 marks that no grid has been sized yet; ClearMap tests for it.
        mArraySize_X = -1
        mArraySize_Y = -1
    End Sub

    ''' <summary>
    ''' Must run before any drawing: it creates the engine on this control, sets the painting
    ''' styles, then copies the render states and camera stored so far into the engine. Property
    ''' setters called before this only store their values.
    ''' </summary>
    Public Sub InitializeD3DDevice()
        D3DDev = New c3DGraphicEngine(Me)
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.Opaque Or _
                    ControlStyles.AllPaintingInWmPaint, True)
        mInitialized = True
        D3DDev.LightingON = mLight
        D3DDev.AlphablendON = mAlphablend
        D3DDev.wireframe = mWired
        ' SetView later overwrites this light position with half the eye position.
        D3DDev.LightPos = New Vector3(30, 30, 30)
        D3DDev.ScreenCenterVector = mScenter
        D3DDev.EyePosition = mEyepos
        D3DDev.Upvector = mUpvector
        D3DDev.FOV = mFOV
        D3DDev.ShowIndicator = mShowIndicator
    End Sub

    Dim mInitialized As Boolean

    ''' <summary>
    ''' The grid, indexed (x index, y index). Its upper bounds are mArraySize_X and mArraySize_Y,
    ''' and mXAxis and mYAxis must have at least as many entries as it has columns and rows.
    ''' </summary>
    Dim mZArray(,) As MapPointData
    ''' <summary>
    ''' True once a grid, or an explicit Nothing data set, exists; Draw3DMap does nothing while it
    ''' is False, and ClearMap resets it.
    ''' </summary>
    Dim mBufferCreated As Boolean
    Dim mXAxis() As Double
    Dim mYAxis() As Double

    'Data Range 
    Dim mArraySize_X, mArraySize_Y As Integer
    ''' <summary>
    ''' The Z extremes drive autoscaling; the whole-grid SetData overloads reset them, and the
    ''' single-point overload only widens them.
    ''' </summary>
    Dim mMaxZvalue, mMinZvalue As Double
    ''' <summary>
    ''' The X and Y extremes are taken from the first and last entries of the axis arrays.
    ''' </summary>
    Dim mMaxXvalue, mMinXvalue As Double
    Dim mMaxYvalue, mMinYvalue As Double

    'color bars
    Dim mColorbar() As cColorBar
    Dim mColorNum As Integer
    ''' <summary>
    ''' Set by SetColorBar. Both drawing paths do nothing while it is False, even for ColorData
    ''' grids whose colours do not come from the bar.
    ''' </summary>
    Dim mColorBarGenerated As Boolean

    ''' <summary>
    ''' Shrinks the grid to a single point and clears mBufferCreated, so Draw3DMap stops drawing
    ''' until new data arrive. Geometries already in the engine stay until the next draw, and the
    ''' stored sizes are kept.
    ''' </summary>
    Public Sub ClearMap()
        If mArraySize_X <> -1 AndAlso mArraySize_Y <> -1 Then
            ReDim mZArray(0, 0)
        End If
        mBufferCreated = False
    End Sub

#End Region

#Region "Drawing Functions"

    ''' <summary>
    ''' Draws only through the engine; because the base method is not called, no Paint event is
    ''' raised.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        If mInitialized Then
            D3DDev.Render()
        End If
    End Sub


    ''' <summary>
    ''' Rebuilds the whole scene from the stored data. Polar plots go entirely to DrawPolarPlot; the
    ''' Cartesian path needs the device, a data buffer and a colour bar, and silently does nothing
    ''' otherwise.
    ''' </summary>
    Public Overridable Sub Draw3DMap()
        If mPlotType = PlotTypes.Polar Then
            DrawPolarPlot()
        Else
            If Not mInitialized Then
                Exit Sub
            End If
            If Not (mBufferCreated) Then
                Exit Sub
            End If

            If Not mColorBarGenerated Then
                Exit Sub
            End If

            ' DrawAxis must come first: it settles the scale box and recomputes mScalingMatrix,
            ' which the mesh and the stage then use.
            DrawAxis()
            ' mZArray is Nothing after SetData(Nothing), which leaves only the axes and the stage.
            If mZArray Is Nothing Then
                D3DDev.RemoveGeometry("Map")
            Else
                MakeIndexedGeometryByData()
            End If
            DrawStage()
            ' SetView also runs any data callback, which rebuilds the mesh a second time.
            SetView()
            D3DDev.Render()
        End If

    End Sub

    ''' <summary>
    ''' The stage is a grey floor under the scaled data box, at the lowest Z of the scale. It is
    ''' removed while ShowStage is off.
    ''' </summary>
    Private Sub DrawStage()
        D3DDev.RemoveGeometry("Stage")
        If Not mShowStage Then
            Exit Sub
        End If
        Dim stage(5) As CustomVertex.PositionNormalColored
        Dim corner() As Vector3 = {New Vector3(mScaleXmin, mScaleYmin, mScaleZmin), New Vector3(mScaleXmax, mScaleYmin, mScaleZmin), New Vector3(mScaleXmax, mScaleYmax, mScaleZmin), New Vector3(mScaleXmin, mScaleYmax, mScaleZmin)}
        ' Two triangles, with corners 0-1-2 and 0-2-3, cover the rectangle at the bottom of the
        ' scale box.
        Dim order() As Integer = {0, 1, 2, 0, 2, 3}
        For i As Integer = 0 To 5
            ' The corners are in data units, so they pass through the same scaling as the mesh.
            stage(i).Position = Vector3.TransformCoordinate(corner(order(i)), mScalingMatrix)
            stage(i).Normal = New Vector3(0, 0, 1)
            stage(i).Color = Color.Gray.ToArgb
        Next i
        D3DDev.AddNewGeometry("Stage", PrimitiveType.TriangleList, 2, stage, VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Diffuse)
    End Sub

    ''' <summary>
    ''' Alternative mesh builder that makes one triangle strip per row of cells. For each column it
    ''' emits the point on row i + 1 and then the point on row i, so consecutive pairs form the two
    ''' triangles of each cell. Each strip is registered as stripN, replacing any earlier one with
    ''' that name.
    ''' </summary>
    Private Sub MakeStripGeometryByData()
        Dim pntColor1, pntColor2 As Color
        Dim v0, v1, v2, v3 As Vector3
        Dim vcIDX As Integer
        Dim VertNum As Integer
        VertNum = mArraySize_X * 2
        Dim scArray(VertNum + 1) As CustomVertex.PositionNormalColored

        vcIDX = 0
        Dim i As Integer = 0
        ' The colour-bar lookup is skipped for ColorData, so colours set by SetData(Color(,)) are
        ' kept.
        If mChartType <> ChartTypes.ColorData Then
            SetDataColor()
        End If
        ' The strip for row i joins grid rows i and i + 1, so i stops one short of the last row.
        For i = 0 To mArraySize_Y - 1
            vcIDX = 0
            For j As Integer = 0 To mArraySize_X - 1
                v0 = New Vector3(mZArray(j, i).Xvalue, mZArray(j, i).Yvalue, mZArray(j, i).Zvalue)
                v2 = NormVec(j, i)
                pntColor1 = mZArray(j, i).Color

                v1 = New Vector3(mZArray(j, i + 1).Xvalue, mZArray(j, i + 1).Yvalue, mZArray(j, i + 1).Zvalue)
                v3 = NormVec(j, i + 1)
                pntColor2 = mZArray(j, i + 1).Color

                scArray(vcIDX).Position = v1
                scArray(vcIDX).Normal = v3
                scArray(vcIDX).Color = pntColor2.ToArgb
                scArray(vcIDX + 1).Position = v0
                scArray(vcIDX + 1).Normal = v2
                scArray(vcIDX + 1).Color = pntColor1.ToArgb

                vcIDX += 2
            Next j
            For j As Integer = 0 To UBound(scArray)
                ' PlanarMap flattens each vertex before scaling, keeping only the colour
                ' variation.
                If mChartType = ChartTypes.PlanarMap Then
                    scArray(j).Z = 0
                End If
                scArray(j).Position = Vector3.TransformCoordinate(scArray(j).Position, mScalingMatrix)
            Next j
            D3DDev.RemoveGeometry("strip" & i)
            D3DDev.AddNewGeometry("strip" & i, PrimitiveType.TriangleStrip, VertNum, scArray, VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Diffuse)
        Next i

    End Sub

    ''' <summary>
    ''' Builds the mesh as one indexed triangle list. There is one vertex per grid point, stored row
    ''' by row with X varying fastest, so point (x, y) is vertex y * XLen + x, where XLen is
    ''' mXAxis.Length. Each cell then gets two triangles from six indices. VertNum is the triangle
    ''' count, two per cell, and is passed as the primitive count.
    ''' </summary>
    Private Sub MakeIndexedGeometryByData()
        Dim iCount As Integer
        Dim VertNum, MapXID, MapYID As Integer

        VertNum = mArraySize_X * mArraySize_Y * 2
        Dim scArray(mXAxis.Length * mYAxis.Length - 1) As CustomVertex.PositionNormalColored
        ' The indices are Short, so the vertex count mXAxis.Length * mYAxis.Length has to stay
        ' within Short's range of 32767.
        Dim iArray(VertNum * 3 - 1) As Short
        iCount = 0
        If mChartType <> ChartTypes.ColorData Then
            SetDataColor()
        End If
        For i As Integer = 0 To mYAxis.Length - 1
            For j As Integer = 0 To mXAxis.Length - 1
                ' Normals come from the unscaled data, while the positions are scaled below; the
                ' normals are not transformed with them.
                scArray(iCount).Position = New Vector3(mZArray(j, i).Xvalue, mZArray(j, i).Yvalue, mZArray(j, i).Zvalue)
                scArray(iCount).Normal = NormVec(j, i)
                scArray(iCount).Color = mZArray(j, i).Color.ToArgb
                iCount += 1
            Next j
        Next i

        For j As Integer = 0 To UBound(scArray)
            If mChartType = ChartTypes.PlanarMap Then
                scArray(j).Z = 0
            End If
            scArray(j).Position = Vector3.TransformCoordinate(scArray(j).Position, mScalingMatrix)
        Next j

        ' Cell iCount lies in row MapYID and column MapXID, with mArraySize_X cells per row. With
        ' p as the cell's lower-left vertex, the triangles are (p, p+1, p+XLen) and (p+XLen, p+1,
        ' p+XLen+1). Example on a 3 by 3 grid: there are 2 cells per row, so cell 3 is row 1,
        ' column 1, p = 4, giving 4, 5, 7 and 7, 5, 8.
        For iCount = 0 To VertNum / 2 - 1
            MapYID = Fix(iCount / mArraySize_X)
            MapXID = iCount - MapYID * mArraySize_X
            iArray(iCount * 6 + 0) = MapYID * mXAxis.Length + MapXID
            iArray(iCount * 6 + 1) = iArray(iCount * 6 + 0) + 1
            iArray(iCount * 6 + 2) = (MapYID + 1) * mXAxis.Length + MapXID
            iArray(iCount * 6 + 3) = iArray(iCount * 6 + 2)
            iArray(iCount * 6 + 4) = iArray(iCount * 6 + 1)
            iArray(iCount * 6 + 5) = (MapYID + 1) * mXAxis.Length + MapXID + 1
        Next iCount

        D3DDev.RemoveGeometry("Map")
        D3DDev.AddNewGeometry("MAP", VertNum, iArray, scArray, VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Diffuse)
    End Sub

    ''' <summary>
    ''' Draws the spherical plot at a fixed radius, independent of the Cartesian scale box, with the
    ''' same three preconditions as the Cartesian path. It clears every geometry and line first,
    ''' then adds the equator disc, the data surface, the arrows, the latitude and longitude net,
    ''' and, if enabled, the cut-profile line.
    ''' </summary>
    Private Sub DrawPolarPlot()
        If Not mInitialized Then
            Exit Sub
        End If
        If Not (mBufferCreated) Then
            Exit Sub
        End If

        If Not mColorBarGenerated Then
            Exit Sub
        End If

        ' The disc, the net and the plot engine all use this one radius in world units.
        Dim RadiusMax As Double = 8
        ' With no data, the frame keeps only the disc, the arrows and the net.
        If mZArray Is Nothing Then
            D3DDev.ClearGeometries()
            D3DDev.ClearLine()
            D3DDev.RemoveLine("profile")
            DrawHalfPlane(RadiusMax, 36)
            Draw3DArrow(mArrowList)
            DrawGlobalLine(mXTickNum, mYTickNum, RadiusMax, Color.White)
            SetView()
            D3DDev.Render()
        Else
            Dim sphPlot As clsCandelaPlotEngine
            Dim zArray(,) As Double
            ' clsCandelaPlotEngine takes plain Double values, so the Z values are copied out of
            ' the grid; the indices run over the axis arrays, which must match the grid's size.
            ReDim zArray(UBound(mXAxis), UBound(mYAxis))
            For i As Integer = 0 To UBound(mXAxis)
                For j As Integer = 0 To UBound(mYAxis)
                    zArray(i, j) = mZArray(i, j).Zvalue
                Next j
            Next i
            ' The plot engine is rebuilt on every polar draw from the current axes and values.
            sphPlot = New clsCandelaPlotEngine(mXAxis, mYAxis, zArray, RadiusMax, mPolarZeroAxis)

            D3DDev.ClearGeometries()
            D3DDev.ClearLine()
            D3DDev.RemoveLine("profile")
            ' The same angle draws the brown assistant diameter on the disc and, further down, the
            ' blue profile line.
            If mShowPolarCutProfile Then
                DrawHalfPlane(RadiusMax, 36, mPolarCutProfileAngle)
            Else
                DrawHalfPlane(RadiusMax, 36)
            End If
            D3DDev.AddNewGeometry("MAP", PrimitiveType.TriangleList, sphPlot.PrimNum, sphPlot.Verts, VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Diffuse)
            Draw3DArrow(mArrowList)
            DrawGlobalLine(mXTickNum, mYTickNum, RadiusMax, Color.White)
            If mShowPolarCutProfile Then
                Dim mVertexarray() As Vector3 = sphPlot.GetProfileLinestripVector(mPolarCutProfileAngle)
                D3DDev.AddNewLine("profile", mVertexarray, Color.Blue, 3)
            Else
                D3DDev.RemoveLine("profile")
            End If
            SetView()
            D3DDev.Render()
        End If
    End Sub

    ''' <summary>
    ''' Adds each arrow held in mArrowList. Solid arrows become four triangle-list pieces keyed Awl,
    ''' AwlB, Log and LogB plus the arrow's index; the others become a single line of width 1 keyed
    ''' ArrowLineStru plus the index. Does nothing unless DrawArrowOrNot is on and a list has been
    ''' set.
    ''' </summary>
    Private Sub Draw3DArrow(ByVal ArrowObjList() As clsArrowPlotEngine)
        If Not mDraw3DArrowOrNot Then
            Exit Sub
        End If
        If mArrowList Is Nothing Then
            Exit Sub
        End If

        For i As Integer = 0 To UBound(mArrowList)
            If mArrowList(i).SolidOrLineStru Then
                D3DDev.AddNewGeometry("Awl" & i.ToString, PrimitiveType.TriangleList, mArrowList(i).AwlPrimNum, mArrowList(i).AwlVerts, VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Diffuse)
                D3DDev.AddNewGeometry("AwlB" & i.ToString, PrimitiveType.TriangleList, mArrowList(i).AwlBPrimNum, mArrowList(i).AwlBVerts, VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Diffuse)
                D3DDev.AddNewGeometry("Log" & i.ToString, PrimitiveType.TriangleList, mArrowList(i).LogPrimNum, mArrowList(i).LogVerts, VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Diffuse)
                D3DDev.AddNewGeometry("LogB" & i.ToString, PrimitiveType.TriangleList, mArrowList(i).LogBPrimNum, mArrowList(i).LogBVerts, VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Diffuse)
            Else
                ' Lines are added by name, so the old one is removed first; the solid pieces need
                ' no removal here because DrawPolarPlot has just cleared all geometries.
                D3DDev.RemoveLine("ArrowLineStru" & i.ToString)
                D3DDev.AddNewLine("ArrowLineStru" & i.ToString, mArrowList(i).GenerateVertexList(), mArrowList(i).ArrowColor, 1)
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Copies the array itself but not the arrows, so later changes to the arrow objects appear at
    ''' the next polar draw; an empty array gives an empty list.
    ''' </summary>
    Public Sub Set3DArrowList(ByVal ArrowObjList() As clsArrowPlotEngine)
        ReDim mArrowList(UBound(ArrowObjList))
        For i As Integer = 0 To UBound(ArrowObjList)
            mArrowList(i) = ArrowObjList(i)
        Next i
    End Sub


#End Region

#Region "Color Related Functions"

    ''' <summary>
    ''' Recolours every grid point from the current colour bar, walking indices from 0 to the stored
    ''' upper bounds, so the grid must be at least that large.
    ''' </summary>
    Private Sub SetDataColor()
        Dim i, j As Integer
        If Not mColorBarGenerated Then
            Exit Sub
        End If
        For i = 0 To mArraySize_X
            For j = 0 To mArraySize_Y
                mZArray(i, j).SetColor(mColorbar)
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Vertex normal for a grid point: the sum of the unit normals of up to four neighbouring
    ''' cells, renormalised. Cells beyond the grid edge return zero vectors and drop out of the sum,
    ''' so a corner point uses one cell and an edge point two; if the sum is zero, the result is +Z.
    ''' </summary>
    Private Function NormVec(ByVal XID As Integer, ByVal YID As Integer) As Vector3
        Dim v1, v2, v3, v4, vn As Vector3

        v1 = QuadNorm(XID, YID, Quadrant.UpRight)
        v2 = QuadNorm(XID, YID, Quadrant.UpLeft)
        v3 = QuadNorm(XID, YID, Quadrant.DownLeft)
        v4 = QuadNorm(XID, YID, Quadrant.DownRight)
        vn = v1 + v2 + v3 + v4
        If vn.Length() = 0 Then
            Return New Vector3(0, 0, 1)
        Else
            Return Vector3.Normalize(vn)
        End If

    End Function

    ''' <summary>
    ''' Unit normal of one cell next to (XID, YID), from the cross product of the edge to the X
    ''' neighbour and the edge to the Y neighbour. The grid is axis-aligned, so the X edge has no Y
    ''' part and the Y edge no X part. The operand order is swapped per quadrant so that, for
    ''' ascending axes, every quadrant's normal has positive Z. Example: flat data give (dx, 0, 0) ×
    ''' (0, dy, 0) = (0, 0, dx*dy), which is +Z.
    ''' </summary>
    Private Function QuadNorm(ByVal XID As Integer, ByVal YID As Integer, ByVal Quad As Quadrant) As Vector3
        Dim v, v1, v2 As Vector3
        Select Case Quad
            Case Quadrant.UpRight
                ' A cell beyond the grid returns a zero vector, not +Z, so NormVec's sum ignores
                ' it; a degenerate cell, by contrast, counts as +Z.
                If XID + 1 > mArraySize_X Or YID + 1 > mArraySize_Y Then
                    Return New Vector3(0, 0, 0)
                End If
                v1 = New Vector3(mZArray(XID + 1, YID).Xvalue - mZArray(XID, YID).Xvalue, 0, mZArray(XID + 1, YID).Zvalue - mZArray(XID, YID).Zvalue)
                v2 = New Vector3(0, mZArray(XID, YID + 1).Yvalue - mZArray(XID, YID).Yvalue, mZArray(XID, YID + 1).Zvalue - mZArray(XID, YID).Zvalue)
                v = Vector3.Cross(v1, v2)
                If v.Length() <> 0 Then
                    Return Vector3.Normalize(v)
                Else
                    Return New Vector3(0, 0, 1)
                End If
            Case Quadrant.UpLeft
                If XID - 1 < 0 Or YID + 1 > mArraySize_Y Then
                    Return New Vector3(0, 0, 0)
                End If
                v1 = New Vector3(0, mZArray(XID, YID + 1).Yvalue - mZArray(XID, YID).Yvalue, mZArray(XID, YID + 1).Zvalue - mZArray(XID, YID).Zvalue)
                v2 = New Vector3(mZArray(XID - 1, YID).Xvalue - mZArray(XID, YID).Xvalue, 0, mZArray(XID - 1, YID).Zvalue - mZArray(XID, YID).Zvalue)
                v = Vector3.Cross(v1, v2)
                If v.Length() <> 0 Then
                    Return Vector3.Normalize(v)
                Else
                    Return New Vector3(0, 0, 1)
                End If
            Case Quadrant.DownLeft
                If XID - 1 < 0 Or YID - 1 < 0 Then
                    Return New Vector3(0, 0, 0)
                End If
                v1 = New Vector3(mZArray(XID - 1, YID).Xvalue - mZArray(XID, YID).Xvalue, 0, mZArray(XID - 1, YID).Zvalue - mZArray(XID, YID).Zvalue)
                v2 = New Vector3(0, mZArray(XID, YID - 1).Yvalue - mZArray(XID, YID).Yvalue, mZArray(XID, YID - 1).Zvalue - mZArray(XID, YID).Zvalue)
                v = Vector3.Cross(v1, v2)
                If v.Length() <> 0 Then
                    Return Vector3.Normalize(v)
                Else
                    Return New Vector3(0, 0, 1)
                End If
            Case Quadrant.DownRight
                If XID + 1 > mArraySize_X Or YID - 1 < 0 Then
                    Return New Vector3(0, 0, 0)
                End If
                v1 = New Vector3(0, mZArray(XID, YID - 1).Yvalue - mZArray(XID, YID).Yvalue, mZArray(XID, YID - 1).Zvalue - mZArray(XID, YID).Zvalue)
                v2 = New Vector3(mZArray(XID + 1, YID).Xvalue - mZArray(XID, YID).Xvalue, 0, mZArray(XID + 1, YID).Zvalue - mZArray(XID, YID).Zvalue)
                v = Vector3.Cross(v1, v2)
                If v.Length() <> 0 Then
                    Return Vector3.Normalize(v)
                Else
                    Return New Vector3(0, 0, 1)
                End If
            Case Else
                Return New Vector3(0, 0, 0)
        End Select
    End Function

#End Region

#Region "Main Sub for setting--getting data and axis"
    ''' <summary>
    ''' Allocates an empty grid of XSize by YSize points with default axes. Because XSize is an
    ''' Integer, the calls below pick the Steps overloads, giving XSize evenly spaced values from 0
    ''' to 1; for example, XSize 5 gives 0, 0.25, 0.5, 0.75 and 1. The points keep zero X and Y
    ''' until SetData(XID, YID, Z) fills them.
    ''' </summary>
    Public Sub SetBufferSize(ByVal XSize As Integer, ByVal YSize As Integer)
        ReDim mXAxis(XSize - 1)
        ReDim mYAxis(YSize - 1)
        ReDim mZArray(XSize - 1, YSize - 1)
        mBufferCreated = True
        SetXAxis(0, 1, XSize)
        SetYAxis(0, 1, YSize)
        ' Stored as upper bounds (size - 1), which is the form the loops and edge checks use.
        mArraySize_X = XSize - 1
        mArraySize_Y = YSize - 1
    End Sub
#End Region

#Region "Axis"

    ''' <summary>
    ''' Interval overload, chosen when the third argument is a Double. The count is the range
    ''' divided by the interval, rounded by CInt, plus one. Example: 0 to 10 by 2.5 gives 5 values
    ''' ending at 10, while 0 to 10 by 3 gives CInt(3.33) + 1 = 4 values ending at 9, though the
    ''' stored maximum is still 10. Passing an Integer such as 2 selects the Steps overload instead.
    ''' </summary>
    Public Sub SetXAxis(ByVal sXValue As Double, ByVal eXValue As Double, ByVal XInteval As Double)
        Dim XSize As Integer = CInt((eXValue - sXValue) / XInteval) + 1
        ReDim mXAxis(XSize - 1)
        For i As Integer = 0 To XSize - 1
            mXAxis(i) = sXValue + i * XInteval
        Next i
        mMaxXvalue = eXValue
        mMinXvalue = sXValue
    End Sub

    ''' <summary>
    ''' Steps overload: Steps values from start to end inclusive, spaced (end - start) / (Steps - 1)
    ''' apart; for example, 0 to 1 with 3 steps gives 0, 0.5 and 1. Steps must be at least 2.
    ''' </summary>
    Public Sub SetXAxis(ByVal sXValue As Double, ByVal eXValue As Double, ByVal Steps As Integer)
        Dim XInterval As Double
        XInterval = (eXValue - sXValue) / (Steps - 1)
        ReDim mXAxis(Steps - 1)
        For i As Integer = 0 To Steps - 1
            mXAxis(i) = sXValue + i * XInterval
        Next i
        mMaxXvalue = eXValue
        mMinXvalue = sXValue
    End Sub

    ''' <summary>
    ''' Copies the caller's values and takes the first as the minimum and the last as the maximum,
    ''' so the array is expected in ascending order.
    ''' </summary>
    Public Sub SetXAxis(ByVal xArr() As Double)
        ReDim mXAxis(UBound(xArr))
        For i As Integer = 0 To UBound(xArr)
            mXAxis(i) = xArr(i)
        Next i
        mMaxXvalue = mXAxis(UBound(mXAxis))
        mMinXvalue = mXAxis(0)
    End Sub

    ''' <summary>
    ''' Follows the same rules as the matching SetXAxis overload, for the Y axis.
    ''' </summary>
    Public Sub SetYAxis(ByVal sYValue As Double, ByVal eYValue As Double, ByVal YInteval As Double)
        Dim YSize As Integer

        YSize = CInt((eYValue - sYValue) / YInteval) + 1
        ReDim mYAxis(YSize - 1)
        For i As Integer = 0 To YSize - 1
            mYAxis(i) = sYValue + i * YInteval
        Next i
        mMaxYvalue = eYValue
        mMinYvalue = sYValue
    End Sub

    Public Sub SetYAxis(ByVal sYValue As Double, ByVal eYValue As Double, ByVal Steps As Integer)
        Dim YInterval As Double
        YInterval = (eYValue - sYValue) / (Steps - 1)
        ReDim mYAxis(Steps - 1)
        For i As Integer = 0 To Steps - 1
            mYAxis(i) = sYValue + i * YInterval
        Next i
        mMaxYvalue = eYValue
        mMinYvalue = sYValue
    End Sub

    Public Sub SetYAxis(ByVal yArr() As Double)
        ReDim mYAxis(UBound(yArr))
        For i As Integer = 0 To UBound(yArr)
            mYAxis(i) = yArr(i)
        Next i
        mMaxYvalue = mYAxis(UBound(mYAxis))
        mMinYvalue = mYAxis(0)
    End Sub

#End Region

#Region "Data"
    ''' <summary>
    ''' Fills the grid from a Z array sized like the axes, pairing Z(i, j) with mXAxis(i) and
    ''' mYAxis(j) and recording the Z extremes for autoscaling. Passing Nothing clears the grid but
    ''' still marks the buffer ready, so Draw3DMap shows the axes and stage without a surface. The
    ''' stored upper bounds are not changed here; they come from SetBufferSize or from the overloads
    ''' that take axes.
    ''' </summary>
    Public Sub SetData(ByVal Zvalue(,) As Double)
        Dim i, j As Integer
        If Zvalue Is Nothing Then
            mZArray = Nothing
            mBufferCreated = True
            Exit Sub
        End If

        ReDim mZArray(UBound(Zvalue, 1), UBound(Zvalue, 2))


        ' The extremes start at plus and minus 1e20, so the first sample replaces both.
        mMaxZvalue = -1.0E+20
        mMinZvalue = 1.0E+20

        For i = 0 To UBound(Zvalue, 1)
            For j = 0 To UBound(Zvalue, 2)
                mZArray(i, j).Zvalue = Zvalue(i, j)
                mZArray(i, j).Xvalue = mXAxis(i)
                mZArray(i, j).Yvalue = mYAxis(j)
                If mZArray(i, j).Zvalue >= mMaxZvalue Then
                    mMaxZvalue = mZArray(i, j).Zvalue
                End If
                If mZArray(i, j).Zvalue <= mMinZvalue Then
                    mMinZvalue = mZArray(i, j).Zvalue
                End If
            Next j
        Next i
        mBufferCreated = True
    End Sub

    ''' <summary>
    ''' Grid for ColorData charts: every Z is 0 and each point keeps the given colour, so with
    ''' ChartType ColorData the mesh is drawn in exactly these colours. Both Z extremes therefore
    ''' become 0.
    ''' </summary>
    Public Sub SetData(ByVal Zcolor(,) As Color)
        Dim i, j As Integer
        ReDim mZArray(UBound(Zcolor, 1), UBound(Zcolor, 2))

        mMaxZvalue = -1.0E+20
        mMinZvalue = 1.0E+20

        For i = 0 To UBound(Zcolor, 1)
            For j = 0 To UBound(Zcolor, 2)
                mZArray(i, j).Zvalue = 0
                mZArray(i, j).Xvalue = mXAxis(i)
                mZArray(i, j).Yvalue = mYAxis(j)
                mZArray(i, j).Color = Zcolor(i, j)
                If mZArray(i, j).Zvalue >= mMaxZvalue Then
                    mMaxZvalue = mZArray(i, j).Zvalue
                End If
                If mZArray(i, j).Zvalue <= mMinZvalue Then
                    mMinZvalue = mZArray(i, j).Zvalue
                End If
            Next j
        Next i
        mBufferCreated = True
    End Sub

    ''' <summary>
    ''' Checks that the axes match the Z array's bounds and returns silently if they don't. The axes
    ''' are set before the data because SetData reads mXAxis and mYAxis; the upper bounds are then
    ''' stored for the mesh builders.
    ''' </summary>
    Public Sub SetData(ByVal XAxis() As Double, ByVal YAxis() As Double, ByVal ZValue(,) As Double)
        If UBound(XAxis) <> UBound(ZValue, 1) Then
            Exit Sub
        End If
        If UBound(YAxis) <> UBound(ZValue, 2) Then
            Exit Sub
        End If
        SetXAxis(XAxis)
        SetYAxis(YAxis)
        SetData(ZValue)
        mArraySize_X = UBound(XAxis)
        mArraySize_Y = UBound(YAxis)

    End Sub

    Public Sub SetData(ByVal XAxis() As Double, ByVal YAxis() As Double, ByVal ZColor(,) As Color)
        If UBound(XAxis) <> UBound(ZColor, 1) Then
            Exit Sub
        End If
        If UBound(YAxis) <> UBound(ZColor, 2) Then
            Exit Sub
        End If
        SetXAxis(XAxis)
        SetYAxis(YAxis)
        SetData(ZColor)
        mArraySize_X = UBound(XAxis)
        mArraySize_Y = UBound(YAxis)
    End Sub

    ''' <summary>
    ''' Updates one point in place; the buffer must exist and the indices must lie within it. The
    ''' extremes only widen: overwriting the maximum with a smaller value leaves mMaxZvalue at the
    ''' old maximum.
    ''' </summary>
    Public Sub SetData(ByVal XID As Integer, ByVal YID As Integer, ByVal Zvalue As Double)
        If Not mBufferCreated Then
            Exit Sub
        End If
        mZArray(XID, YID).Zvalue = Zvalue
        mZArray(XID, YID).Xvalue = mXAxis(XID)
        mZArray(XID, YID).Yvalue = mYAxis(YID)
        If mZArray(XID, YID).Zvalue >= mMaxZvalue Then
            mMaxZvalue = mZArray(XID, YID).Zvalue
        End If
        If mZArray(XID, YID).Zvalue <= mMinZvalue Then
            mMinZvalue = mZArray(XID, YID).Zvalue
        End If

    End Sub

#End Region

#Region "Color Bars"

    ''' <summary>
    ''' Stores a copy of each band, so later edits to the caller's cColorBar objects do not change
    ''' the chart. Band order is kept, and lookups give a shared boundary value to the earlier band.
    ''' </summary>
    Public Sub SetColorBar(ByVal cbar() As cColorBar)
        Dim i As Integer
        ReDim mColorbar(UBound(cbar))
        For i = 0 To UBound(cbar)
            mColorbar(i) = New cColorBar
            With mColorbar(i)
                .Colour = cbar(i).Colour
                .Highvalue = cbar(i).Highvalue
                .Lowvalue = cbar(i).Lowvalue
            End With
        Next i
        mColorBarGenerated = True
    End Sub

    ''' <summary>
    ''' Builds cSteps bands between LowestValue and HighestValue; cSteps must exceed 2, since both
    ''' modes divide by cSteps - 2. GreyGradient puts a black catch-all band below LowestValue at
    ''' index 0, cSteps - 2 equal grey bands in between, and a white catch-all band above
    ''' HighestValue at the end.
    ''' </summary>
    Public Sub SetColorBar(ByVal ColorBarMode As ColorModes, ByVal cSteps As Integer, ByVal LowestValue As Double, ByVal HighestValue As Double)
        Select Case ColorBarMode
            Case ColorModes.GreyGradient
                'prepair the colorbar from black to grey to white
                ReDim mColorbar(cSteps - 1)
                Dim Interval As Double
                ' Example: cSteps 10 over the range 0 to 8 gives an interval of 1 and a grey step
                ' of 32, so band 1 covers 0 to 1 at grey 32, and band 8 covers 7 to 8 at 256,
                ' capped to 255.
                Interval = (HighestValue - LowestValue) / (cSteps - 2)
                Dim Splitnum As Integer
                ' Assigning to Integer rounds the quotient. Band i gets grey level i * Splitnum,
                ' capped at 255 for the top bands.
                Splitnum = 256 / (cSteps - 2)
                For i As Integer = 1 To cSteps - 2
                    mColorbar(i) = New cColorBar
                    With mColorbar(i)
                        .Colour = Color.FromArgb(Math.Min(i * Splitnum, 255), Math.Min(i * Splitnum, 255), Math.Min(i * Splitnum, 255))
                        .Lowvalue = LowestValue + (i - 1) * Interval
                        .Highvalue = LowestValue + i * Interval
                    End With
                Next i
                mColorbar(0) = New cColorBar
                mColorbar(0).Colour = Color.FromArgb(0, 0, 0)
                ' Band 0 ends exactly at LowestValue, so LowestValue itself resolves to black in
                ' ordered lookups.
                mColorbar(0).Lowvalue = -1.0E+20
                mColorbar(0).Highvalue = LowestValue
                mColorbar(cSteps - 1) = New cColorBar
                mColorbar(cSteps - 1).Colour = Color.FromArgb(255, 255, 255)
                mColorbar(cSteps - 1).Lowvalue = HighestValue
                mColorbar(cSteps - 1).Highvalue = 1.0E+20
                mColorBarGenerated = True

            ' ColorBar_Abs makes cSteps - 1 bands of equal width starting at LowestValue, with the
            ' hue step t running from 0 to 510 across them, plus a red catch-all band above
            ' HighestValue. Values below LowestValue get black from MapPointData.SetColor.
            Case ColorModes.ColorBar_Abs
                ReDim mColorbar(cSteps - 1)
                Dim Interval As Double
                Interval = (HighestValue - LowestValue) / (cSteps - 2)
                Dim Splitnum As Integer
                Splitnum = 512 / (cSteps - 2)
                For i As Integer = 0 To cSteps - 2
                    mColorbar(i) = New cColorBar
                    Dim r, g, b, t As Integer
                    With mColorbar(i)
                        ' Up to t = 255, r fades down and g up; beyond that, g fades down and b
                        ' up. Color.FromArgb takes red, green and blue in that order, so the
                        ' variable b fills the red channel and r the blue one, and the bands run
                        ' from blue through green to red. Example with cSteps 6: the step is 128,
                        ' band 0 is (0, 0, 255), band 2 has t = 256 giving (1, 254, 0), and band 4
                        ' has t = 510 giving (255, 0, 0).
                        t = Math.Min(i * Splitnum, 510)
                        If t <= 255 Then
                            r = 255 - t
                            g = t
                            b = 0
                        Else
                            r = 0
                            g = 255 - (t - 255)
                            b = t - 255
                        End If
                        .Colour = Color.FromArgb(b, g, r)
                        ' Band i covers Low + i * Interval to one Interval above that. The last of
                        ' these bands, i = cSteps - 2, starts at HighestValue and overlaps the
                        ' catch-all band after it.
                        .Lowvalue = LowestValue + i * Interval
                        .Highvalue = .Lowvalue + Interval
                    End With
                Next i

                mColorbar(cSteps - 1) = New cColorBar
                mColorbar(cSteps - 1).Colour = Color.FromArgb(255, 0, 0)
                mColorbar(cSteps - 1).Lowvalue = HighestValue
                mColorbar(cSteps - 1).Highvalue = 1.0E+20
                mColorBarGenerated = True

            Case Else

        End Select
    End Sub
    ''' <summary>
    ''' Returns the stored array itself, not a copy, so changes to its bands affect later colouring;
    ''' it is Nothing before any bar is set.
    ''' </summary>
    Public Function GetColorBar() As cColorBar()
        Return mColorbar
    End Function

    ''' <summary>
    ''' Colour for a Z value, used to tint the Z tick labels. Returns white when no bar exists, and
    ''' the first or last band's colour outside the bar's overall range; otherwise it returns the
    ''' first band containing v. If v falls in a gap between bands, c is returned unset, which is
    ''' Color.Empty.
    ''' </summary>
    Private Function DrawColor(ByVal v As Double) As Color
        Dim c As Color
        If Not isColorbarGenerated Then
            Return Color.White
        End If
        If v < mColorbar(0).Lowvalue Then
            Return mColorbar(0).Colour
        End If
        If v > mColorbar(UBound(mColorbar)).Highvalue Then
            Return mColorbar(UBound(mColorbar)).Colour
        End If

        For i As Integer = 0 To UBound(mColorbar)
            If mColorbar(i).isInRange(v) Then
                Return mColorbar(i).Colour
            End If
        Next i
        Return c
    End Function

#End Region

#Region "Axis Routine"
    ''' <summary>
    ''' Recomputes the scale box and the scaling matrix, then, if axes are shown, draws the three
    ''' axis lines, the tick labels and the titles. The box and matrix are updated even when axes
    ''' are hidden, because the mesh and stage depend on them. All 3D text is cleared up front, so
    ''' hiding the axes also removes the labels.
    ''' </summary>
    Private Sub DrawAxis()
        If Not mInitialized Then
            Exit Sub
        End If

        Dim axis(5) As CustomVertex.PositionNormalColored
        Dim i0 As Integer
        Dim matTitle As Material
        Dim matRot As Matrix

        D3DDev.RemoveGeometry("Axis")
        D3DDev.Clear3DText()

        ' Autoscaling spans both the data and the axis origin, so the axes stay inside the box.
        If mAutoScale AndAlso mBufferCreated Then
            mScaleXmin = Math.Min(mMinXvalue, mAxisLocation.X)
            mScaleXmax = Math.Max(mMaxXvalue, mAxisLocation.X)
            mScaleYmin = Math.Min(mMinYvalue, mAxisLocation.Y)
            mScaleYmax = Math.Max(mMaxYvalue, mAxisLocation.Y)
            mScaleZmin = Math.Min(mMinZvalue, mAxisLocation.Z)
            mScaleZmax = Math.Max(mMaxZvalue, mAxisLocation.Z)
        End If
        ' A zero-width range would divide by zero in CalScalingMatrix, so it is widened to one
        ' unit.
        If mScaleXmin = mScaleXmax Then
            mScaleXmax = mScaleXmin + 1.0R
        End If

        If mScaleYmin = mScaleYmax Then
            mScaleYmax = mScaleYmin + 1.0R
        End If

        If mScaleZmin = mScaleZmax Then
            mScaleZmax = mScaleZmin + 1.0R
        End If

        CalScalingMatrix()

        If mShowAxis = False Then
            Exit Sub
        End If

        ' Each axis line runs across the box through mAxisLocation: X in red, Y in green, Z in
        ' blue, given as vertex pairs for a line list of 3 lines.
        axis(0).Position = New Vector3(mScaleXmin, mAxisLocation.Y, mAxisLocation.Z)
        axis(0).Color = Color.Red.ToArgb()
        axis(1).Position = New Vector3(mScaleXmax, mAxisLocation.Y, mAxisLocation.Z)
        axis(1).Color = Color.Red.ToArgb()
        axis(2).Position = New Vector3(mAxisLocation.X, mScaleYmin, mAxisLocation.Z)
        axis(2).Color = Color.Green.ToArgb()
        axis(3).Position = New Vector3(mAxisLocation.X, mScaleYmax, mAxisLocation.Z)
        axis(3).Color = Color.Green.ToArgb()
        axis(4).Position = New Vector3(mAxisLocation.X, mAxisLocation.Y, mScaleZmin)
        axis(4).Color = Color.Blue.ToArgb()
        axis(5).Position = New Vector3(mAxisLocation.X, mAxisLocation.Y, mScaleZmax)
        axis(5).Color = Color.Blue.ToArgb()

        'scale the axis
        For i0 = 0 To UBound(axis)
            axis(i0).Position = Vector3.TransformCoordinate(axis(i0).Position, mScalingMatrix)
        Next i0
        D3DDev.AddNewGeometry("Axis", PrimitiveType.LineList, 3, axis, VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Diffuse, Color.Yellow)
        DrawAxisTick()

        If mShowTitle = False Then
            Exit Sub
        End If

        matTitle = New Material
        matTitle.Diffuse = Color.AliceBlue
        ' Each title sits at the midpoint of its axis, moved back 0.2 units per character (1.2 /
        ' 6) along the text direction. The X title is also moved 4 units in -Y, and the Y and Z
        ' titles 3.5 units in -X. Example: a 5-character X title shifts 1 unit in -X.
        If mXTitle <> "" Then
            D3DDev.AddNew3DText("XTITLE", mXTitle, 8, System.Drawing.FontStyle.Regular, New Vector3(1.0F, 0.0F, 0.0F), 0.0R, (axis(0).Position + axis(1).Position) * 0.5! + New Vector3(-1.2 * Len(mXTitle) / 6.0, -4.0!, 0.0!), matTitle)
        End If
        If mYTitle <> "" Then
            D3DDev.AddNew3DText("YTITLE", mYTitle, 8, System.Drawing.FontStyle.Regular, New Vector3(0.0F, 0.0F, 1.0F), System.Math.PI / 2, (axis(2).Position + axis(3).Position) * 0.5! + New Vector3(-3.5!, -1.2 * Len(mYTitle) / 6.0, 0.0!), matTitle)
        End If
        If mZTitle <> "" Then
            ' Orients the Z title: rotate about Z by 90 degrees, then about X by 90 degrees
            ' (DirectX applies the left factor first), then translate to the Z axis midpoint.
            matRot = Microsoft.DirectX.Matrix.RotationX(System.Math.PI / 2)
            matRot = Microsoft.DirectX.Matrix.RotationZ(System.Math.PI / 2) * matRot
            D3DDev.AddNew3DText("ZTITLE", mZTitle, 8, System.Drawing.FontStyle.Regular, matRot * Matrix.Translation((axis(4).Position + axis(5).Position) * 0.5! + New Vector3(-3.5!, 0.0!, -1.2 * Len(mZTitle) / 6.0)), matTitle)
        End If

        D3DDev.Render()

    End Sub

#End Region

#Region "DrawPolar Plot Axis routines"
    ''' <summary>
    ''' Draws the polar plot's equator as a disc of SurfaceCount triangle wedges around the origin
    ''' in the z = 0 plane; a colatitude of 90 degrees gives sin 1 and cos 0. Example: 36 wedges are
    ''' 10 degrees each. AssistantLine, in degrees, adds a brown diameter at that angle, turned with
    ''' the zero axis; the default of -1 means no line.
    ''' </summary>
    Private Sub DrawHalfPlane(ByVal Radius As Double, ByVal SurfaceCount As Integer, Optional ByVal AssistantLine As Double = -1)
        Dim steps As Integer
        Dim ang1, ang2 As Double
        Dim myarray(SurfaceCount * 3 - 1) As CustomVertex.PositionNormalColored

        ang1 = 90
        For steps = 0 To SurfaceCount - 1
            ang2 = steps * (360 / SurfaceCount)
            myarray(steps * 3).X = Radius * Math.Sin(ang1 / 180 * Math.PI) * Math.Cos(ang2 / 180 * Math.PI)
            myarray(steps * 3).Y = Radius * Math.Sin(ang1 / 180 * Math.PI) * Math.Sin(ang2 / 180 * Math.PI)
            myarray(steps * 3).Z = Radius * Math.Cos(ang1 / 180 * Math.PI)
            myarray(steps * 3).Normal = New Vector3(0, 0, 1)
            myarray(steps * 3).Color = mHalfPlaneColor.ToArgb()
            ang2 = (steps + 1) * (360 / SurfaceCount)
            myarray(steps * 3 + 1).X = Radius * Math.Sin(ang1 / 180 * Math.PI) * Math.Cos(ang2 / 180 * Math.PI)
            myarray(steps * 3 + 1).Y = Radius * Math.Sin(ang1 / 180 * Math.PI) * Math.Sin(ang2 / 180 * Math.PI)
            myarray(steps * 3 + 1).Z = Radius * Math.Cos(ang1 / 180 * Math.PI)
            myarray(steps * 3 + 1).Normal = New Vector3(0, 0, 1)
            myarray(steps * 3 + 1).Color = mHalfPlaneColor.ToArgb()
            myarray(steps * 3 + 2).X = 0
            myarray(steps * 3 + 2).Y = 0
            myarray(steps * 3 + 2).Z = 0
            myarray(steps * 3 + 2).Normal = New Vector3(0, 0, 1)
            myarray(steps * 3 + 2).Color = mHalfPlaneColor.ToArgb()
        Next steps
        D3DDev.AddNewGeometry("HalfDish", PrimitiveType.TriangleList, SurfaceCount, myarray, VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Diffuse)

        'Draw theta axis to define a polar coordinates
        Dim mVertexarray() As Vector3
        Dim mMatrix As Matrix
        D3DDev.RemoveLine("asstline")
        If AssistantLine <> -1 Then 'AssistantLine
            ReDim mVertexarray(1)
            mVertexarray(0).X = Radius * Math.Cos(AssistantLine / 180 * Math.PI)
            mVertexarray(0).Y = Radius * Math.Sin(AssistantLine / 180 * Math.PI)
            mVertexarray(0).Z = 0
            ' The second end is the opposite point, so the line spans the full diameter through
            ' the origin.
            mVertexarray(1) = -1 * mVertexarray(0)
            ' Positive X needs no turn; the other zero axes rotate the line about Z by 90, 180 or
            ' 270 degrees.
            If mPolarZeroAxis <> PolarZeroAxis.PositiveXAxis Then
                mMatrix = New Microsoft.DirectX.Matrix
                Select Case mPolarZeroAxis
                    Case PolarZeroAxis.PositiveYAxis
                        mMatrix = Microsoft.DirectX.Matrix.RotationZ(Math.PI / 2)

                    Case PolarZeroAxis.NegativeXAxis
                        mMatrix = Microsoft.DirectX.Matrix.RotationZ(Math.PI)

                    Case PolarZeroAxis.NegativeYAxis
                        mMatrix = Microsoft.DirectX.Matrix.RotationZ(Math.PI * 3 / 2)
                End Select
                For i As Integer = 0 To 1
                    mVertexarray(i) = Vector3.TransformCoordinate(mVertexarray(i), mMatrix)
                Next i
            End If
            D3DDev.AddNewLine("asstline", mVertexarray, Color.Brown, 2)
        End If


    End Sub

    ''' <summary>
    ''' Draws the latitude and longitude net on a sphere of the given radius as one line list. There
    ''' are PhiM meridians, each a half circle from pole to pole in 180 one-degree segments at
    ''' longitude phiStep * 360 / PhiM, then ThetaN parallels, each a full circle of 180 two-degree
    ''' segments at colatitude (p + 1) * 180 / (ThetaN + 1). Example: ThetaN 5 puts parallels at 30,
    ''' 60, 90, 120 and 150 degrees. Each segment has two vertices, so the primitive count is 180 *
    ''' (ThetaN + PhiM).
    ''' </summary>
    Private Sub DrawGlobalLine(ByVal ThetaN As Integer, ByVal PhiM As Integer, ByVal Radius As Double, ByVal LineColor As Color)
        Dim steps As Integer = 180
        Dim LineNum As Integer
        Dim ang1, ang2 As Double
        Dim myarray(steps * 2 * (ThetaN + PhiM) - 1) As CustomVertex.PositionNormalColored
        Dim phiStep, stepsL, p, t As Integer
        'Draw Vertical Dash line -- from 0 to PhiM
        For phiStep = 0 To PhiM - 1
            ang1 = phiStep * (360 / PhiM)
            For stepsL = 0 To steps - 1
                ang2 = stepsL * (180 / steps)
                myarray(steps * phiStep * 2 + stepsL * 2).X = Radius * Math.Sin(ang2 / 180 * Math.PI) * Math.Cos(ang1 / 180 * Math.PI)
                myarray(steps * phiStep * 2 + stepsL * 2).Y = Radius * Math.Sin(ang2 / 180 * Math.PI) * Math.Sin(ang1 / 180 * Math.PI)
                myarray(steps * phiStep * 2 + stepsL * 2).Z = Radius * Math.Cos(ang2 / 180 * Math.PI)
                myarray(steps * phiStep * 2 + stepsL * 2).Color = LineColor.ToArgb()
                ang2 = (stepsL + 1) * (180 / steps)
                myarray(steps * phiStep * 2 + stepsL * 2 + 1).X = Radius * Math.Sin(ang2 / 180 * Math.PI) * Math.Cos(ang1 / 180 * Math.PI)
                myarray(steps * phiStep * 2 + stepsL * 2 + 1).Y = Radius * Math.Sin(ang2 / 180 * Math.PI) * Math.Sin(ang1 / 180 * Math.PI)
                myarray(steps * phiStep * 2 + stepsL * 2 + 1).Z = Radius * Math.Cos(ang2 / 180 * Math.PI)
                myarray(steps * phiStep * 2 + stepsL * 2 + 1).Color = LineColor.ToArgb()
            Next stepsL
        Next phiStep
        'horizontal lines
        LineNum = steps * 2 * PhiM
        ' The parallels are written after the meridians, which take 360 vertices each.
        For p = 0 To ThetaN - 1
            ang2 = (p + 1) * (180 / (ThetaN + 1))
            For t = 0 To steps - 1
                ang1 = t * (360 / steps)
                myarray(LineNum + steps * p * 2 + t * 2).X = Radius * Math.Sin(ang2 / 180 * Math.PI) * Math.Cos(ang1 / 180 * Math.PI)
                myarray(LineNum + steps * p * 2 + t * 2).Y = Radius * Math.Sin(ang2 / 180 * Math.PI) * Math.Sin(ang1 / 180 * Math.PI)
                myarray(LineNum + steps * p * 2 + t * 2).Z = Radius * Math.Cos(ang2 / 180 * Math.PI)
                myarray(LineNum + steps * p * 2 + t * 2).Color = LineColor.ToArgb()
                ang1 = (t + 1) * (360 / steps)
                myarray(LineNum + steps * p * 2 + t * 2 + 1).X = Radius * Math.Sin(ang2 / 180 * Math.PI) * Math.Cos(ang1 / 180 * Math.PI)
                myarray(LineNum + steps * p * 2 + t * 2 + 1).Y = Radius * Math.Sin(ang2 / 180 * Math.PI) * Math.Sin(ang1 / 180 * Math.PI)
                myarray(LineNum + steps * p * 2 + t * 2 + 1).Z = Radius * Math.Cos(ang2 / 180 * Math.PI)
                myarray(LineNum + steps * p * 2 + t * 2 + 1).Color = LineColor.ToArgb()
            Next t
        Next p

        D3DDev.AddNewGeometry("Sphere Line", PrimitiveType.LineList, steps * (ThetaN + PhiM), myarray, VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Diffuse, LineColor)

        DrawGlobalAxisTick(ThetaN, PhiM, Radius)
    End Sub

    ''' <summary>
    ''' Adds the polar labels: ThetaN + 2 theta values from 0 to 180 degrees along the meridian at
    ''' 90 degrees longitude, and PhiM phi values around the equator, turned to match the zero axis,
    ''' with each phi label rotated by its own angle. Example: ThetaN 5 gives 0, 30, and so on up to
    ''' 180.
    ''' </summary>
    Private Sub DrawGlobalAxisTick(ByVal ThetaN As Integer, ByVal PhiM As Integer, ByVal Radius As Double)
        'draw three textin each direction
        If mShowXAxisTick = True Then
            Dim mThetaTick() As Double
            Dim ang1 As Double
            Dim i As Integer
            Dim mVector As Vector3
            Dim mText As String
            ReDim mThetaTick(ThetaN + 1)
            For i = 0 To UBound(mThetaTick)
                mThetaTick(i) = i * (180 / (ThetaN + 1))
            Next i
            ang1 = 90
            Dim matVerText As Material
            matVerText = New Material
            matVerText.Diffuse = Color.AliceBlue
            For i = 0 To UBound(mThetaTick)
                mVector = New Vector3(Radius * Math.Sin(mThetaTick(i) / 180 * Math.PI) * Math.Cos(ang1 / 180 * Math.PI), Radius * Math.Sin(mThetaTick(i) / 180 * Math.PI) * Math.Sin(ang1 / 180 * Math.PI), Radius * Math.Cos(mThetaTick(i) / 180 * Math.PI))
                mText = Strings.Format(mThetaTick(i), "0.0")
                D3DDev.AddNew3DText("TTICK" & i, mText, 4, System.Drawing.FontStyle.Regular, New Vector3(1.0F, 0.0F, 0.0F), System.Math.PI / 2, mVector, matVerText)
            Next i
        End If

        If mShowYAxisTick = True Then
            Dim mPhiTick() As Double
            Dim ang1 As Double
            Dim mMatrix As Matrix
            Dim i As Integer
            Dim mVector As Vector3
            Dim mText As String
            ReDim mPhiTick(PhiM - 1)
            For i = 0 To UBound(mPhiTick)
                mPhiTick(i) = i * (360 / PhiM)
            Next i
            ang1 = 90
            Dim matHoriText As Material
            matHoriText = New Material
            matHoriText.Diffuse = mTickColor

            mMatrix = New Matrix
            Select Case mPolarZeroAxis
                Case PolarZeroAxis.PositiveXAxis
                    mMatrix = Microsoft.DirectX.Matrix.RotationZ(0)

                Case PolarZeroAxis.PositiveYAxis
                    mMatrix = Microsoft.DirectX.Matrix.RotationZ(Math.PI / 2)

                Case PolarZeroAxis.NegativeXAxis
                    mMatrix = Microsoft.DirectX.Matrix.RotationZ(Math.PI)

                Case PolarZeroAxis.NegativeYAxis
                    mMatrix = Microsoft.DirectX.Matrix.RotationZ(Math.PI * 3 / 2)
            End Select

            For i = 0 To UBound(mPhiTick)
                mVector = New Vector3(Radius * Math.Sin(ang1 / 180 * Math.PI) * Math.Cos(mPhiTick(i) / 180 * Math.PI), Radius * Math.Sin(ang1 / 180 * Math.PI) * Math.Sin(mPhiTick(i) / 180 * Math.PI), Radius * Math.Cos(ang1 / 180 * Math.PI))
                mVector = Vector3.TransformCoordinate(mVector, mMatrix)
                mText = Strings.Format(mPhiTick(i), "0.0")
                D3DDev.AddNew3DText("PTICK" & i, mText, 4, System.Drawing.FontStyle.Regular, New Vector3(0.0F, 0.0F, 1.0F), mPhiTick(i) * Math.PI / 180, mVector, matHoriText)
            Next i
        End If

    End Sub

#End Region

#Region "Data analysis---finding scale tick for X-Y-Z coordinate"
    ''' <summary>
    ''' Adds number labels along the three box edges that meet at (Xmin, Ymin, Zmin), at the values
    ''' CalAxisTick picks, formatted to four decimals and offset in world units after scaling. The Z
    ''' labels take their ambient, emissive and specular colours from DrawColor, so each matches the
    ''' band its value falls in.
    ''' </summary>
    Private Sub DrawAxisTick()
        Dim tickn As Integer
        Dim tickpos As Vector3

        If mShowXAxisTick = True Then
            ' A one-element array passed ByRef; CalAxisTick replaces it with the tick list.
            Dim mXtickArray(0) As Double
            CalAxisTick(mXTickNum, mScaleXmin, mScaleXmax, mXtickArray)
            Dim matVerText As Material
            matVerText = New Material
            matVerText.Diffuse = mTickColor
            Dim tickstring As String
            For tickn = 0 To UBound(mXtickArray)
                tickpos = New Vector3(mXtickArray(tickn), mScaleYmin, mScaleZmin)
                tickpos = Vector3.TransformCoordinate(tickpos, mScalingMatrix)
                tickstring = Strings.Format(mXtickArray(tickn), "0.0000")
                D3DDev.AddNew3DText("XTICK" & tickn, tickstring, 4, System.Drawing.FontStyle.Regular, New Vector3(0.0F, 0.0F, 1.0F), System.Math.PI / 2, tickpos + New Vector3(0.5, -3.0, 0.0), matVerText)
            Next tickn

        End If

        If mShowYAxisTick = True Then
            Dim mYtickArray(0) As Double
            CalAxisTick(mYTickNum, mScaleYmin, mScaleYmax, mYtickArray)
            Dim matVerText As Material
            matVerText = New Material
            matVerText.Diffuse = mTickColor
            Dim tickstring As String
            For tickn = 0 To UBound(mYtickArray)
                tickpos = New Vector3(mScaleXmin, mYtickArray(tickn), mScaleZmin)
                tickpos = Vector3.TransformCoordinate(tickpos, mScalingMatrix)
                tickstring = Strings.Format(mYtickArray(tickn), "0.0000")
                D3DDev.AddNew3DText("YTICK" & tickn, tickstring, 4, System.Drawing.FontStyle.Regular, New Vector3(0.0F, 0.0F, 1.0F), 0.0, tickpos + New Vector3(-3.0, -0.5, 0.0), matVerText)
            Next tickn
        End If

        If mShowZAxisTick = True Then
            Dim mZtickArray(0) As Double
            CalAxisTick(mZTickNum, mScaleZmin, mScaleZmax, mZtickArray)
            Dim matVerText As Material
            Dim tickstring As String
            matVerText = New Material
            For tickn = 0 To UBound(mZtickArray)
                matVerText.Diffuse = mTickColor
                matVerText.Ambient = DrawColor(mZtickArray(tickn))
                matVerText.Emissive = DrawColor(mZtickArray(tickn))
                matVerText.Specular = DrawColor(mZtickArray(tickn))
                tickpos = New Vector3(mScaleXmin, mScaleYmin, mZtickArray(tickn))
                tickpos = Vector3.TransformCoordinate(tickpos, mScalingMatrix)
                tickstring = Strings.Format(mZtickArray(tickn), "0.0000")
                D3DDev.AddNew3DText("ZTICK" & tickn, tickstring, 4, System.Drawing.FontStyle.Regular, New Vector3(1.0F, 0.0F, 0.0F), System.Math.PI / 2, tickpos + New Vector3(-3.0, 0.0, 0.0), matVerText)
            Next tickn
        End If
    End Sub

    ''' <summary>
    ''' Picks tick values for a range. The raw step (max - min) / (TickNum - 1) is rounded to
    ''' |exponent| + 1 decimals of its mantissa. Tick 0 is MinValue, then come multiples of that
    ''' step starting from (Fix(MinValue / step) + 1) * step and staying below MaxValue, with
    ''' MaxValue last; Tick grows if more values fit than TickNum. Example: 0 to 10 with 5 ticks
    ''' gives a step of 2.5 and the ticks 0, 2.5, 5, 7.5 and 10. TickNum must be at least 2.
    ''' </summary>
    Private Sub CalAxisTick(ByVal TickNum As Integer, ByVal MinValue As Double, ByVal MaxValue As Double, ByRef Tick() As Double)
        Dim i, ScaleMI, StartP As Integer
        Dim ScaleMiniWidth, ScaleTickWidth As Single
        Dim ScaleWidth, ScaleMoveStart, ScalePos As Double
        Dim initString As String
        'Per Lev of reso
        ScaleWidth = (MaxValue - MinValue) / (TickNum - 1)
        ' Int floors, so a step of 0.25 gives exponent -1 and the format #.00, keeping the
        ' mantissa 2.5.
        ScaleMI = Int(Log10(ScaleWidth))
        initString = "#."
        For i = 0 To System.Math.Abs(ScaleMI)
            initString = initString & "0"
        Next i
        ' The formatted string is converted back to Single on assignment, which rounds the
        ' mantissa to that many decimals.
        ScaleMiniWidth = Strings.Format((ScaleWidth / 10 ^ (ScaleMI)), initString)
        ScaleTickWidth = ScaleMiniWidth * 10 ^ (ScaleMI)
        ' Fix truncates toward zero: a minimum of 2.5 with step 2.5 starts the inner ticks at 5,
        ' and a minimum of -3 with step 2.5 starts them at 0.
        StartP = Fix(MinValue / ScaleTickWidth) + 1
        ScaleMoveStart = StartP * ScaleTickWidth
        i = 0
        ReDim Tick(TickNum - 1)
        Tick(i) = MinValue
        ScalePos = ScaleMoveStart + ScaleTickWidth * i
        While ScalePos < MaxValue
            i += 1
            If i > UBound(Tick) Then
                ReDim Preserve Tick(i)
            End If
            Tick(i) = ScalePos
            ScalePos = ScaleMoveStart + ScaleTickWidth * i
        End While
        i += 1
        If i > UBound(Tick) Then
            ReDim Preserve Tick(i)
        End If
        Tick(i) = MaxValue
    End Sub

    ''' <summary>
    ''' Base-10 logarithm computed through natural logarithms; a value of 0 gives negative infinity
    ''' and a negative value gives NaN.
    ''' </summary>
    Private Function Log10(ByVal v As Double) As Double
        Return Math.Log(v) / Math.Log(10)
    End Function
#End Region

#End Region

#Region "Mouse Operation"
    ''' <summary>
    ''' Chooses a drag mode from the button and the held modifiers, checking rotate, pan, scale and
    ''' popup menu in that order; the first allowed action whose key combination equals mCtrlKeys
    ''' plus the button's bit wins. Example: Alt held with the left button gives 34, which matches
    ''' the default pan key.
    ''' </summary>
    Private Sub D3DGraphicChart_MouseDown( _
ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown

        ' The wheel zoom reaches only the focused control, and a click alone does not focus it.
        Me.Focus()
        If Not mInitialized Then
            Exit Sub
        End If
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' A left press over an interactive sphere drags the sphere instead of the camera,
            ' whatever modifiers are held.
            If mOnInteractiveSphereID = -1 Then
                With mOPClass
                    If .AllowUserRotation AndAlso .RotationKey = CInt(mCtrlKeys + cOperation.ActivateKey.MouseLeftButton) Then
                        mMovingViewPoint = 1
                        mMovingCenter = 0
                        mScaling = 0
                    ElseIf .AllowUserTranslation AndAlso .TranslateKey = CInt(mCtrlKeys + cOperation.ActivateKey.MouseLeftButton) Then
                        mMovingViewPoint = 0
                        mMovingCenter = 1
                        mScaling = 0
                    ElseIf .AllowUserScale AndAlso .ScaleKey = CInt(mCtrlKeys + cOperation.ActivateKey.MouseLeftButton) Then
                        mMovingViewPoint = 0
                        mMovingCenter = 0
                        mScaling = 1
                    ElseIf .AllowUserPopupMenu AndAlso .PopupMenyKey = CInt(mCtrlKeys + cOperation.ActivateKey.MouseLeftButton) Then
                        mMovingViewPoint = 0
                        mMovingCenter = 0
                        mScaling = 0
                        mOPClass.PopupMenu.Show(Me, e.Location)
                    End If
                End With

                ' Captured on every left press over no sphere, even when no mode matched.
                mStartUpVector = mUpvector
                mStartEyePos = mEyepos
            Else
                mMovingInteractiveSphere = 1
            End If

            lastPos = e.Location
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            With mOPClass
                If .AllowUserRotation AndAlso .RotationKey = CInt(mCtrlKeys + cOperation.ActivateKey.MouseRightButton) Then
                    mMovingViewPoint = 1
                    mMovingCenter = 0
                    mScaling = 0
                ElseIf .AllowUserTranslation AndAlso .TranslateKey = CInt(mCtrlKeys + cOperation.ActivateKey.MouseRightButton) Then
                    mMovingViewPoint = 0
                    mMovingCenter = 1
                    mScaling = 0
                ElseIf .AllowUserScale AndAlso .ScaleKey = CInt(mCtrlKeys + cOperation.ActivateKey.MouseRightButton) Then
                    mMovingViewPoint = 0
                    mMovingCenter = 0
                    mScaling = 1
                ElseIf .AllowUserPopupMenu AndAlso .PopupMenyKey = CInt(mCtrlKeys + cOperation.ActivateKey.MouseRightButton) Then
                    mMovingViewPoint = 0
                    mMovingCenter = 0
                    mScaling = 0
                    mOPClass.PopupMenu.Show(Me, e.Location)
                End If
            End With

            lastPos = e.Location
            mStartUpVector = mUpvector
            mStartEyePos = mEyepos
        ElseIf e.Button = Windows.Forms.MouseButtons.Middle Then
            With mOPClass
                If .AllowUserRotation AndAlso .RotationKey = CInt(mCtrlKeys + cOperation.ActivateKey.MouseMiddleButton) Then
                    mMovingViewPoint += 1
                    mMovingCenter = 0
                    mScaling = 0
                ElseIf .AllowUserTranslation AndAlso .TranslateKey = CInt(mCtrlKeys + cOperation.ActivateKey.MouseMiddleButton) Then
                    mMovingViewPoint = 0
                    mMovingCenter += 1
                    mScaling = 0
                ElseIf .AllowUserScale AndAlso .ScaleKey = CInt(mCtrlKeys + cOperation.ActivateKey.MouseMiddleButton) Then
                    mMovingViewPoint = 0
                    mMovingCenter = 0
                    mScaling += 1
                ElseIf .AllowUserPopupMenu AndAlso .PopupMenyKey = CInt(mCtrlKeys + cOperation.ActivateKey.MouseMiddleButton) Then
                    mMovingViewPoint = 0
                    mMovingCenter = 0
                    mScaling = 0
                    mOPClass.PopupMenu.Show(Me, e.Location)
                End If
            End With
            lastPos = e.Location
            mStartUpVector = mUpvector
            mStartEyePos = mEyepos
        End If
    End Sub

    ''' <summary>
    ''' Applies the active drag. Rotation works from the start-of-drag camera and the total offset,
    ''' so it exits before lastPos is updated; pan, scale and sphere moves work from the last
    ''' position and update it at the end. With no drag active, it asks the engine which sphere, if
    ''' any, is under the cursor.
    ''' </summary>
    Private Sub D3DGraphicChart_MouseMove( _
    ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If Not mInitialized Then
            Exit Sub
        End If
        Dim curDirection As Vector3
        Dim dx, dy As Integer
        Dim horzLength, vertLength As Double
        If mMovingViewPoint = 1 Then
            dx = e.X - lastPos.X
            dy = e.Y - lastPos.Y
            RotateView(dx, dy)
            Exit Sub
        ElseIf mMovingCenter = 1 Then
            dx = e.X - lastPos.X
            dy = e.Y - lastPos.Y

            Dim viewportRight As New Vector3
            Dim viewportUp As New Vector3
            Dim ViewportInfo As New Microsoft.DirectX.Direct3D.Viewport
            ViewportInfo = D3DDev.Viewport

            ' The normalised up vector and Cross(view direction, up) give the screen's vertical
            ' and horizontal directions in world space.
            viewportUp = Vector3.Normalize(mUpvector)

            curDirection = mScenter - mEyepos
            viewportRight = Vector3.Normalize(Vector3.Cross(curDirection, mUpvector))

            ' Visible height at the look-at distance is 2 * distance * tan(FOV / 2), and the width
            ' is that times the aspect ratio, so a move across the whole viewport pans by one
            ' screen width. Example: distance 10 and FOV pi/4 give a height of about 8.28, so
            ' moving 40 of 400 pixels horizontally pans 0.83 units at aspect 1.
            vertLength = 2.0! * curDirection.Length * Math.Tan(D3DDev.FOV * 0.5!)
            horzLength = vertLength * D3DDev.ViewAspectRatio

            mScenter = mScenter + CSng(-dx / ViewportInfo.Width) * viewportRight * CSng(horzLength) + CSng(dy / ViewportInfo.Height) * viewportUp * CSng(vertLength)

            SetView()
            D3DDev.Render()

        ElseIf mScaling = 1 Then
            Dim curDirectionN As Vector3
            Dim deltaR As Single
            curDirectionN = Vector3.Normalize(mScenter - mEyepos)
            dx = e.X - lastPos.X
            dy = e.Y - lastPos.Y
            ' The distance moved is always non-negative, so each drag step moves the eye back from
            ' the look-at point by that many world units, whatever the drag direction.
            deltaR = Math.Sqrt(Math.Pow(dx, 2) + Math.Pow(dy, 2))

            mEyepos = mEyepos - deltaR * curDirectionN
            SetView()
            D3DDev.Render()
        ElseIf mMovingInteractiveSphere = 1 Then
            Dim sp As c3DGraphicEngine.cInteractiveSphere
            Dim eyedotNormal, radialdotNormal As Single
            Dim n, ray, Phit, rayDir As Vector3
            Dim t, d As Double
            sp = D3DDev.GetInteractiveSphere(mOnInteractiveSphereID)
            ' Unprojecting the cursor at depth 0 and at depth 1 gives two points on the pick ray.
            Phit = New Vector3(e.X, e.Y, 0)
            ray = New Vector3(e.X, e.Y, 1)
            Phit = D3DDev.Unproject(Phit)
            ray = D3DDev.Unproject(ray)
            rayDir = ray - Phit
            rayDir.Normalize()
            ' The sphere moves in the plane through its centre that faces the camera: the normal n
            ' points from the look-at point to the eye, and t solves Dot(Phit + t * rayDir -
            ' centre, n) = 0.
            n = D3DDev.EyePosition - D3DDev.ScreenCenterVector
            'Calculate plane
            d = -(n.X * sp.Location.X + n.Y * sp.Location.Y + n.Z * sp.Location.Z)
            radialdotNormal = Vector3.Dot(sp.Location - Phit, n)
            eyedotNormal = Vector3.Dot(rayDir, n)
            t = radialdotNormal / eyedotNormal
            If t < 0 Then
                'no intersection
            End If
            Phit = Phit + CSng(t) * rayDir
            ' The axis move modes keep the sphere on a line through its centre by taking only one
            ' coordinate of the hit point.
            Select Case sp.MoveMode
                Case c3DGraphicEngine.cInteractiveSphere.MoveModes.Free
                    sp.Location = Phit
                Case c3DGraphicEngine.cInteractiveSphere.MoveModes.AlongX
                    sp.Location = New Vector3(Phit.X, sp.Location.Y, sp.Location.Z)
                Case c3DGraphicEngine.cInteractiveSphere.MoveModes.AlongY
                    sp.Location = New Vector3(sp.Location.X, Phit.Y, sp.Location.Z)
                Case c3DGraphicEngine.cInteractiveSphere.MoveModes.AlongZ
                    sp.Location = New Vector3(sp.Location.X, sp.Location.Y, Phit.Z)
            End Select
            D3DDev.Render()
        Else
            'detecting mouse position
            mOnInteractiveSphereID = D3DDev.IsOnObject(e.Location)
        End If

        lastPos = e.Location
    End Sub

    ''' <summary>
    ''' Orbits the eye around the look-at point by the total drag offset. The horizontal angle is 10
    ''' * atan(dx * 2 / width * tan(FOV / 2) * aspect), about the start up vector; the gaze length
    ''' cancels inside Atan2. The vertical angle has the same form in dy and turns about the
    ''' horizontal axis Cross(gaze, up), which also tilts the up vector. Example: dx 20 on a
    ''' 400-pixel viewport with FOV pi/4 and aspect 1 gives 10 * atan(0.0414), about 0.414 rad or 24
    ''' degrees.
    ''' </summary>
    Private Sub RotateView(ByVal dx As Integer, ByVal dy As Integer)

        Dim theta As Double
        Dim gaze As Vector3
        gaze = mScenter - mStartEyePos
        Dim lookDirection As Vector3
        Dim horzAngle As Vector3
        Dim R As Matrix
        Dim gazeLength As Double
        gazeLength = gaze.Length()
        Dim vertLength As Double
        Dim lookAtViewUp As Vector3
        vertLength = Math.Tan(D3DDev.FOV * 0.5!)

        theta = 10.0! * System.Math.Atan2(dx * 2 / D3DDev.Viewport.Width * gazeLength * vertLength * D3DDev.ViewAspectRatio, gazeLength)
        R = Matrix.RotationAxis(mStartUpVector, -theta)

        lookDirection = Vector3.TransformCoordinate(Vector3.Normalize(gaze), R)
        ' The eye keeps its distance from the look-at point; only the direction turns.
        mEyepos = mScenter - CSng(gazeLength) * lookDirection
        gaze = mScenter - mEyepos

        theta = 10.0! * System.Math.Atan2(dy * 2 / D3DDev.Viewport.Height * gazeLength * vertLength, gazeLength)
        horzAngle = Vector3.Normalize(Vector3.Cross(gaze, mStartUpVector))
        R = Matrix.RotationAxis(horzAngle, -theta)
        lookDirection = Vector3.TransformCoordinate(Vector3.Normalize(gaze), R)

        ' The up vector is rebuilt from the start-of-drag up vector on every move, so the tilt
        ' always matches the total offset rather than adding up step by step.
        lookAtViewUp = Vector3.Normalize(Vector3.TransformCoordinate(Vector3.Normalize(mStartUpVector), R))
        mUpvector = lookAtViewUp
        mEyepos = mScenter - CSng(gazeLength) * lookDirection

        SetView()

        D3DDev.Render()
    End Sub

    ''' <summary>
    ''' Ends every drag mode, whichever button was released.
    ''' </summary>
    Private Sub D3DGraphicChart_MouseUp( _
    ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp

        mMovingViewPoint = 0
        mMovingCenter = 0
        mScaling = 0
        mMovingInteractiveSphere = 0
        RaiseEvent MouseInteractionDone()
    End Sub

    ''' <summary>
    ''' Moves the eye along the line to the look-at point by Delta / 24 units: one wheel notch of
    ''' 120 moves it 5 units away for a positive Delta and 5 units closer for a negative one. Only
    ''' AllowUserScale is checked here; ScaleKey plays no part.
    ''' </summary>
    Private Sub D3DGraphicChart_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        If Not mInitialized Then
            Exit Sub
        End If
        If mOPClass.AllowUserScale Then
            Dim dirToCOR As Vector3
            dirToCOR = Vector3.Normalize(mScenter - mEyepos)
            mEyepos = mEyepos - CSng(e.Delta / 24) * dirToCOR
            SetView()
            D3DDev.Render()
            RaiseEvent MouseInteractionDone()
        End If
    End Sub

    Private Sub D3DGraphicChart_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
    End Sub

#End Region

#Region "Operations Functions"

    ''' <summary>
    ''' Pushes the stored camera to the engine and derives the light from it. The view direction is
    ''' rotated by a fixed 0.95199776 rad about the sum of the camera's unit horizontal axis and
    ''' unit up vector, and the light is placed at half the eye position. With a callback set, the
    ''' caller's procedure runs and the mesh is rebuilt on every call, including each drag step and
    ''' each animation frame.
    ''' </summary>
    Private Sub SetView()
        D3DDev.EyePosition = mEyepos
        D3DDev.Upvector = mUpvector
        D3DDev.FOV = mFOV
        D3DDev.ScreenCenterVector = mScenter
        Dim lightVector, ViewVector, lightHorzAxis As Vector3
        Dim R As Matrix
        ViewVector = mScenter - mEyepos

        ' -Cross(view, up) is the camera's horizontal axis; rotating the view vector about the sum
        ' of that axis and the up vector swings the light direction away from the line of sight.
        lightHorzAxis = Vector3.Normalize(-Vector3.Cross(ViewVector, mUpvector)) + Vector3.Normalize(mUpvector)
        R = New Matrix
        R = Matrix.RotationAxis(lightHorzAxis, 0.95199776!)
        lightVector = Vector3.TransformCoordinate(ViewVector, R)
        D3DDev.LightDir = lightVector
        D3DDev.LightPos = 0.5! * mEyepos

        If mCallbackEnabled Then
            mCallbackProc.Invoke()
            MakeIndexedGeometryByData()
        End If
    End Sub

    Private Sub mOPClass_AlphablendSwitching(ByVal State As Boolean) Handles mOPClass.AlphablendSwitching
        AlphaBlend = State
    End Sub

    Private Sub mOPClass_LightSwitching(ByVal State As Boolean) Handles mOPClass.LightSwitching
        Light = State
    End Sub

    ''' <summary>
    ''' Applies a ChangeView item's camera. A zero vector, which is Vector3's Nothing value, means
    ''' keep the current value, so a cViewVectors built with the parameterless constructor only
    ''' redraws. The up-vector test reduces to the up vector not being zero.
    ''' </summary>
    Private Sub mOPClass_ViewChanging(ByVal ViewVectors As D3DGraphicChart.cOperation.cViewVectors) Handles mOPClass.ViewChanging
        With ViewVectors

            If Not .UpVector = Nothing OrElse .UpVector.Length() <> 0 Then
                mUpvector = .UpVector
            End If
            If Not .LookAT = Nothing Then
                mScenter = .LookAT
            End If
            If Not .EyePos = Nothing Then
                mEyepos = .EyePos
            End If
            SetView()
            D3DDev.Render()
        End With
    End Sub

    Private Sub mOPClass_WiredSolidSwitching(ByVal State As Boolean) Handles mOPClass.WiredSolidSwitching
        Wireframe = State
    End Sub

    ''' <summary>
    ''' Switches to a view down the Z axis: the up vector becomes +Y and the eye moves to +Z at its
    ''' current distance from the look-at point. Steps 0 in both helpers means no in-between frames,
    ''' so SetView and Render run twice, once per helper.
    ''' </summary>
    Private Sub mOPClass_XYView() Handles mOPClass.XYView
        Dim distance As Double
        AnimatedChangeUpVector(mUpvector, New Vector3(0, 1, 0), 0)
        distance = Vector3.Length(mEyepos - mScenter)
        AnimatedChangeEyePosition(mEyepos, mScenter + CSng(distance) * New Vector3(0, 0, 1), 0)
    End Sub

    ''' <summary>
    ''' Up becomes +Z and the eye moves to -Y at its current distance from the look-at point.
    ''' </summary>
    Private Sub mOPClass_XZView() Handles mOPClass.XZView
        Dim distance As Double
        AnimatedChangeUpVector(mUpvector, New Vector3(0, 0, 1), 0)
        distance = Vector3.Length(mEyepos - mScenter)
        AnimatedChangeEyePosition(mEyepos, mScenter + CSng(distance) * New Vector3(0, -1, 0), 0)
    End Sub

    ''' <summary>
    ''' Up becomes +Z and the eye moves to +X at its current distance from the look-at point.
    ''' </summary>
    Private Sub mOPClass_YZView() Handles mOPClass.YZView
        Dim distance As Double
        AnimatedChangeUpVector(mUpvector, New Vector3(0, 0, 1), 0)
        distance = Vector3.Length(mEyepos - mScenter)
        AnimatedChangeEyePosition(mEyepos, mScenter + CSng(distance) * New Vector3(1, 0, 0), 0)
    End Sub

    ''' <summary>
    ''' Moves the up vector from FromVec to ToVec over Steps in-between frames and a last one on
    ''' ToVec, so Steps 0 jumps straight there.
    ''' </summary>
    Private Sub AnimatedChangeUpVector(ByVal FromVec As Vector3, ByVal ToVec As Vector3, ByVal Steps As Integer)
        For i As Integer = 1 To Steps + 1
            ' The fractions run from 1 / (Steps + 1) up to 1; with Steps 3 they are 0.25, 0.5,
            ' 0.75 and 1. The blend is not renormalised, so in-between up vectors can be shorter
            ' than unit length.
            mUpvector = FromVec + CSng(i / (Steps + 1)) * (ToVec - FromVec)
            SetView()
            D3DDev.Render()
        Next i
    End Sub

    ''' <summary>
    ''' Same stepping as AnimatedChangeUpVector, for the eye position.
    ''' </summary>
    Private Sub AnimatedChangeEyePosition(ByVal FromVec As Vector3, ByVal ToVec As Vector3, ByVal Steps As Integer)
        For i As Integer = 1 To Steps + 1
            mEyepos = FromVec + CSng(i / (Steps + 1)) * (ToVec - FromVec)
            SetView()
            D3DDev.Render()
        Next i
    End Sub

#End Region

#Region "Callback Functions"
    ''' <summary>
    ''' Procedure the caller supplies to refresh the data; SetView calls it synchronously, before
    ''' rebuilding the mesh.
    ''' </summary>
    Public Delegate Sub UpdateDataProc()
    ''' <summary>
    ''' Replaces any earlier callback and enables it at once, so the next SetView runs it.
    ''' </summary>
    Public Sub SetCallbackProc(ByVal dlgProc As UpdateDataProc)
        mCallbackProc = dlgProc
        mCallbackEnabled = True
    End Sub

    ''' <summary>
    ''' Stops the calls but keeps the delegate; SetCallbackProc enables them again with a new one.
    ''' </summary>
    Public Sub RemoveCallbackProc()
        mCallbackEnabled = False
    End Sub

#End Region

#Region "Interactive System"
    ''' <summary>
    ''' Forwards to the engine. Before InitializeD3DDevice the call is ignored, so controls must be
    ''' added afterwards.
    ''' </summary>
    Public Sub AddInteractiveControl(ByVal Name As String, ByVal Location As Vector3, ByVal Radius As Double, ByVal DisplayColor As Color, ByVal HighlightColor As Color, ByVal Movemode As c3DGraphicEngine.cInteractiveSphere.MoveModes)
        If Not isInitialized Then
            Exit Sub
        End If
        D3DDev.AddNewInteractiveSphere(Name, Location, Radius, DisplayColor, HighlightColor, Movemode)
    End Sub

    Public Sub ClearInteractiveControl()
        If Not isInitialized Then
            Exit Sub
        End If
        D3DDev.ClearInteractiveSphere()
    End Sub

    Public Sub RemoveInteractiveControl(ByVal Name As String)
        If Not isInitialized Then
            Exit Sub
        End If
        D3DDev.RemoveinteractiveSphere(Name)
    End Sub

    ''' <summary>
    ''' Returns Nothing while the device does not exist.
    ''' </summary>
    Public Function GetInteractiveControl(ByVal Name As String) As c3DGraphicEngine.cInteractiveSphere
        If Not isInitialized Then
            Return Nothing
        End If
        Return D3DDev.GetInteractiveSphere(Name)
    End Function

    ''' <summary>
    ''' Finds the nearest hit of a ray against the engine's geometries; before initialisation it
    ''' returns False and leaves the ByRef outputs untouched.
    ''' </summary>
    Public Function Intersect(ByVal rayOrigin As Vector3, ByVal rayDirection As Vector3, ByRef GeoName As String, ByRef IntersectionPos As Vector3, ByRef IntersectionNorm As Vector3) As Boolean
        If Not isInitialized Then
            Return False
        End If
        Return D3DDev.FindNearestIntersection(rayOrigin, rayDirection, GeoName, IntersectionPos, IntersectionNorm)
    End Function
#End Region

#Region "Others"
    Public Function GetDirectXVersion() As System.Version
        Return c3DGraphicEngine.GetDirectXVersion()
    End Function

    Dim mSize As System.Drawing.Size
    Dim mState As System.Windows.Forms.FormWindowState
    ''' <summary>
    ''' The engine's render states, material colours and view settings are saved before
    ''' ResetD3DEngine and written back after it, and then the camera and the whole map are rebuilt.
    ''' A zero width or height skips the reset.
    ''' </summary>
    Private Sub D3DGraphicChart_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        If Not mInitialized Then
            Exit Sub
        End If
        ' INITIAL SETTINGS
        '---------------------------------------------------------------
        Dim WD_bkp As Boolean = D3DDev.wireframe
        Dim LT_bkp As Boolean = D3DDev.LightingON
        Dim AL_bkp As Boolean = D3DDev.AlphablendON
        Dim LDC_bkp As Color = D3DDev.LightDiffuseColor
        Dim MDC_bkp As Color = D3DDev.MaterialDiffuseColor
        Dim MAC_bkp As Color = D3DDev.MaterialAmbientColor
        Dim MSC_bkp As Color = D3DDev.MaterialSpecularColor
        Dim MEC_bkp As Color = D3DDev.MaterialEmissiveColor
        Dim AC_bkp As Color = D3DDev.AmbientColor
        Dim FO_bkp As Double = D3DDev.FOV
        Dim SI_bkp As Boolean = D3DDev.ShowIndicator
        '------------------------------------------------------------


        If Me.Width = 0 OrElse Me.Height = 0 Then
            Try
            Catch ex As Exception
            End Try
        Else
            D3DDev.ResetD3DEngine(Me)
            ' REALOCATE VALUES TO DEFAULT
            '----------------------------------------
            D3DDev.wireframe = WD_bkp
            D3DDev.LightingON = LT_bkp
            D3DDev.AlphablendON = AL_bkp
            D3DDev.LightDiffuseColor = LDC_bkp
            D3DDev.MaterialDiffuseColor = MDC_bkp
            D3DDev.MaterialAmbientColor = MAC_bkp
            D3DDev.MaterialSpecularColor = MSC_bkp
            D3DDev.MaterialEmissiveColor = MEC_bkp
            D3DDev.AmbientColor = AC_bkp
            D3DDev.FOV = FO_bkp
            D3DDev.ShowIndicator = SI_bkp
            SetView()
            Draw3DMap()
            '----------------------------------------
        End If
    End Sub

    Private Sub D3DGraphicChart_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' When the control becomes visible, its outer size is set to the client size measured at
        ' that moment; with no border the two are equal and nothing changes.
        If Me.Visible = True Then
            Me.Size = Me.ClientSize
        End If
    End Sub
#End Region


End Class
