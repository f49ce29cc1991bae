' Stand-in for Managed DirectX, namespace Microsoft.DirectX: Vector3, Vector4 and Matrix do real
' arithmetic in the Direct3D convention (row vectors, v * M, left-handed views); GraphicsStream
' carries the elements of a stand-in vertex or index buffer.
Imports Microsoft.DirectX.Direct3D

Namespace Microsoft.DirectX

    <Serializable()> Public Structure Vector3
        Public X As Single
        Public Y As Single
        Public Z As Single

        Public Sub New(ByVal valueX As Single, ByVal valueY As Single, ByVal valueZ As Single)
            X = valueX : Y = valueY : Z = valueZ
        End Sub

        Public Function Length() As Single
            Return CSng(Math.Sqrt(X * X + Y * Y + Z * Z))
        End Function

        Public Shared Function Length(ByVal v As Vector3) As Single
            Return v.Length()
        End Function

        Public Sub Normalize()
            Dim n As Vector3 = Normalize(Me)
            X = n.X : Y = n.Y : Z = n.Z
        End Sub

        Public Shared Function Normalize(ByVal v As Vector3) As Vector3
            Dim l As Single = v.Length()
            If l = 0 Then Return v
            Return New Vector3(v.X / l, v.Y / l, v.Z / l)
        End Function

        Public Sub TransformNormal(ByVal m As Matrix)
            Dim n As New Vector3(X * m.M11 + Y * m.M21 + Z * m.M31, X * m.M12 + Y * m.M22 + Z * m.M32, X * m.M13 + Y * m.M23 + Z * m.M33)
            X = n.X : Y = n.Y : Z = n.Z
        End Sub

        Public Shared Function Cross(ByVal a As Vector3, ByVal b As Vector3) As Vector3
            Return New Vector3(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X)
        End Function

        Public Shared Function Dot(ByVal a As Vector3, ByVal b As Vector3) As Single
            Return a.X * b.X + a.Y * b.Y + a.Z * b.Z
        End Function

        ''' <summary>(X, Y, Z, 1) * m, divided by the resulting w.</summary>
        Public Shared Function TransformCoordinate(ByVal v As Vector3, ByVal m As Matrix) As Vector3
            Dim w As Single = v.X * m.M14 + v.Y * m.M24 + v.Z * m.M34 + m.M44
            Return New Vector3((v.X * m.M11 + v.Y * m.M21 + v.Z * m.M31 + m.M41) / w, (v.X * m.M12 + v.Y * m.M22 + v.Z * m.M32 + m.M42) / w, (v.X * m.M13 + v.Y * m.M23 + v.Z * m.M33 + m.M43) / w)
        End Function

        ''' <summary>World to screen: pixels in X and Y, depth MinZ..MaxZ in Z.</summary>
        Public Shared Function Project(ByVal v As Vector3, ByVal vp As Viewport, ByVal proj As Matrix, ByVal view As Matrix, ByVal world As Matrix) As Vector3
            Dim p As Vector3 = TransformCoordinate(v, world * view * proj)
            Return New Vector3(vp.X + (1 + p.X) * vp.Width / 2, vp.Y + (1 - p.Y) * vp.Height / 2, vp.MinZ + p.Z * (vp.MaxZ - vp.MinZ))
        End Function

        Public Shared Function Unproject(ByVal v As Vector3, ByVal vp As Viewport, ByVal proj As Matrix, ByVal view As Matrix, ByVal world As Matrix) As Vector3
            Dim m As Matrix = world * view * proj
            m.Invert()
            Dim p As New Vector3((v.X - vp.X) * 2 / vp.Width - 1, 1 - (v.Y - vp.Y) * 2 / vp.Height, (v.Z - vp.MinZ) / (vp.MaxZ - vp.MinZ))
            Return TransformCoordinate(p, m)
        End Function

        Public Shared Operator +(ByVal a As Vector3, ByVal b As Vector3) As Vector3
            Return New Vector3(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
        End Operator
        Public Shared Operator -(ByVal a As Vector3, ByVal b As Vector3) As Vector3
            Return New Vector3(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
        End Operator
        Public Shared Operator -(ByVal a As Vector3) As Vector3
            Return New Vector3(-a.X, -a.Y, -a.Z)
        End Operator
        Public Shared Operator *(ByVal a As Vector3, ByVal s As Single) As Vector3
            Return New Vector3(a.X * s, a.Y * s, a.Z * s)
        End Operator
        Public Shared Operator *(ByVal s As Single, ByVal a As Vector3) As Vector3
            Return a * s
        End Operator
        Public Shared Operator =(ByVal a As Vector3, ByVal b As Vector3) As Boolean
            Return a.X = b.X AndAlso a.Y = b.Y AndAlso a.Z = b.Z
        End Operator
        Public Shared Operator <>(ByVal a As Vector3, ByVal b As Vector3) As Boolean
            Return Not a = b
        End Operator
    End Structure

    Public Structure Vector4
        Public X As Single
        Public Y As Single
        Public Z As Single
        Public W As Single

        Public Sub New(ByVal valueX As Single, ByVal valueY As Single, ByVal valueZ As Single, ByVal valueW As Single)
            X = valueX : Y = valueY : Z = valueZ : W = valueW
        End Sub

        Public Shared Operator +(ByVal a As Vector4, ByVal b As Vector4) As Vector4
            Return New Vector4(a.X + b.X, a.Y + b.Y, a.Z + b.Z, a.W + b.W)
        End Operator
        Public Shared Operator *(ByVal s As Single, ByVal a As Vector4) As Vector4
            Return New Vector4(s * a.X, s * a.Y, s * a.Z, s * a.W)
        End Operator
    End Structure

    Public Structure Matrix
        Public M11, M12, M13, M14 As Single
        Public M21, M22, M23, M24 As Single
        Public M31, M32, M33, M34 As Single
        Public M41, M42, M43, M44 As Single

        Private Function ToArray() As Double(,)
            Return New Double(,) {{M11, M12, M13, M14}, {M21, M22, M23, M24}, {M31, M32, M33, M34}, {M41, M42, M43, M44}}
        End Function

        Private Shared Function FromArray(ByVal a(,) As Double) As Matrix
            Dim m As Matrix
            m.M11 = a(0, 0) : m.M12 = a(0, 1) : m.M13 = a(0, 2) : m.M14 = a(0, 3)
            m.M21 = a(1, 0) : m.M22 = a(1, 1) : m.M23 = a(1, 2) : m.M24 = a(1, 3)
            m.M31 = a(2, 0) : m.M32 = a(2, 1) : m.M33 = a(2, 2) : m.M34 = a(2, 3)
            m.M41 = a(3, 0) : m.M42 = a(3, 1) : m.M43 = a(3, 2) : m.M44 = a(3, 3)
            Return m
        End Function

        Public Shared ReadOnly Property Identity() As Matrix
            Get
                Return Scaling(1, 1, 1)
            End Get
        End Property

        Public Shared Function Scaling(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Matrix
            Return FromArray(New Double(,) {{x, 0, 0, 0}, {0, y, 0, 0}, {0, 0, z, 0}, {0, 0, 0, 1}})
        End Function

        Public Shared Function Translation(ByVal v As Vector3) As Matrix
            Return FromArray(New Double(,) {{1, 0, 0, 0}, {0, 1, 0, 0}, {0, 0, 1, 0}, {v.X, v.Y, v.Z, 1}})
        End Function

        Public Shared Function RotationX(ByVal angle As Single) As Matrix
            Return RotationAxis(New Vector3(1, 0, 0), angle)
        End Function
        Public Shared Function RotationY(ByVal angle As Single) As Matrix
            Return RotationAxis(New Vector3(0, 1, 0), angle)
        End Function
        Public Shared Function RotationZ(ByVal angle As Single) As Matrix
            Return RotationAxis(New Vector3(0, 0, 1), angle)
        End Function

        ''' <summary>Turns by angle about axis, counter-clockwise when looking back along the axis
        ''' in a left-handed frame; RotationZ(pi/2) takes +X to +Y.</summary>
        Public Shared Function RotationAxis(ByVal axis As Vector3, ByVal angle As Single) As Matrix
            Dim n As Vector3 = Vector3.Normalize(axis)
            Dim c As Double = Math.Cos(angle), s As Double = Math.Sin(angle), t As Double = 1 - c
            Return FromArray(New Double(,) {
                {c + t * n.X * n.X, t * n.X * n.Y + s * n.Z, t * n.X * n.Z - s * n.Y, 0},
                {t * n.X * n.Y - s * n.Z, c + t * n.Y * n.Y, t * n.Y * n.Z + s * n.X, 0},
                {t * n.X * n.Z + s * n.Y, t * n.Y * n.Z - s * n.X, c + t * n.Z * n.Z, 0},
                {0, 0, 0, 1}})
        End Function

        Public Shared Function PerspectiveFovLH(ByVal fieldOfViewY As Single, ByVal aspectRatio As Single, ByVal znearPlane As Single, ByVal zfarPlane As Single) As Matrix
            Dim yScale As Double = 1 / Math.Tan(fieldOfViewY / 2)
            Dim q As Double = zfarPlane / (zfarPlane - znearPlane)
            Return FromArray(New Double(,) {{yScale / aspectRatio, 0, 0, 0}, {0, yScale, 0, 0}, {0, 0, q, 1}, {0, 0, -q * znearPlane, 0}})
        End Function

        Public Shared Function LookAtLH(ByVal cameraPosition As Vector3, ByVal cameraTarget As Vector3, ByVal cameraUpVector As Vector3) As Matrix
            Dim za As Vector3 = Vector3.Normalize(cameraTarget - cameraPosition)
            Dim xa As Vector3 = Vector3.Normalize(Vector3.Cross(cameraUpVector, za))
            Dim ya As Vector3 = Vector3.Cross(za, xa)
            Return FromArray(New Double(,) {{xa.X, ya.X, za.X, 0}, {xa.Y, ya.Y, za.Y, 0}, {xa.Z, ya.Z, za.Z, 0},
                {-Vector3.Dot(xa, cameraPosition), -Vector3.Dot(ya, cameraPosition), -Vector3.Dot(za, cameraPosition), 1}})
        End Function

        Public Shared Function TransposeMatrix(ByVal source As Matrix) As Matrix
            Dim a(,) As Double = source.ToArray(), t(3, 3) As Double
            For i As Integer = 0 To 3
                For j As Integer = 0 To 3
                    t(i, j) = a(j, i)
                Next
            Next
            Return FromArray(t)
        End Function

        ''' <summary>Gauss-Jordan inverse in place; a singular matrix is left unchanged.</summary>
        Public Sub Invert()
            Dim a(,) As Double = ToArray(), r(,) As Double = Identity.ToArray()
            For c As Integer = 0 To 3
                Dim p As Integer = c
                For i As Integer = c + 1 To 3
                    If Math.Abs(a(i, c)) > Math.Abs(a(p, c)) Then p = i
                Next
                If a(p, c) = 0 Then Exit Sub
                For j As Integer = 0 To 3
                    Dim t As Double = a(c, j) : a(c, j) = a(p, j) : a(p, j) = t
                    t = r(c, j) : r(c, j) = r(p, j) : r(p, j) = t
                Next
                Dim d As Double = a(c, c)
                For j As Integer = 0 To 3
                    a(c, j) /= d : r(c, j) /= d
                Next
                For i As Integer = 0 To 3
                    If i <> c Then
                        Dim f As Double = a(i, c)
                        For j As Integer = 0 To 3
                            a(i, j) -= f * a(c, j) : r(i, j) -= f * r(c, j)
                        Next
                    End If
                Next
            Next
            M11 = r(0, 0) : M12 = r(0, 1) : M13 = r(0, 2) : M14 = r(0, 3)
            M21 = r(1, 0) : M22 = r(1, 1) : M23 = r(1, 2) : M24 = r(1, 3)
            M31 = r(2, 0) : M32 = r(2, 1) : M33 = r(2, 2) : M34 = r(2, 3)
            M41 = r(3, 0) : M42 = r(3, 1) : M43 = r(3, 2) : M44 = r(3, 3)
        End Sub

        Public Shared Operator *(ByVal a As Matrix, ByVal b As Matrix) As Matrix
            Dim x(,) As Double = a.ToArray(), y(,) As Double = b.ToArray(), r(3, 3) As Double
            For i As Integer = 0 To 3
                For j As Integer = 0 To 3
                    For k As Integer = 0 To 3
                        r(i, j) += x(i, k) * y(k, j)
                    Next
                Next
            Next
            Return FromArray(r)
        End Operator
    End Structure

    ''' <summary>
    ''' Stream over the elements of a stand-in buffer: Write and Read move by whole elements, and
    ''' vertices are converted when the buffer holds another vertex layout.
    ''' </summary>
    Public Class GraphicsStream
        Inherits IO.Stream
        Private ReadOnly mOwner As Resource
        Private mPos As Integer

        Friend Sub New(ByVal owner As Resource)
            mOwner = owner
        End Sub

        ''' <summary>
        ''' Write stores the array's elements starting at the current element index and advances
        ''' Position by the element count, whereas the Managed DirectX GraphicsStream copies the
        ''' array's bytes and advances by their size.
        ''' </summary>
        Public Overloads Sub Write(ByVal data As Array)
            mOwner.Store(data, mPos)
            mPos += data.Length
        End Sub

        Public Overloads Function Read(ByVal returnType As Type) As Object
            mPos += 1
            Return CustomVertex.ConvertTo(mOwner.Data.GetValue(mPos - 1), returnType)
        End Function

        Public Overloads Function Read(ByVal returnType As Type, ByVal ranks() As Integer) As Array
            Dim a As Array = Array.CreateInstance(returnType, ranks(0))
            For i As Integer = 0 To ranks(0) - 1
                a.SetValue(Read(returnType), i)
            Next
            Return a
        End Function

        Public Overrides ReadOnly Property CanRead() As Boolean
            Get
                Return True
            End Get
        End Property
        Public Overrides ReadOnly Property CanSeek() As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overrides ReadOnly Property CanWrite() As Boolean
            Get
                Return True
            End Get
        End Property
        ''' <summary>
        ''' Length and Position count buffer elements in this stub, whereas the Managed DirectX
        ''' GraphicsStream measures both in bytes.
        ''' </summary>
        Public Overrides ReadOnly Property Length() As Long
            Get
                Return mOwner.Data.Length
            End Get
        End Property
        Public Overrides Property Position() As Long
            Get
                Return mPos
            End Get
            Set(ByVal value As Long)
                mPos = CInt(value)
            End Set
        End Property
        Public Overrides Sub Flush()
        End Sub
        ''' <summary>
        ''' These byte-level overrides throw NotSupportedException here, while the Managed DirectX
        ''' GraphicsStream reads and writes raw bytes through them; in this stub, data moves only
        ''' through Write(Array) and Read(Type).
        ''' </summary>
        Public Overrides Function Read(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer
            Throw New NotSupportedException()
        End Function
        Public Overrides Function Seek(ByVal offset As Long, ByVal origin As IO.SeekOrigin) As Long
            Throw New NotSupportedException()
        End Function
        Public Overrides Sub SetLength(ByVal value As Long)
            Throw New NotSupportedException()
        End Sub
        Public Overrides Sub Write(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer)
            Throw New NotSupportedException()
        End Sub
    End Class

End Namespace
