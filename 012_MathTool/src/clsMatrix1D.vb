''' <summary>
''' A vector for clsMatrix2D. Dimension is the upper index bound, not the count: New(2) holds 3
''' values, indexed 0..2, and the default constructor holds a single element.
''' </summary>
Public Class clsMatrix1D
    Friend Matrix() As Double
    Friend mDimension As Integer = 0

    Public Sub New()
        ReDim Matrix(0)
    End Sub
    Public Sub New(ByVal Dimension As Integer)
        If Dimension < 0 Then Dimension = 0
        mDimension = Dimension
        ReDim Matrix(mDimension)
    End Sub
    Public Sub New(ByVal v As struVector)
        mDimension = 2
        Matrix = New Double() {v.X, v.Y, v.Z}
    End Sub

    Default Public Property Expression(ByVal i As Integer) As Double
        Get
            Return Matrix(i)
        End Get
        Set(ByVal value As Double)
            Matrix(i) = value
        End Set
    End Property
    Public ReadOnly Property Dimension As Integer
        Get
            Return mDimension
        End Get
    End Property
End Class
