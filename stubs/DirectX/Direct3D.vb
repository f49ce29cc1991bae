' Stand-in for Managed DirectX, namespace Microsoft.DirectX.Direct3D. No Direct3D here: the
' Device keeps the buffers, meshes and states the code hands it and draws a plain GDI+ picture
' (flat-coloured triangles sorted far to near, lines and text) onto the target control on Present.
' Manager reports a capable adapter, so the code's device checks pass.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Microsoft.DirectX.Direct3D

    <Flags()> Public Enum VertexFormats
        None = 0
        Position = 2
        Transformed = 4
        Normal = 16
        PositionNormal = 18
        Diffuse = 64
    End Enum
    Public Enum PrimitiveType
        LineList = 2
        LineStrip = 3
        TriangleList = 4
        TriangleStrip = 5
    End Enum
    <Flags()> Public Enum LockFlags
        None = 0
        [ReadOnly] = 16
    End Enum
    <Flags()> Public Enum MeshFlags
        Managed = &H220
    End Enum
    <Flags()> Public Enum Usage
        None = 0
    End Enum
    Public Enum Pool
        [Default] = 0
    End Enum
    Public Enum LightType
        Point = 1
    End Enum
    Public Enum Blend
        SourceColor = 3
        SourceAlpha = 5
        InvSourceAlpha = 6
    End Enum
    Public Enum ColorSource
        Material = 0
    End Enum
    Public Enum FillMode
        Point = 1
        WireFrame = 2
        Solid = 3
    End Enum
    Public Enum DeviceType
        Hardware = 1
    End Enum
    <Flags()> Public Enum CreateFlags
        MultiThreaded = 4
        SoftwareVertexProcessing = 32
        HardwareVertexProcessing = 64
    End Enum
    Public Enum DepthFormat
        D16 = 80
    End Enum
    Public Enum Format
        X8R8G8B8 = 22
        R5G6B5 = 23
        X8B8G8R8 = 33
    End Enum
    Public Enum SwapEffect
        Discard = 1
    End Enum
    <Flags()> Public Enum ClearFlags
        Target = 1
        ZBuffer = 2
    End Enum
    <Flags()> Public Enum DrawTextFormat
        WordBreak = 16
        ExpandTabs = 64
        NoClip = 256
    End Enum

    Public Class Direct3DXException
        Inherits Exception
    End Class
    Public Class D3DX
    End Class
    Public Class Texture
    End Class
    Public Class Sprite
    End Class

    Public Structure Viewport
        Public X, Y, Width, Height As Integer
        Public MinZ, MaxZ As Single
    End Structure

    Public Structure Material
        Public Diffuse, Ambient, Specular, Emissive As Color
    End Structure

    Public Structure IntersectInformation
        Public Dist, U, V As Single
        Public FaceIndex As Integer
    End Structure

    Public Structure ColorValue
        Public Red, Green, Blue, Alpha As Single

        ''' <summary>Components 0..255, stored as 0..1.</summary>
        Public Sub New(ByVal r As Integer, ByVal g As Integer, ByVal b As Integer)
            Red = r / 255.0F : Green = g / 255.0F : Blue = b / 255.0F : Alpha = 1
        End Sub

        Public Function ToArgb() As Integer
            Return Color.FromArgb(Clamp(Alpha), Clamp(Red), Clamp(Green), Clamp(Blue)).ToArgb()
        End Function

        Private Shared Function Clamp(ByVal v As Single) As Integer
            Return CInt(Math.Max(0, Math.Min(1, v)) * 255)
        End Function
    End Structure

    Public Class CustomVertex
        Public Structure PositionNormalColored
            Public X, Y, Z, Nx, Ny, Nz As Single
            Public Color As Integer
            Public Property Position() As Vector3
                Get
                    Return New Vector3(X, Y, Z)
                End Get
                Set(ByVal value As Vector3)
                    X = value.X : Y = value.Y : Z = value.Z
                End Set
            End Property
            Public Property Normal() As Vector3
                Get
                    Return New Vector3(Nx, Ny, Nz)
                End Get
                Set(ByVal value As Vector3)
                    Nx = value.X : Ny = value.Y : Nz = value.Z
                End Set
            End Property
        End Structure

        Public Structure PositionColored
            Public X, Y, Z As Single
            Public Color As Integer
            Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Diffuse
            Public Property Position() As Vector3
                Get
                    Return New Vector3(X, Y, Z)
                End Get
                Set(ByVal value As Vector3)
                    X = value.X : Y = value.Y : Z = value.Z
                End Set
            End Property
        End Structure

        Public Structure PositionNormal
            Public X, Y, Z, Nx, Ny, Nz As Single
            Public Property Position() As Vector3
                Get
                    Return New Vector3(X, Y, Z)
                End Get
                Set(ByVal value As Vector3)
                    X = value.X : Y = value.Y : Z = value.Z
                End Set
            End Property
            Public Property Normal() As Vector3
                Get
                    Return New Vector3(Nx, Ny, Nz)
                End Get
                Set(ByVal value As Vector3)
                    Nx = value.X : Ny = value.Y : Nz = value.Z
                End Set
            End Property
        End Structure

        Public Structure TransformedColored
            Public X, Y, Z, Rhw As Single
            Public Color As Integer
            Public Const Format As VertexFormats = VertexFormats.Transformed Or VertexFormats.Diffuse
            Public Property Position() As Vector4
                Get
                    Return New Vector4(X, Y, Z, Rhw)
                End Get
                Set(ByVal value As Vector4)
                    X = value.X : Y = value.Y : Z = value.Z : Rhw = value.W
                End Set
            End Property
        End Structure

        ''' <summary>Position, normal and colour of any vertex above (colour 0 = none).</summary>
        Friend Shared Sub Parts(ByVal v As Object, ByRef p As Vector3, ByRef n As Vector3, ByRef c As Integer)
            If TypeOf v Is PositionNormalColored Then
                Dim t As PositionNormalColored = v : p = t.Position : n = t.Normal : c = t.Color
            ElseIf TypeOf v Is PositionNormal Then
                Dim t As PositionNormal = v : p = t.Position : n = t.Normal
            ElseIf TypeOf v Is PositionColored Then
                Dim t As PositionColored = v : p = t.Position : c = t.Color
            ElseIf TypeOf v Is TransformedColored Then
                Dim t As TransformedColored = v : p = New Vector3(t.X, t.Y, t.Z) : c = t.Color
            End If
        End Sub

        Friend Shared Function Make(ByVal t As Type, ByVal p As Vector3, ByVal n As Vector3, ByVal c As Integer) As Object
            If t Is GetType(PositionNormalColored) Then
                Return New PositionNormalColored With {.Position = p, .Normal = n, .Color = c}
            ElseIf t Is GetType(PositionNormal) Then
                Return New PositionNormal With {.Position = p, .Normal = n}
            ElseIf t Is GetType(PositionColored) Then
                Return New PositionColored With {.Position = p, .Color = c}
            End If
            Return New TransformedColored With {.X = p.X, .Y = p.Y, .Z = p.Z, .Color = c}
        End Function

        ''' <summary>Returns v as type t; vertices change layout, other values pass unchanged.</summary>
        Friend Shared Function ConvertTo(ByVal v As Object, ByVal t As Type) As Object
            If v Is Nothing OrElse v.GetType() Is t OrElse t.DeclaringType IsNot GetType(CustomVertex) Then Return v
            Dim p, n As Vector3, c As Integer
            Parts(v, p, n, c)
            Return Make(t, p, n, c)
        End Function
    End Class

    ''' <summary>Base of the stand-in buffers: an element array that streams read and write.</summary>
    Public MustInherit Class Resource
        Friend Data As Array

        Public Sub Dispose()
            Data = Nothing
        End Sub

        Friend Sub Store(ByVal values As Array, ByVal offset As Integer)
            If Data Is Nothing OrElse Data.Length < offset + values.Length Then
                Dim grown As Array = Array.CreateInstance(If(Data Is Nothing, values.GetType().GetElementType(), Data.GetType().GetElementType()), offset + values.Length)
                If Data IsNot Nothing Then Array.Copy(Data, grown, Data.Length)
                Data = grown
            End If
            Dim t As Type = Data.GetType().GetElementType()
            For i As Integer = 0 To values.Length - 1
                Data.SetValue(CustomVertex.ConvertTo(values.GetValue(i), t), offset + i)
            Next
        End Sub

        ''' <summary>
        ''' Offset, size and flags are ignored in this stub, and the stream covers the whole element
        ''' array; Direct3D locks only the requested range.
        ''' </summary>
        Public Function Lock(ByVal offsetToLock As Integer, ByVal sizeToLock As Integer, ByVal flags As LockFlags) As GraphicsStream
            Return New GraphicsStream(Me)
        End Function

        Public Sub Unlock()
        End Sub

        ''' <summary>
        ''' In this stub, each value is converted to the buffer's vertex type and the array grows to
        ''' fit, whereas Direct3D copies raw bytes into a buffer whose size was fixed when it was
        ''' created.
        ''' </summary>
        Public Sub SetData(ByVal data As Object, ByVal lockAtOffset As Integer, ByVal flags As LockFlags)
            Store(CType(data, Array), lockAtOffset)
        End Sub
    End Class

    Public Class VertexBuffer
        Inherits Resource
        Public Sub New(ByVal typeVertexType As Type, ByVal numVerts As Integer, ByVal device As Device, ByVal usage As Usage, ByVal vertexFormat As VertexFormats, ByVal pool As Pool)
            Data = Array.CreateInstance(typeVertexType, numVerts)
        End Sub
    End Class

    Public Class IndexBuffer
        Inherits Resource
        Public Sub New(ByVal typeIndexType As Type, ByVal numberIndices As Integer, ByVal device As Device, ByVal usage As Usage, ByVal pool As Pool)
            Data = Array.CreateInstance(typeIndexType, numberIndices)
        End Sub
    End Class

    Public Class MeshOptions
        Public Value As MeshFlags
    End Class

    Public Class Mesh
        Implements IDisposable
        Private ReadOnly mDevice As Device
        Private ReadOnly mFaces As Integer
        Private ReadOnly mFormat As VertexFormats
        Private ReadOnly mOptions As New MeshOptions
        Private ReadOnly mVB As VertexBuffer
        Private ReadOnly mIB As IndexBuffer
        Private mText As String

        Public Sub New(ByVal numFaces As Integer, ByVal numVertices As Integer, ByVal options As MeshFlags, ByVal vertexFormat As VertexFormats, ByVal device As Device)
            mDevice = device : mFaces = numFaces : mFormat = vertexFormat : mOptions.Value = options
            Dim t As Type = GetType(CustomVertex.PositionNormal)
            If (vertexFormat And VertexFormats.Diffuse) <> 0 Then
                t = If((vertexFormat And VertexFormats.Normal) <> 0, GetType(CustomVertex.PositionNormalColored), GetType(CustomVertex.PositionColored))
            End If
            mVB = New VertexBuffer(t, numVertices, device, Usage.None, vertexFormat, Pool.Default)
            mIB = New IndexBuffer(GetType(Short), numFaces * 3, device, Usage.None, Pool.Default)
        End Sub

        Public ReadOnly Property VertexBuffer() As VertexBuffer
            Get
                Return mVB
            End Get
        End Property
        Public ReadOnly Property IndexBuffer() As IndexBuffer
            Get
                Return mIB
            End Get
        End Property
        Public ReadOnly Property NumberVertices() As Integer
            Get
                Return mVB.Data.Length
            End Get
        End Property
        Public ReadOnly Property NumberFaces() As Integer
            Get
                Return mFaces
            End Get
        End Property
        Public ReadOnly Property VertexFormat() As VertexFormats
            Get
                Return mFormat
            End Get
        End Property
        Public ReadOnly Property Options() As MeshOptions
            Get
                Return mOptions
            End Get
        End Property

        Public Function LockVertexBuffer(ByVal flags As LockFlags) As GraphicsStream
            Return mVB.Lock(0, 0, flags)
        End Function
        Public Sub UnlockVertexBuffer()
        End Sub
        ''' <summary>
        ''' Releases nothing in this stub, unlike Direct3D, which frees the mesh and its buffers.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Private Function Corner(ByVal face As Integer, ByVal k As Integer) As Vector3
            Dim p, n As Vector3, c As Integer
            CustomVertex.Parts(mVB.Data.GetValue(CInt(mIB.Data.GetValue(face * 3 + k))), p, n, c)
            Return p
        End Function

        ''' <summary>Vertex normals as the average of the normals of the faces around each vertex.</summary>
        Public Sub ComputeNormals()
            Dim sum(mVB.Data.Length - 1) As Vector3
            For f As Integer = 0 To mFaces - 1
                Dim fn As Vector3 = Vector3.Cross(Corner(f, 1) - Corner(f, 0), Corner(f, 2) - Corner(f, 0))
                For k As Integer = 0 To 2
                    Dim i As Integer = CInt(mIB.Data.GetValue(f * 3 + k))
                    sum(i) = sum(i) + fn
                Next
            Next
            For i As Integer = 0 To sum.Length - 1
                Dim p, n As Vector3, c As Integer
                CustomVertex.Parts(mVB.Data.GetValue(i), p, n, c)
                mVB.Data.SetValue(CustomVertex.Make(mVB.Data.GetType().GetElementType(), p, Vector3.Normalize(sum(i)), c), i)
            Next
        End Sub

        Public Function Clone(ByVal options As MeshFlags, ByVal vertexFormat As VertexFormats, ByVal device As Device) As Mesh
            Dim m As New Mesh(mFaces, NumberVertices, options, vertexFormat, device)
            m.mVB.Store(mVB.Data, 0)
            m.mIB.Store(mIB.Data, 0)
            m.mText = mText
            Return m
        End Function

        ''' <summary>
        ''' attributeID is ignored and every face is drawn, whereas Direct3D draws only the faces of
        ''' that attribute group.
        ''' </summary>
        Public Sub DrawSubset(ByVal attributeID As Integer)
            If mText IsNot Nothing Then mDevice.AddText3D(mText)
            mDevice.AddIndexed(mVB.Data, mIB.Data, mFaces)
        End Sub

        ''' <summary>Nearest face hit by the ray (Moller-Trumbore); Dist is in units of rayDirection.</summary>
        Public Function Intersect(ByVal rayPos As Vector3, ByVal rayDirection As Vector3, ByRef closestHit As IntersectInformation) As Boolean
            Dim hits() As IntersectInformation = Nothing
            If Not Intersect(rayPos, rayDirection, hits) Then Return False
            closestHit = hits(0)
            Return True
        End Function

        ''' <summary>Every face hit, nearest first.</summary>
        Public Function Intersect(ByVal rayPos As Vector3, ByVal rayDirection As Vector3, ByRef allHits() As IntersectInformation) As Boolean
            Dim found As New List(Of IntersectInformation)
            For f As Integer = 0 To mFaces - 1
                Dim v0 As Vector3 = Corner(f, 0)
                Dim e1 As Vector3 = Corner(f, 1) - v0, e2 As Vector3 = Corner(f, 2) - v0
                Dim p As Vector3 = Vector3.Cross(rayDirection, e2)
                Dim det As Single = Vector3.Dot(e1, p)
                If Math.Abs(det) < 0.0000001 Then Continue For
                Dim s As Vector3 = rayPos - v0
                Dim u As Single = Vector3.Dot(s, p) / det
                Dim q As Vector3 = Vector3.Cross(s, e1)
                Dim v As Single = Vector3.Dot(rayDirection, q) / det
                Dim t As Single = Vector3.Dot(e2, q) / det
                If u >= 0 AndAlso v >= 0 AndAlso u + v <= 1 AndAlso t >= 0 Then
                    found.Add(New IntersectInformation With {.Dist = t, .U = u, .V = v, .FaceIndex = f})
                End If
            Next
            found.Sort(Function(a, b) a.Dist.CompareTo(b.Dist))
            allHits = found.ToArray()
            Return found.Count > 0
        End Function

        Private Shared Function Build(ByVal device As Device, ByVal verts As List(Of CustomVertex.PositionNormal), ByVal idx As List(Of Short)) As Mesh
            Dim m As New Mesh(idx.Count \ 3, verts.Count, MeshFlags.Managed, VertexFormats.PositionNormal, device)
            m.mVB.Store(verts.ToArray(), 0)
            m.mIB.Store(idx.ToArray(), 0)
            Return m
        End Function

        ''' <summary>Sphere about the origin: poles on Z, stacks - 1 rings of slices vertices.</summary>
        Public Shared Function Sphere(ByVal device As Device, ByVal radius As Single, ByVal slices As Integer, ByVal stacks As Integer) As Mesh
            Dim verts As New List(Of CustomVertex.PositionNormal), idx As New List(Of Short)
            For k As Integer = 0 To stacks
                For j As Integer = 0 To slices - 1
                    Dim th As Double = Math.PI * k / stacks, ph As Double = 2 * Math.PI * j / slices
                    Dim n As New Vector3(Math.Sin(th) * Math.Cos(ph), Math.Sin(th) * Math.Sin(ph), Math.Cos(th))
                    verts.Add(New CustomVertex.PositionNormal With {.Position = radius * n, .Normal = n})
                    If k > 0 Then
                        Dim a As Integer = (k - 1) * slices + j, b As Integer = (k - 1) * slices + (j + 1) Mod slices
                        idx.AddRange(New Short() {a, a + slices, b, b, a + slices, b + slices})
                    End If
                Next
            Next
            Return Build(device, verts, idx)
        End Function

        ''' <summary>Box centred on the origin, four vertices and two faces per side.</summary>
        Public Shared Function Box(ByVal device As Device, ByVal width As Single, ByVal height As Single, ByVal depth As Single) As Mesh
            Dim verts As New List(Of CustomVertex.PositionNormal), idx As New List(Of Short)
            Dim h() As Single = {width / 2, height / 2, depth / 2}
            Dim uv(,) As Integer = {{-1, -1}, {1, -1}, {1, 1}, {-1, 1}}
            For a As Integer = 0 To 2
                For s As Integer = -1 To 1 Step 2
                    Dim n(2) As Single, b As Integer = (a + 1) Mod 3, c As Integer = (a + 2) Mod 3
                    n(a) = s
                    For k As Integer = 0 To 3
                        Dim p(2) As Single
                        p(a) = s * h(a) : p(b) = uv(k, 0) * h(b) : p(c) = uv(k, 1) * h(c)
                        verts.Add(New CustomVertex.PositionNormal With {.Position = New Vector3(p(0), p(1), p(2)), .Normal = New Vector3(n(0), n(1), n(2))})
                    Next
                    Dim o As Integer = verts.Count - 4
                    idx.AddRange(New Short() {o, o + 1, o + 2, o, o + 2, o + 3})
                Next
            Next
            Return Build(device, verts, idx)
        End Function

        ''' <summary>No glyph outlines here: the mesh is empty and draws its text flat at its origin.</summary>
        Public Shared Function TextFromFont(ByVal device As Device, ByVal font As System.Drawing.Font, ByVal text As String, ByVal deviation As Single, ByVal extrusion As Single) As Mesh
            Dim m As New Mesh(0, 0, MeshFlags.Managed, VertexFormats.PositionNormal, device)
            m.mText = text
            Return m
        End Function
    End Class

    Public Class Font
        Private ReadOnly mDevice As Device
        Private ReadOnly mFont As System.Drawing.Font

        Public Sub New(ByVal device As Device, ByVal font As System.Drawing.Font)
            mDevice = device : mFont = font
        End Sub

        Public Function MeasureString(ByVal sprite As Sprite, ByVal text As String, ByVal format As DrawTextFormat, ByVal color As Color) As Rectangle
            Return New Rectangle(Point.Empty, TextRenderer.MeasureText(text, mFont))
        End Function

        ''' <summary>
        ''' sprite and format are ignored: the text is drawn unclipped at the top-left corner of
        ''' rect, where Direct3D applies the format flags inside rect.
        ''' </summary>
        Public Function DrawText(ByVal sprite As Sprite, ByVal text As String, ByVal rect As Rectangle, ByVal format As DrawTextFormat, ByVal color As Color) As Integer
            mDevice.AddText(text, mFont, New PointF(rect.X, rect.Y), color, -1)
            Return MeasureString(sprite, text, format, color).Height
        End Function
    End Class

    Public Class PresentParameters
        Public BackBufferWidth, BackBufferHeight As Integer
        Public BackBufferFormat As Format
        Public AutoDepthStencilFormat As DepthFormat
        Public EnableAutoDepthStencil As Boolean
        Public Windowed As Boolean
        Public SwapEffect As SwapEffect
    End Class

    Public Class DeviceCaps
        Public SupportsHardwareTransformAndLight As Boolean = True
    End Class
    Public Class Caps
        Public DeviceCaps As New DeviceCaps
    End Class
    Public Class DisplayMode
        Public Width, Height As Integer
    End Class
    Public Class AdapterInformation
        Public Function SupportedDisplayModes(ByVal adapterFormat As Format) As DisplayMode()
            Dim b As Rectangle = Screen.PrimaryScreen.Bounds
            Return New DisplayMode() {New DisplayMode With {.Width = b.Width, .Height = b.Height}}
        End Function
    End Class

    Public Class Manager
        Public Shared Function CheckDepthStencilMatch(ByVal adapter As Integer, ByVal deviceType As DeviceType, ByVal adapterFormat As Format, ByVal renderTargetFormat As Format, ByVal depthStencilFormat As DepthFormat) As Boolean
            Return True
        End Function
        Public Shared Function GetDeviceCaps(ByVal adapter As Integer, ByVal deviceType As DeviceType) As Caps
            Return New Caps
        End Function
        Public Shared ReadOnly Property Adapters() As AdapterInformation()
            Get
                Return New AdapterInformation() {New AdapterInformation}
            End Get
        End Property
    End Class

    Public Class Transforms
        Public World As Matrix = Matrix.Identity
        Public View As Matrix = Matrix.Identity
        Public Projection As Matrix = Matrix.Identity
    End Class

    Public Class RenderStates
        Public Ambient As Color
        Public AlphaBlendEnable, AlphaTestEnable, ZBufferEnable, AntiAliasedLineEnable As Boolean
        Public Lighting As Boolean = True
        Public SourceBlend, DestinationBlend As Blend
        Public DiffuseMaterialSource As ColorSource
        Public FillMode As FillMode = FillMode.Solid
    End Class

    Public Class Light
        Public Type As LightType
        Public Position, Direction As Vector3
        Public InnerConeAngle, OuterConeAngle, Range, Attenuation0 As Single
        Public Enabled As Boolean
        ''' <summary>
        ''' Update does nothing, and no drawing reads Lights, RenderState.Lighting or Ambient, so
        ''' shapes keep flat vertex or material colours, unlike lit Direct3D rendering.
        ''' </summary>
        Public Sub Update()
        End Sub
    End Class

    Public Class LightsCollection
        Private ReadOnly mLights As New Dictionary(Of Integer, Light)
        Default Public ReadOnly Property Item(ByVal index As Integer) As Light
            Get
                If Not mLights.ContainsKey(index) Then mLights(index) = New Light
                Return mLights(index)
            End Get
        End Property
    End Class

    Public Class Device
        Public ReadOnly Transform As New Transforms
        Public ReadOnly RenderState As New RenderStates
        Public ReadOnly Lights As New LightsCollection
        Public Material As Material
        Public VertexFormat As VertexFormats

        Private ReadOnly mTarget As Control
        Private mStream As VertexBuffer
        Private mBack As Color = Color.Black
        Private ReadOnly mItems As New List(Of Shape)
        Private ReadOnly mLabelFont As New System.Drawing.Font(FontFamily.GenericSansSerif, 8)

        ''' <summary>One thing to paint: a polygon, a polyline or a text, at a depth from 0 (near) to 1.</summary>
        Private Class Shape
            Public Depth As Single
            Public Points() As PointF
            Public Closed As Boolean
            Public Color As Color
            Public Text As String
            Public Font As System.Drawing.Font
        End Class

        Public Sub New(ByVal adapter As Integer, ByVal deviceType As DeviceType, ByVal renderWindow As Control, ByVal behaviorFlags As CreateFlags, ByVal presentationParameters() As PresentParameters)
            mTarget = renderWindow
        End Sub

        ''' <summary>
        ''' Read-only in this stub and always the whole client area of the target, at least 1 x 1;
        ''' Direct3D lets the viewport be set.
        ''' </summary>
        Public ReadOnly Property Viewport() As Viewport
            Get
                Return New Viewport With {.Width = Math.Max(1, mTarget.ClientSize.Width), .Height = Math.Max(1, mTarget.ClientSize.Height), .MaxZ = 1}
            End Get
        End Property

        Public Sub Reset(ByVal presentationParameters() As PresentParameters)
        End Sub
        ''' <summary>
        ''' Returns without checking anything, where Direct3D throws when the device is lost or must
        ''' be reset.
        ''' </summary>
        Public Sub TestCooperativeLevel()
        End Sub
        Public Sub BeginScene()
        End Sub
        Public Sub EndScene()
        End Sub
        ''' <summary>
        ''' flags, zdepth and stencil are ignored: every call drops all queued shapes and sets the
        ''' background colour.
        ''' </summary>
        Public Sub Clear(ByVal flags As ClearFlags, ByVal color As Color, ByVal zdepth As Single, ByVal stencil As Integer)
            mBack = color
            mItems.Clear()
        End Sub

        Public Sub SetStreamSource(ByVal streamNumber As Integer, ByVal streamData As VertexBuffer, ByVal offsetInBytes As Integer)
            mStream = streamData
        End Sub

        Public Sub DrawPrimitives(ByVal primitiveType As PrimitiveType, ByVal startVertex As Integer, ByVal primitiveCount As Integer)
            AddPrimitives(primitiveType, mStream.Data, startVertex, primitiveCount)
        End Sub

        Public Sub DrawUserPrimitives(ByVal primitiveType As PrimitiveType, ByVal primitiveCount As Integer, ByVal vertexStreamZeroData As Object)
            AddPrimitives(primitiveType, CType(vertexStreamZeroData, Array), 0, primitiveCount)
        End Sub

        ''' <summary>Screen position and depth of a vertex, and its colour (the material's when it has none).</summary>
        Private Function ToScreen(ByVal v As Object, ByRef c As Color) As Vector3
            Dim p, n As Vector3, argb As Integer
            CustomVertex.Parts(v, p, n, argb)
            ' A vertex colour of 0, which in Direct3D is transparent black, takes the material's
            ' diffuse colour in this stub.
            c = If(argb = 0, Material.Diffuse, Color.FromArgb(argb))
            If TypeOf v Is CustomVertex.TransformedColored Then Return p
            Return Vector3.Project(p, Viewport, Transform.Projection, Transform.View, Transform.World)
        End Function

        Private Sub AddShape(ByVal corners() As Object, ByVal closed As Boolean)
            Dim pts(corners.Length - 1) As PointF, r, g, b, depth As Single
            For i As Integer = 0 To corners.Length - 1
                Dim c As Color
                Dim s As Vector3 = ToScreen(corners(i), c)
                ' A shape with any corner outside the 0..1 depth range or far off screen is
                ' dropped whole, where Direct3D clips it at the boundary.
                If Single.IsNaN(s.Z) OrElse s.Z < 0 OrElse s.Z > 1 OrElse Math.Abs(s.X) > 100000 OrElse Math.Abs(s.Y) > 100000 Then Exit Sub
                pts(i) = New PointF(s.X, s.Y)
                depth += s.Z / corners.Length
                r += c.R / corners.Length : g += c.G / corners.Length : b += c.B / corners.Length
            Next
            ' Only the material's alpha is used, and only with AlphaBlendEnable; SourceBlend and
            ' DestinationBlend are ignored, and the fill is the plain mean of the corner colours
            ' rather than interpolated across the shape.
            Dim alpha As Integer = If(RenderState.AlphaBlendEnable, Material.Diffuse.A, 255)
            mItems.Add(New Shape With {.Depth = depth, .Points = pts, .Closed = closed AndAlso RenderState.FillMode <> FillMode.WireFrame, .Color = Color.FromArgb(alpha, CInt(r), CInt(g), CInt(b))})
        End Sub

        Private Sub AddPrimitives(ByVal type As PrimitiveType, ByVal verts As Array, ByVal start As Integer, ByVal count As Integer)
            For i As Integer = 0 To count - 1
                Select Case type
                    Case PrimitiveType.LineList
                        AddShape(New Object() {verts.GetValue(start + 2 * i), verts.GetValue(start + 2 * i + 1)}, False)
                    Case PrimitiveType.LineStrip
                        AddShape(New Object() {verts.GetValue(start + i), verts.GetValue(start + i + 1)}, False)
                    Case PrimitiveType.TriangleList
                        AddShape(New Object() {verts.GetValue(start + 3 * i), verts.GetValue(start + 3 * i + 1), verts.GetValue(start + 3 * i + 2)}, True)
                    Case PrimitiveType.TriangleStrip
                        AddShape(New Object() {verts.GetValue(start + i), verts.GetValue(start + i + 1), verts.GetValue(start + i + 2)}, True)
                End Select
            Next
        End Sub

        Friend Sub AddIndexed(ByVal verts As Array, ByVal indices As Array, ByVal faces As Integer)
            For f As Integer = 0 To faces - 1
                AddShape(New Object() {verts.GetValue(CInt(indices.GetValue(3 * f))), verts.GetValue(CInt(indices.GetValue(3 * f + 1))), verts.GetValue(CInt(indices.GetValue(3 * f + 2)))}, True)
            Next
        End Sub

        Friend Sub AddText3D(ByVal text As String)
            Dim s As Vector3 = Vector3.Project(New Vector3(0, 0, 0), Viewport, Transform.Projection, Transform.View, Transform.World)
            If s.Z >= 0 AndAlso s.Z <= 1 Then AddText(text, mLabelFont, New PointF(s.X, s.Y), Material.Diffuse, s.Z)
        End Sub

        Friend Sub AddText(ByVal text As String, ByVal font As System.Drawing.Font, ByVal at As PointF, ByVal color As Color, ByVal depth As Single)
            mItems.Add(New Shape With {.Depth = depth, .Points = New PointF() {at}, .Color = If(color.A = 0, Color.White, color), .Text = text, .Font = font})
        End Sub

        ''' <summary>Paints the frame, far shapes first, and shows it on the target control.</summary>
        Public Sub Present()
            Dim vp As Viewport = Viewport
            Using bmp As New Bitmap(vp.Width, vp.Height), g As Graphics = Graphics.FromImage(bmp)
                g.Clear(mBack)
                g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                ' Sorting whole shapes by mean depth replaces the z-buffer, so intersecting
                ' triangles can paint in the wrong order, unlike Direct3D's per-pixel depth test.
                mItems.Sort(Function(a, b) b.Depth.CompareTo(a.Depth))
                For Each s As Shape In mItems
                    Using br As New SolidBrush(s.Color), pen As New Pen(s.Color)
                        If s.Text IsNot Nothing Then
                            g.DrawString(s.Text, s.Font, br, s.Points(0))
                        ElseIf s.Closed Then
                            g.FillPolygon(br, s.Points)
                        Else
                            g.DrawLines(pen, If(s.Points.Length = 3, New PointF() {s.Points(0), s.Points(1), s.Points(2), s.Points(0)}, s.Points))
                        End If
                    End Using
                Next
                ' Errors while painting on the control are swallowed, where Direct3D's Present
                ' throws, for example on a lost device.
                Try
                    Using cg As Graphics = mTarget.CreateGraphics()
                        cg.DrawImageUnscaled(bmp, 0, 0)
                    End Using
                Catch ex As Exception
                End Try
            End Using
        End Sub
    End Class

End Namespace
