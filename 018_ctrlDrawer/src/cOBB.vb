' Holds a rectangle and tests whether a point falls inside it.
Imports System.Drawing

Partial Public Class cOBB
    Private mBOX As RectangleF

    Public Property OBB() As RectangleF
        Get
            Return mBOX
        End Get
        Set(ByVal Value As RectangleF)
            mBOX = Value
        End Set
    End Property

    Public Function IsInside(ByVal pnt As PointF) As Boolean
        ' Y passes only when Bottom <= Y <= Top, so the box needs a zero or negative Height.
        If pnt.X >= mBOX.Left AndAlso pnt.X <= mBOX.Right AndAlso pnt.Y <= mBOX.Top AndAlso pnt.Y >= mBOX.Bottom Then
            Return True
        End If
        Return False
    End Function
End Class
