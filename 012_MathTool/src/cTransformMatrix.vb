''' <summary>
''' A 3-D rotation, starting as the identity. Each Rotate call turns right-handedly by degrees and
''' is applied after the rotations already held. struVector.Transform applies it to a vector.
''' </summary>
<Serializable()>
Public Class cTransformMatrix
    Private m(,) As Double = {{1, 0, 0}, {0, 1, 0}, {0, 0, 1}}

    ''' <summary>Rodrigues' rotation about axis (need not be unit length).</summary>
    Public Sub Rotate(ByVal angle As Double, ByVal axis As struVector)
        axis.Normalize()
        Dim r As Double = angle * Math.PI / 180
        Dim c As Double = Math.Cos(r), s As Double = Math.Sin(r), t As Double = 1 - c
        Dim x As Double = axis.X, y As Double = axis.Y, z As Double = axis.Z
        Dim rm(,) As Double = {{t * x * x + c, t * x * y - s * z, t * x * z + s * y},
                               {t * x * y + s * z, t * y * y + c, t * y * z - s * x},
                               {t * x * z - s * y, t * y * z + s * x, t * z * z + c}}
        Dim n(2, 2) As Double
        For i As Integer = 0 To 2
            For j As Integer = 0 To 2
                For k As Integer = 0 To 2
                    n(i, j) += rm(i, k) * m(k, j)
                Next
            Next
        Next
        m = n
    End Sub
    Public Sub RotateX(ByVal angle As Double)
        Rotate(angle, struVector.UnitX)
    End Sub
    Public Sub RotateY(ByVal angle As Double)
        Rotate(angle, struVector.UnitY)
    End Sub

    Friend Function Apply(ByVal v As struVector) As struVector
        Return New struVector(m(0, 0) * v.X + m(0, 1) * v.Y + m(0, 2) * v.Z,
                              m(1, 0) * v.X + m(1, 1) * v.Y + m(1, 2) * v.Z,
                              m(2, 0) * v.X + m(2, 1) * v.Y + m(2, 2) * v.Z)
    End Function
End Class
