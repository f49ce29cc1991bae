' Holds the settings of one drawn object (ID, refractive index, material catalog and property,
' output flag, name, object type, extrusion length, linked object, revolve segment and steps, and
' a free-text after-scheme) and converts them to and from a line-based "key:value" text block.
' ToString writes a "[cObjectInfo]" header and then one line per field, with AfterScheme last.
' StringToObject reads such a block back. Because AfterScheme comes last, later lines whose key is
' not a known field are appended to it as further scheme lines. The constructor builds a
' per-instance context menu whose Delete item raises DeleteObject, and every RefractiveIndex
' assignment raises ObjectRIChanged.
Option Explicit On

Public Class cObjectInfo
    Private mID As Integer
    Private mRI As Single
    ''' <summary>
    ''' One menu per instance: the constructor fills it through InitPopupMenu and ShowPopupMenu
    ''' displays it.
    ''' </summary>
    Private mPopupMenu As New ContextMenuStrip
    Private mMaterialCatalog As String
    Private mMaterialProperty As String
    ''' <summary>
    ''' Defaults to True, so a parsed block with no "Output:" line still leaves the object marked
    ''' for output.
    ''' </summary>
    Private mNeedCreate As Boolean = True
    Private mAfterScheme As String = ""
    Private mName As String = ""

    Public Event DeleteObject(ByVal sender As cObjectInfo)
    ''' <summary>
    ''' Position is taken in AttachedControl's client coordinates, as ContextMenuStrip.Show(Control,
    ''' Point) expects.
    ''' </summary>
    Friend Sub ShowPopupMenu(ByVal AttachedControl As Control, ByVal Position As Point)
        If mPopupMenu Is Nothing Then Exit Sub
        mPopupMenu.Show(AttachedControl, Position)
    End Sub

    Private Sub InitPopupMenu()
        Dim mi As ToolStripMenuItem
        mi = New ToolStripMenuItem()
        mi.Name = "Delete"
        mi.Text = "Delete Object"
        mi.CheckOnClick = False
        ' The handler raises DeleteObject with this instance rather than the menu item, so a
        ' listener learns which object to remove without keeping track of menus.
        AddHandler mi.Click, AddressOf Pop_DeleteObject
        mPopupMenu.Items.Add(mi)
    End Sub

    Private Sub Pop_DeleteObject(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent DeleteObject(Me)
    End Sub

    Sub New()
        '----因ObjectCollection只會放在PropertyGrid中，故
        '於New時一定得加入Popup menu
        Call InitPopupMenu()
    End Sub

    Public Property ID() As Integer
        Get
            Return mID
        End Get
        Set(ByVal Value As Integer)
            mID = Value
        End Set
    End Property

    Public Event ObjectRIChanged(ByVal sender As cObjectInfo)
    ''' <summary>
    ''' The setter raises ObjectRIChanged on every assignment, even when the value is unchanged, and
    ''' also while StringToObject parses an "RI:" line.
    ''' </summary>
    Public Property RefractiveIndex() As Single
        Get
            Return mRI
        End Get
        Set(ByVal Value As Single)
            mRI = Value
            RaiseEvent ObjectRIChanged(Me)
        End Set
    End Property

    Public Property MaterialCatalog() As String
        Get
            Return mMaterialCatalog
        End Get
        Set(ByVal Value As String)
            mMaterialCatalog = Value
        End Set
    End Property

    Public Property MaterialProperty() As String
        Get
            Return mMaterialProperty
        End Get
        Set(ByVal Value As String)
            mMaterialProperty = Value
        End Set
    End Property

    Public Property NeedCreate() As Boolean
        Get
            Return mNeedCreate
        End Get
        Set(ByVal Value As Boolean)
            mNeedCreate = Value
        End Set
    End Property

    Public Property AfterScheme() As String
        Get
            Return mAfterScheme
        End Get
        Set(ByVal Value As String)
            mAfterScheme = Value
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

    Public Enum ObjectTypes
        RadialSymmetry
        Biaxial
        Extrusion
        Revolve
    End Enum

    ''' <summary>
    ''' ToString writes this value by enum name, for example "ObjectType:Revolve", and
    ''' StringToObject matches that name case-insensitively.
    ''' </summary>
    Private mGrowType As ObjectTypes = ObjectTypes.RadialSymmetry
    Public Property ObjectType() As ObjectTypes
        Get
            Return mGrowType
        End Get
        Set(ByVal Value As ObjectTypes)
            mGrowType = Value
        End Set
    End Property

    Private mExtendLength As Double = 10.0#
    Public Property ExtendLength() As Double
        Get
            Return mExtendLength
        End Get
        Set(ByVal Value As Double)
            mExtendLength = Value
        End Set
    End Property

    ''' <summary>
    ''' The -1 default, like RevolveSegmentID's -1 and RevolveSteps' 0, is written and read back
    ''' like any other value.
    ''' </summary>
    Private mLinkedObjectID As Integer = -1
    Public Property LinkedObjectID() As Integer
        Get
            Return mLinkedObjectID
        End Get
        Set(ByVal Value As Integer)
            mLinkedObjectID = Value
        End Set
    End Property


    Private mRevolveSegID As Integer = -1
    Public Property RevolveSegmentID() As Integer
        Get
            Return mRevolveSegID
        End Get
        Set(ByVal Value As Integer)
            mRevolveSegID = Value
        End Set
    End Property

    Private mRevolveSteps As Integer = 0
    Public Property RevolveSteps() As Integer
        Get
            Return mRevolveSteps
        End Get
        Set(ByVal Value As Integer)
            mRevolveSteps = Value
        End Set
    End Property


    ''' <summary>
    ''' Declared Shadows rather than Overrides, so a call through an Object reference gets
    ''' Object.ToString and not this text. Every line ends in CRLF, so the block ends with an empty
    ''' line after the split that StringToObject performs.
    ''' </summary>
    Public Shadows Function ToString() As String
        Dim str As String = ""
        Dim lf As String = vbCrLf

        str = "[cObjectInfo]" & lf
        str &= "ID:" & CStr(mID) & lf
        str &= "RI:" & _CStr(mRI) & lf
        str &= "Output:" & mNeedCreate.ToString & lf
        str &= "Name:" & mName & lf
        str &= "MaterialCatalog:" & mMaterialCatalog & lf
        str &= "MaterialProperty:" & mMaterialProperty & lf

        str &= "ObjectType:" & mGrowType.ToString & lf
        str &= "ExtendLength:" & _CStr(mExtendLength) & lf
        str &= "LinkedObjectID:" & CStr(mLinkedObjectID) & lf

        str &= "RevolveSegID:" & CStr(RevolveSegmentID) & lf
        str &= "RevolveSteps:" & CStr(RevolveSteps) & lf

        ' Must stay the last field, since StringToObject treats unmatched lines after it as
        ' continuation of the scheme, and a multi-line scheme round-trips that way.
        str &= "AfterScheme:" & mAfterScheme & lf

        Return str
    End Function

    ''' <summary>
    ''' Removes CR, splits on LF and returns Nothing unless the first line is exactly the header.
    ''' Keys are matched case-insensitively, and any field that is absent keeps its constructor
    ''' default.
    ''' </summary>
    Shared Function StringToObject(ByVal str As String) As cObjectInfo
        str = str.Replace(vbCr, "")
        Dim substr() As String = str.Split(vbLf)
        If substr Is Nothing Then Return Nothing
        If substr(0) <> "[cObjectInfo]" Then Return Nothing
        Dim Obj As New cObjectInfo
        Dim substr2() As String
        Dim id As Integer
        Dim InScheme As Boolean = False

        For id = 1 To UBound(substr)
            ' Splitting on every ":" means most fields keep only substr2(1), so "Name:a:b" gives
            ' Name "a". Only the AfterScheme branches rejoin the pieces.
            substr2 = substr(id).Split(":")
            Select Case LCase(substr2(0))
                Case "id" : Obj.ID = CInt(substr2(1))
                Case "ri" : Obj.RefractiveIndex = _CSng(substr2(1))
                Case "output"
                    If LCase(substr2(1)) = "true" Then
                        Obj.NeedCreate = True
                    Else
                        Obj.NeedCreate = False
                    End If
                Case "name" : Obj.Name = substr2(1)
                Case "materialcatalog" : Obj.MaterialCatalog = substr2(1)
                Case "materialproperty" : Obj.MaterialProperty = substr2(1)

                ' An unrecognised type name leaves ObjectType at its RadialSymmetry default.
                Case "objecttype"
                    If LCase(substr2(1)) = "radialsymmetry" Then
                        Obj.ObjectType = cObjectInfo.ObjectTypes.RadialSymmetry
                    ElseIf LCase(substr2(1)) = "biaxial" Then
                        Obj.ObjectType = cObjectInfo.ObjectTypes.Biaxial
                    ElseIf LCase(substr2(1)) = "extrusion" Then
                        Obj.ObjectType = cObjectInfo.ObjectTypes.Extrusion
                    ElseIf LCase(substr2(1)) = "revolve" Then
                        Obj.ObjectType = cObjectInfo.ObjectTypes.Revolve
                    End If
                Case "extendlength" : Obj.ExtendLength = _CDbl(substr2(1))
                Case "linkedobjectid" : Obj.LinkedObjectID = CInt(substr2(1))

                Case "revolvesegid" : Obj.RevolveSegmentID = CInt(substr2(1))
                Case "revolvesteps" : Obj.RevolveSteps = CInt(substr2(1))

                ' Rejoins everything after the key with ":", so "AfterScheme:x:y" gives "x:y".
                ' "AfterScheme:" splits to ("AfterScheme", ""), builds ":" and trims to "".
                Case "afterscheme"
                    Dim str2 As String = ""
                    For i As Integer = 1 To UBound(substr2)
                        str2 &= substr2(i) & ":"
                    Next
                    If Len(str2) > 0 Then
                        str2 = str2.Substring(0, Len(str2) - 1)
                    Else
                        str2 = ""
                    End If
                    Obj.AfterScheme = str2
                    InScheme = True
                Case Else
                    ' Skips only the final empty piece produced by ToString's trailing CRLF, so
                    ' the scheme gains no blank last line. A blank line in the middle is still
                    ' appended.
                    If InScheme AndAlso Not (id = UBound(substr) AndAlso substr(id) = "") Then
                        Dim str2 As String = ""
                        ' Starts at index 0 so the whole line is kept: "G1:X5" splits to ("G1",
                        ' "X5") and rejoins as "G1:X5" before being appended after a CRLF.
                        For i As Integer = 0 To UBound(substr2)
                            str2 &= substr2(i) & ":"
                        Next
                        If Len(str2) > 0 Then
                            str2 = str2.Substring(0, Len(str2) - 1)
                        Else
                            str2 = ""
                        End If
                        Obj.AfterScheme &= vbCrLf & str2
                    End If
            End Select

        Next
        Return Obj
    End Function

End Class
