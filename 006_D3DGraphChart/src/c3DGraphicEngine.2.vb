Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.Drawing.Text

Partial Public Class c3DGraphicEngine

    ''' <summary>
    ''' Creates the device on Target (windowed, back buffer the size of its client area) and the
    ''' default view, light, material and fonts.
    ''' </summary>
    Public Sub New(ByVal Target As Control)
        d3dPP = New PresentParameters
        d3dPP.Windowed = True
        ' With Discard, the back buffer contents are undefined after Present, so Render clears and
        ' redraws the whole frame each time.
        d3dPP.SwapEffect = SwapEffect.Discard
        d3dPP.BackBufferFormat = Format.X8R8G8B8
        ' The back buffer takes the client size at construction, and nothing in this constructor
        ' follows later resizes.
        d3dPP.BackBufferWidth = Target.ClientSize.Width
        d3dPP.BackBufferHeight = Target.ClientSize.Height
        ' This runs before font3D is built on D3DDev at the end of the constructor.
        initializeDevice(Target, d3dPP)

        ' Max(1, …) avoids a zero width or height in the ratio; a 334 × 0 client area gives 334 /
        ' 1 = 334.
        _AspectRatio = CSng(Math.Max(1, Target.ClientSize.Width) / Math.Max(1, Target.ClientSize.Height))
        _ZnearPlane = 1
        _ZfarPlane = 1000
        ' π/4 is a 45° vertical field of view for PerspectiveFovLH in Render.
        _FOV = Math.PI / 4
        ' With +Z as the up vector, LookAtLH shows the Z axis pointing up the screen.
        _Upvector = New Vector3(0, 0, 1)
        _BackColor = Target.BackColor
        _AmbientColor = Color.FromArgb(96, 96, 96)
        _LightType = LightType.Point
        _LightDiffuseColor = Color.White
        _MaterialDiffuseColor = Color.White
        _MaterialAmbientColor = Color.White
        ' Black specular and emissive colours give no highlights and no glow, so the lit colour
        ' comes from diffuse and ambient only.
        _MaterialSpecularColor = Color.Black
        _MaterialEmissiveColor = Color.Black
        fontFamily = New FontFamily(GenericFontFamilies.SansSerif)
        font3D = New Direct3D.Font(D3DDev, New System.Drawing.Font(fontFamily, 9))
    End Sub

    ''' <summary>
    ''' Draws one frame: the live geometries, lines, rays, spheres and texts, then the indicator.
    ''' </summary>
    Public Sub Render()
        ' After a lost device a recovery attempt is made first, and bInitOkay then decides whether
        ' anything is drawn.
        If bDeviceLost Then
            AttemptRecovery()
        End If
        If Not bInitOkay Then
            Exit Sub
        End If
        ' The colour and depth buffers are cleared every frame, with depth reset to 1.0, the far
        ' plane.
        D3DDev.Clear(ClearFlags.Target Or ClearFlags.ZBuffer, _BackColor, 1.0F, 0)
        D3DDev.BeginScene()
        ' The projection and view are rebuilt from the fields every frame, so a change to the
        ' camera fields shows at the next Render.
        D3DDev.Transform.Projection = Matrix.PerspectiveFovLH(CSng(_FOV), _AspectRatio, _ZnearPlane, _ZfarPlane)
        D3DDev.Transform.View = Matrix.LookAtLH(_EyePosition, _ScreenCenterVector, _Upvector)
        D3DDev.RenderState.Lighting = _LightON
        If _LightON Then
            SetupLights()
        End If
        ' This material applies to geometries, lines and rays; the sphere loop below replaces it
        ' with its own.
        SetupMaterial()

        ' Deleted slots stay in the arrays and are skipped, so _GeoNum counts them too.
        For i As Integer = 0 To _GeoNum - 1
            With _Geo(i)
                If Not .Deleted AndAlso .Drawn Then
                    D3DDev.Transform.World = .WorldMatrix
                    ' Triangle-list geometries with meshes draw subset 0 of each mesh; the other
                    ' geometries draw from their vertex buffer.
                    If .PrimType = PrimitiveType.TriangleList AndAlso .Mesh IsNot Nothing Then
                        For Each m As Mesh In .Mesh
                            If m IsNot Nothing Then m.DrawSubset(0)
                        Next
                    ElseIf .vb IsNot Nothing Then
                        D3DDev.SetStreamSource(0, .vb, 0)
                        D3DDev.VertexFormat = .VertsFormat
                        D3DDev.DrawPrimitives(.PrimType, 0, .PrimNum)
                    End If
                End If
            End With
        Next

        ' Lines hold world coordinates, so they use the identity world matrix.
        D3DDev.Transform.World = Matrix.Identity
        For i As Integer = 0 To _LineNum - 1
            With _Line(i)
                If Not .Deleted AndAlso .Drawn AndAlso .LineVectors IsNot Nothing AndAlso .LineVectors.Length > 1 Then
                    ' The strip has one vertex per point, and UBound gives the segment count: 4
                    ' points give 3 segments. Length > 1 ensures there is at least one.
                    Dim strip(UBound(.LineVectors)) As CustomVertex.PositionColored
                    For j As Integer = 0 To UBound(strip)
                        strip(j).Position = .LineVectors(j)
                        strip(j).Color = .LineColor.ToArgb
                    Next
                    D3DDev.VertexFormat = CustomVertex.PositionColored.Format
                    D3DDev.DrawUserPrimitives(PrimitiveType.LineStrip, UBound(strip), strip)
                End If
            End With
        Next
        For i As Integer = 0 To _RayNum - 1
            If Not _Ray(i).Deleted AndAlso _Ray(i).Drawn Then
                D3DDev.Transform.World = _Ray(i).WorldMatrix
                D3DDev.SetStreamSource(0, _Ray(i).vb, 0)
                ' LineNum is the primitive count, so a strip of N segments needs N + 1 vertices in
                ' vb.
                D3DDev.DrawPrimitives(PrimitiveType.LineStrip, 0, _Ray(i).LineNum)
            End If
        Next
        For i As Integer = 0 To _3DLineNum - 1
            If Not _3DLine(i).Deleted AndAlso _3DLine(i).Drawn Then
                D3DDev.Transform.World = _3DLine(i).WorldMatrix
                D3DDev.SetStreamSource(0, _3DLine(i).vb, 0)
                ' In a line list each primitive uses its own two vertices, so vb needs 2 × LineNum
                ' vertices.
                D3DDev.DrawPrimitives(PrimitiveType.LineList, 0, _3DLine(i).LineNum)
            End If
        Next

        ' Spheres carry no vertex colour, so the material gives theirs.
        Dim mtrl As New Material
        ' One Material is reused and only Diffuse is set, so the other colours keep their defaults
        ' for every sphere.
        For i As Integer = 0 To _SphereNum - 1
            If _Sphere(i) IsNot Nothing AndAlso Not _Sphere(i).Deleted AndAlso _Sphere(i).Drawn Then
                mtrl.Diffuse = _Sphere(i).DisplayColor
                D3DDev.Material = mtrl
                D3DDev.Transform.World = Matrix.Translation(_Sphere(i).Location)
                _Sphere(i).MeshData.DrawSubset(0)
            End If
        Next
        For i As Integer = 0 To _InteractiveSphereNum - 1
            With _InteractiveSphere(i)
                If Not .Deleted Then
                    ' A sphere under the mouse draws in HighlightColor in place of DisplayColor.
                    mtrl.Diffuse = If(.MouseOnMe, .HighlightColor, .DisplayColor)
                    D3DDev.Material = mtrl
                    D3DDev.Transform.World = Matrix.Translation(.Location)
                    .Geometry.MeshData.DrawSubset(0)
                End If
            End With
        Next

        ' Texts and the indicator come after all geometry, inside the same scene.
        For i As Integer = 0 To _3DTextNum - 1
            If Not _3DText(i).Deleted AndAlso _3DText(i).Drawn Then
                Draw3DText(_3DText(i))
            End If
        Next
        For i As Integer = 0 To _2DTextNum - 1
            If Not _2DText(i).Deleted AndAlso _2DText(i).Drawn Then
                Draw2DText(_2DText(i))
            End If
        Next
        If _ShowIndicator Then
            DrawCoordinationSymbol()
        End If

        ' EndScene must close the scene before Present shows the back buffer.
        D3DDev.EndScene()
        D3DDev.Present()
    End Sub

    ''' <summary>
    ''' Nearest hit of the ray on the live triangle-list geometries. Each mesh is tested in its own
    ''' space and the hit is compared in world distance. Returns False, leaving the arguments
    ''' unchanged, when nothing is hit.
    ''' </summary>
    Public Function FindNearestIntersection(ByVal rayOrigin As Vector3, ByVal rayDirection As Vector3, ByRef GeoName As String, ByRef IntersectionPos As Vector3, ByRef IntersectionNorm As Vector3) As Boolean
        ' MaxValue marks "no hit yet"; the return value compares against it.
        Dim nearest As Double = Double.MaxValue
        For i As Integer = 0 To _GeoNum - 1
            If Not _Geo(i).Deleted AndAlso _Geo(i).PrimType = PrimitiveType.TriangleList AndAlso _Geo(i).Mesh IsNot Nothing Then
                Dim toLocal As Matrix = _Geo(i).WorldMatrix
                ' The inverse world matrix moves the ray into the geometry's own mesh space for
                ' Mesh.Intersect.
                toLocal.Invert()
                Dim localOrigin As Vector3 = Vector3.TransformCoordinate(rayOrigin, toLocal)
                ' The direction comes from transforming a second point, so the translation
                ' cancels. It is normalised so that IntInfo.Dist is a length in local units.
                Dim localDir As Vector3 = Vector3.Normalize(Vector3.TransformCoordinate(rayOrigin + rayDirection, toLocal) - localOrigin)
                For j As Integer = 0 To UBound(_Geo(i).Mesh)
                    Dim IntInfo As IntersectInformation
                    If _Geo(i).Mesh(j) IsNot Nothing AndAlso _Geo(i).Mesh(j).Intersect(localOrigin, localDir, IntInfo) Then
                        ' The hit is mapped back to world space, so geometries with different
                        ' scales are compared by their true distance from rayOrigin.
                        Dim hit As Vector3 = Vector3.TransformCoordinate(localOrigin + IntInfo.Dist * localDir, _Geo(i).WorldMatrix)
                        If (hit - rayOrigin).Length() < nearest Then
                            nearest = (hit - rayOrigin).Length()
                            GeoName = _Geo(i).Name
                            IntersectionPos = hit
                            ' The normal is looked up from the geometry index, the mesh index and
                            ' the face hit.
                            IntersectionNorm = GetFaceNorminGeo(i, j, IntInfo.FaceIndex)
                        End If
                    End If
                Next
            End If
        Next
        ' True only when some hit replaced the MaxValue start.
        Return nearest < Double.MaxValue
    End Function

    Partial Public Class cSphere
        Public Sub New(ByVal Dev As Device, ByVal Name As String, ByVal Radius As Single, ByVal Slices As Integer, ByVal Stacks As Integer)
            md3dDevice = Dev
            mName = Name
            mRadius = Radius
            mSlices = Slices
            mStacks = Stacks
            ' New spheres are shown by default; Render also needs MeshData, made on the next line.
            mDrawn = True
            MeshData = Mesh.Sphere(Dev, Radius, Slices, Stacks)
        End Sub
    End Class

End Class
