Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Partial Public Class clsCandelaPlotEngine

    ''' <summary>
    ''' Triangle list over neighbouring profiles (phi) and neighbouring points (theta), pole point
    ''' included, two triangles per cell with outward face normals. Each vertex is coloured by its
    ''' reading, and the surface is turned about Z like GetProfileLinestrip.
    ''' </summary>
    Private Sub CreateVerts()
        Dim nPnt As Integer = mProfile(0).mDataPntOnXYZ.Length
        Dim aRotate As Matrix = Matrix.Identity
        Select Case mPolarZeroAxis
            Case D3DGraphicChart.PolarZeroAxis.PositiveYAxis
                aRotate = Matrix.RotationZ(Math.PI / 2)
            Case D3DGraphicChart.PolarZeroAxis.NegativeXAxis
                aRotate = Matrix.RotationZ(Math.PI)
            Case D3DGraphicChart.PolarZeroAxis.NegativeYAxis
                aRotate = Matrix.RotationZ(3 * Math.PI / 2)
        End Select
        ReDim Verts(mProfileCount * (nPnt - 1) * 6 - 1)
        Dim k As Integer = 0
        For n As Integer = 0 To mProfileCount - 1
            For j As Integer = 0 To nPnt - 2
                ' Cell corners (profile, point): (n, j), (n, j + 1), (n + 1, j) and (n + 1, j + 1).
                Dim cell() As Integer = {n, j, n, j + 1, n + 1, j, n + 1, j, n, j + 1, n + 1, j + 1}
                For t As Integer = 0 To 1
                    Dim p(2) As Vector3
                    For c As Integer = 0 To 2
                        p(c) = Vector3.TransformCoordinate(mProfile(cell(t * 6 + c * 2)).mDataPntOnXYZ(cell(t * 6 + c * 2 + 1)), aRotate)
                    Next
                    Dim norm As Vector3 = Vector3.Cross(p(1) - p(0), p(2) - p(0))
                    norm = If(norm.Length() = 0, New Vector3(0, 0, 1), Vector3.Normalize(norm))
                    For c As Integer = 0 To 2
                        Verts(k).Position = p(c)
                        Verts(k).Normal = norm
                        Verts(k).Color = GetColor(mProfile(cell(t * 6 + c * 2)).mDataPntOnSphere(cell(t * 6 + c * 2 + 1)).X).ToArgb()
                        k += 1
                    Next
                Next
            Next
        Next
    End Sub
End Class
