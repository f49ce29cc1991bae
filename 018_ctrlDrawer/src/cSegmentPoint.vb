' Represents one draggable point of a drawn segment: it holds a position, an ID, a mirror ID, an
' owning object ID, a drawing size and colour, and a moving mode. Setting Position raises
' SegPntMoved, and the Delete item of its context menu raises SegPntDeleted. IsOnPoint does
' hit-testing, and DrawPoint or DrawHightLight paints the point. ToString and StringToObject
' convert the point to and from a line-based "Key:Value" text block that starts with a
' "[cSegmentPoint]" header. Clone makes a deep copy through a binary serialization round trip.
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO

<Serializable()> _
Public Class cSegmentPoint
    ''' <summary>
    ''' ToString writes the mode as its integer value, and StringToObject reads it back through
    ''' CInt.
    ''' </summary>
    Public Enum MovingModes
        XY = 0
        Xonly = 1
        Yonly = 2
        Fixed = 3
    End Enum

    ''' <summary>
    ''' Raised only by Pop_DeleteSegPnt, which handles a click on the Delete menu item built in the
    ''' constructor.
    ''' </summary>
    Public Event SegPntDeleted(ByVal sender As cSegmentPoint)

    Public Property PopupMenu() As ContextMenuStrip
        Get
            Return mPopupMenu
        End Get
        Set(value As ContextMenuStrip)
            mPopupMenu = value
        End Set
    End Property

    Public Property MovingMode() As MovingModes
        Get
            Return mMovingMode
        End Get
        Set(value As MovingModes)
            mMovingMode = value
        End Set
    End Property

    Public Property ObjectID() As Integer
        Get
            Return mObjectID
        End Get
        Set(value As Integer)
            mObjectID = value
        End Set
    End Property

    Private mID As Integer
    Private mPosition As PointF
    Private mMirrorID As Integer
    ''' <summary>
    ''' Hit-test distances are divided by this factor before they are compared with mSize.
    ''' </summary>
    Private mScaling As Single = 1
    ''' <summary>
    ''' Used as the radius for both hit-testing and drawing.
    ''' </summary>
    Private mSize As Integer = 5
    Private mColor As Color = Color.Blue
    ''' <summary>
    ''' Left out of binary serialization, so a point made by Clone has no popup menu.
    ''' </summary>
    <NonSerialized()> _
    Private mPopupMenu As ContextMenuStrip
    Private mParent As Object
    Private mObjectID As Integer = -1
    Private mMovingMode As MovingModes = MovingModes.XY

    Public Event SegPntMoved(ByVal sender As cSegmentPoint)

    ''' <summary>
    ''' The copy is rebuilt from the serialized fields, so the constructor does not run for it and
    ''' mPopupMenu stays Nothing.
    ''' </summary>
    Public Function Clone() As cSegmentPoint
        Dim bf As New BinaryFormatter()
        Dim ms As New MemoryStream()
        bf.Serialize(ms, Me)
        ' The stream must be rewound to the start, otherwise Deserialize would begin reading at
        ' the end of the written data.
        ms.Position = 0
        Return DirectCast(bf.Deserialize(ms), cSegmentPoint)
    End Function

    Public Property ID() As Integer
        Get
            Return mID
        End Get
        Set(value As Integer)
            mID = value
        End Set
    End Property

    Public Property Position() As PointF
        Get
            Return mPosition
        End Get
        Set(value As PointF)
            ' Moves smaller than 1e-6 are ignored, so assigning an unchanged position raises no
            ' SegPntMoved event.
            If dist(value, mPosition) > 0.000001 Then
                mPosition = value
                RaiseEvent SegPntMoved(Me)
            End If
        End Set
    End Property

    Public Property MirrorID() As Integer
        Get
            Return mMirrorID
        End Get
        Set(value As Integer)
            mMirrorID = value
        End Set
    End Property

    Public Property ScalingFactor As Single
        Get
            Return mScaling
        End Get
        Set(value As Single)
            mScaling = value
        End Set
    End Property

    Public Property DrawColor As Color
        Get
            Return mColor
        End Get
        Set(value As Color)
            mColor = value
        End Set
    End Property
    Public Property Size As Integer
        Get
            Return mSize
        End Get
        Set(value As Integer)
            mSize = value
        End Set
    End Property

    Public Property Parent() As Object
        Get
            Return mParent
        End Get
        Set(value As Object)
            mParent = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a one-item context menu whose Delete item is routed through Pop_DeleteSegPnt to the
    ''' SegPntDeleted event.
    ''' </summary>
    Public Sub New(ByVal ID As Integer)
        mID = ID
        mPopupMenu = New ContextMenuStrip
        Dim NewMenuItem As ToolStripMenuItem
        NewMenuItem = New ToolStripMenuItem()
        NewMenuItem.Name = "Delete"
        NewMenuItem.Text = "Delete"
        NewMenuItem.Checked = False
        NewMenuItem.Enabled = True
        NewMenuItem.Visible = True
        AddHandler NewMenuItem.Click, AddressOf Pop_DeleteSegPnt
        mPopupMenu.Items.Add(NewMenuItem)
    End Sub

    Private Sub Pop_DeleteSegPnt(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RaiseEvent SegPntDeleted(Me)
    End Sub

    Private Function dist(ByVal pnt1 As Point, ByVal pnt2 As Point) As Double
        dist = 0
        dist = Math.Sqrt((pnt1.X - pnt2.X) ^ 2 + (pnt1.Y - pnt2.Y) ^ 2)
    End Function
    Private Function dist(ByVal pnt1 As PointF, ByVal pnt2 As PointF) As Double
        dist = 0
        dist = Math.Sqrt((pnt1.X - pnt2.X) ^ 2 + (pnt1.Y - pnt2.Y) ^ 2)
    End Function
    
    ''' <summary>
    ''' With mScaling 2 and a data-space distance of 8, d is 4, which is below the default mSize of
    ''' 5, so the point is hit.
    ''' </summary>
    Public Function IsOnPoint(ByVal DataPnt As PointF) As Boolean
        Dim d As Double
        d = dist(DataPnt, mPosition) / mScaling
        If d < mSize Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub DrawPoint(ByVal g As Graphics, ByVal DrawPos As Point)
        Dim MyBrush As New SolidBrush(mColor)
        ' Produces a square of side 2*mSize+2 centred on DrawPos; with mSize 5, that is a 12x12
        ' square starting 6 pixels left of and above the centre.
        Dim PntRect As New Rectangle(DrawPos.X - mSize - 1, DrawPos.Y - mSize - 1, mSize * 2 + 2, mSize * 2 + 2)
        g.FillEllipse(MyBrush, PntRect)
        MyBrush.Dispose()
    End Sub
    ''' <summary>
    ''' Paints the same disc as DrawPoint and adds a red outline 2 pixels wide around it.
    ''' </summary>
    Public Sub DrawHightLight(ByVal g As Graphics, ByVal DrawPos As Point)
        Dim MyBrush As New SolidBrush(mColor)
        Dim MyPen As Pen
        Dim PntRect As New Rectangle(DrawPos.X - mSize - 1, DrawPos.Y - mSize - 1, mSize * 2 + 2, mSize * 2 + 2)
        g.FillEllipse(MyBrush, PntRect)
        MyPen = New Pen(Color.Red)
        MyPen.Width = 2
        g.DrawEllipse(MyPen, PntRect)
        MyPen.Dispose()
        MyBrush.Dispose()
    End Sub

    Public Sub ShowPopupMenu(ByVal AttachedControl As Control, ByVal Position As Point)
        ' Needed for points whose menu is Nothing, such as copies made by Clone.
        If mPopupMenu Is Nothing Then Exit Sub
        mPopupMenu.Show(AttachedControl, Position)
    End Sub

    ''' <summary>
    ''' Writes the header line followed by one "Key:Value" line per field, each ending in CRLF, in
    ''' the layout that StringToObject parses.
    ''' </summary>
    Public Overloads Function ToString() As String
        Dim CRLF As String = vbCrLf
        Dim s As String = ""
        Dim mSeg As cSegment
        s = "[cSegmentPoint]" & CRLF
        s = s & "ID:" & mID & CRLF
        s = s & "MirrorID:" & mMirrorID & CRLF
        s = s & "ObjectID:" & mObjectID & CRLF
        s = s & "Position:" & _CStr(mPosition.X) & "," & _CStr(mPosition.Y) & CRLF
        s = s & "Size:" & mSize & CRLF
        s = s & "MovingMode:" & mMovingMode & CRLF
        s = s & "DrawColor:" & ColorToString(DrawColor) & CRLF
        ' When there is no parent, -1 is written; otherwise Parent is cast to cSegment so that its
        ' ID can be read.
        If mParent Is Nothing Then
            s = s & "ParentID:-1" & CRLF
        Else
            mSeg = CType(mParent, cSegment)
            s = s & "ParentID:" & mSeg.ID & CRLF
        End If
        Return s
    End Function

    Public Shared Function StringToObject(ByVal str As String) As cSegmentPoint
        ' Removing CR before splitting on LF lets both CRLF and LF line endings parse the same
        ' way.
        str = str.Replace(vbCr, "")
        Dim ss() As String
        ss = str.Split(vbLf)
        Dim s As String
        Dim sTmp() As String
        Dim CurObj As cSegmentPoint
        Dim vTmp() As String
        Dim i As Integer
        If ss Is Nothing Then Return Nothing
        ' Anything other than the exact header on the first line makes the method return Nothing.
        If ss(0) <> "[cSegmentPoint]" Then Return Nothing
        CurObj = Nothing
        For i = 1 To UBound(ss)
            s = ss(i)
            sTmp = s.Split(":")
            ' Keys are compared case-insensitively, and lines with unknown keys, including a
            ' trailing empty line, are skipped.
            Select Case LCase(sTmp(0))
                Case "id"
                    ' The object is created only when the ID line is reached, so ID must come
                    ' before every other key.
                    CurObj = New cSegmentPoint(CInt(sTmp(1)))
                Case "mirrorid"
                    CurObj.MirrorID = CInt(sTmp(1))
                Case "objectid"
                    CurObj.ObjectID = CInt(sTmp(1))
                Case "position"
                    vTmp = sTmp(1).Split(",")
                    ' The object was only just created and has no event handlers yet, so the
                    ' SegPntMoved event raised here reaches nobody.
                    CurObj.Position = New PointF(_CSng(vTmp(0)), _CSng(vTmp(1)))
                Case "size"
                    CurObj.Size = CInt(sTmp(1))
                Case "movingmode"
                    CurObj.MovingMode = CInt(sTmp(1))
                Case "drawcolor"
                    CurObj.DrawColor = StringToColor(sTmp(1))
                Case "parentid"
                    ' Stores the parsed integer itself in Parent, not a segment object.
                    CurObj.Parent = CInt(sTmp(1))
            End Select
        Next
        Return CurObj
    End Function
End Class
