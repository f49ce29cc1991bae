' A property bag that describes one shape to draw: an ObjectTypes value that picks an outlined or
' filled line, rectangle, polygon or ellipse, plus the points, the ellipse size, a pen and three
' brush slots with a BrushTypes selector. Nothing in the class links these values or checks them
' against each other, so callers must keep DrawingBrushType consistent with the brush they set.
Option Explicit On
Option Strict On

Imports System.Drawing.Drawing2D

Public Class clsDrawingObject
    Private mRectangle As Rectangle
    ''' <summary>
    ''' Deleted is only a flag, and setting it removes nothing.
    ''' </summary>
    Private mDeleted As Boolean
    Private mObjectName As String
    Private mObjectType As ObjectTypes
    Private mBrushType As BrushTypes
	''' <summary>
	''' The array is stored and returned by reference, so later edits to the caller's array change
	''' this object's points.
	''' </summary>
	Private mPntCollect() As Point
	Private mEllipseWidth As Integer
	Private mEllipseHeight As Integer
	''' <summary>
	''' The pen and brushes are kept exactly as given, and the class neither copies nor disposes
	''' them.
	''' </summary>
	Private mPen As Pen
	Private mHatchBrush As HatchBrush
	Private mLinearGradientBrush As LinearGradientBrush
	Private mSolidBrush As SolidBrush

    Public Enum BrushTypes
        HatchBrush
        LinearGradienBrush
        SolidBrush
    End Enum

    ''' <summary>
    ''' Each Draw member except DrawLine has a matching Fill member.
    ''' </summary>
    Public Enum ObjectTypes
        DrawLine
        DrawRectangle
        DrawPolygon
        DrawEllipse
        FillRectangle
        FillPolygon
        FillEllipse
    End Enum

	Public Property DrawingObjectDeleted() As Boolean
		Get
			Return mDeleted
		End Get
		Set(ByVal Value As Boolean)
			mDeleted = Value
		End Set
	End Property

	Public Property DrawingObjectName() As String
		Get
			Return mObjectName
		End Get
		Set(ByVal Value As String)
			mObjectName = Value
		End Set
	End Property

	Public Property DrawingObjectType() As ObjectTypes
		Get
			Return mObjectType
		End Get
		Set(ByVal Value As ObjectTypes)
			mObjectType = Value
		End Set
	End Property

    Public Property DrawingBrushType() As BrushTypes
        Get
            Return mBrushType
        End Get
        Set(ByVal Value As BrushTypes)
            mBrushType = Value
        End Set
    End Property

	Public Property DrawingPointCollect() As Point()
		Get
			Return mPntCollect
		End Get
		Set(ByVal Value As Point())
			mPntCollect = Value
		End Set
	End Property

	Public Property DrawingEllipseWidth() As Integer
		Get
			Return mEllipseWidth
		End Get
		Set(ByVal Value As Integer)
			mEllipseWidth = Value
		End Set
	End Property

	Public Property DrawingEllipseHeight() As Integer
		Get
			Return mEllipseHeight
		End Get
		Set(ByVal Value As Integer)
			mEllipseHeight = Value
		End Set
	End Property

	Public Property DrawingPen() As Pen
		Get
			Return mPen
		End Get
		Set(ByVal Value As Pen)
			mPen = Value
		End Set
	End Property

	Public Property DrawingHatchBrush() As HatchBrush
		Get
			Return mHatchBrush
		End Get
		Set(ByVal Value As HatchBrush)
			mHatchBrush = Value
		End Set
	End Property

	Public Property DrawingLinearGradientBrush() As LinearGradientBrush
		Get
			Return mLinearGradientBrush
		End Get
		Set(ByVal Value As LinearGradientBrush)
			mLinearGradientBrush = Value
		End Set
	End Property

	Public Property DrawingSolidBrush() As SolidBrush
		Get
			Return mSolidBrush
		End Get
		Set(ByVal Value As SolidBrush)
			mSolidBrush = Value
		End Set
	End Property
End Class
