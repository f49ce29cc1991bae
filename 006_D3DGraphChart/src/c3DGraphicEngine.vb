' Keeps a Direct3D scene of named objects: geometries, 2D and 3D text, line strips, rays, 3D line
' lists and interactive spheres. Each kind sits in its own slot array with a matching count. The
' Add methods reserve a slot through the matching GetFree function, fill it, and copy vertex data
' into device meshes or vertex buffers. The Remove methods only flag a slot as Deleted so it can
' be reused, and the Find functions look names up case-insensitively among live slots. Device
' creation, reset and recovery all go through the PresentParameters kept in d3dPP. IsOnObject
' casts a ray from a screen point through the visible meshes to pick the nearest movable
' interactive sphere, and further helpers project and unproject points and read face normals back
' out of mesh buffers.
Option Explicit On 
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX.Direct3DX
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Text
Partial Public Class c3DGraphicEngine

    Const EPSLON As Double = 0.01

    '3D Engine Root
    Private D3DRoot As Manager
    ''' <summary>
    ''' The device on which every mesh, vertex buffer and font here is created. It is public so
    ''' other code can draw with it, and most methods dereference it, so they need initializeDevice
    ''' to have run first.
    ''' </summary>
    Public D3DDev As Device
    Private D3DHelp As D3DX

    'D3D Device Parameter
    Public d3dPP As PresentParameters

    'Geometry
    Private _Geo() As cGeometry
    ''' <summary>
    ''' _GeoNum counts the slots in _Geo, deleted ones included, and the Find and GetFree loops run
    ''' from 0 to _GeoNum - 1. The array length matches the count except after ClearGeometries,
    ''' which leaves one empty element with a count of 0. Every array/count pair below keeps the
    ''' same rule.
    ''' </summary>
    Private _GeoNum As Integer

    'Text2D
    Private _2DText() As cText2D
    Private _2DTextNum As Integer

    'Text3D
    Private _3DText() As cText3D
    Private _3DTextNum As Integer

    'Line
    Private _Line() As cLine
    Private _LineNum As Integer

    'Ray
    Private _Ray() As cRay
    Private _RayNum As Integer

    'Line 3D
    Private _3DLine() As c3DLine
    Private _3DLineNum As Integer

    'Sphere
    Private _Sphere() As cSphere
    Private _SphereNum As Integer

    'Interactive Sphere
    Private _InteractiveSphere() As cInteractiveSphere
    Private _InteractiveSphereNum As Integer
    
    'Light
    Private _LightON As Boolean
    ''' <summary>
    ''' SetupLights copies _LightPos and _LightDir into light 0 of the device.
    ''' </summary>
    Private _LightPos As Vector3
    Private _LightDir As Vector3
    Private _LightType As LightType
    Private _LightDiffuseColor As System.Drawing.Color

    'Eye Point
    Private _EyePosition As Vector3

    'Camera Status
    Private _Upvector As Vector3
    ''' <summary>
    ''' The world point whose three unit axes DrawCoordinationSymbol projects to orient the corner
    ''' axis symbol.
    ''' </summary>
    Private _ScreenCenterVector As Vector3

    'View Port Status
    Private _FOV As Double
    ''' <summary>
    ''' Rewritten by ResetD3DEngine as client width over height.
    ''' </summary>
    Private _AspectRatio As Single
    Private _ZnearPlane As Single
    Private _ZfarPlane As Single

    'Light Model
    Private _AmbientColor As System.Drawing.Color

    ''' <summary>
    ''' SetupMaterial combines these four colours into one material; only their RGB parts are used,
    ''' because alpha is fixed there.
    ''' </summary>
    Private _MaterialDiffuseColor As System.Drawing.Color
    Private _MaterialAmbientColor As System.Drawing.Color
    Private _MaterialSpecularColor As System.Drawing.Color
    Private _MaterialEmissiveColor As System.Drawing.Color

    Private _ObjNum As Integer

    ''' <summary>
    ''' Set True only by a successful initializeDevice and cleared by any failed reset or
    ''' initialisation. The Initialized property and the wireframe setter read it.
    ''' </summary>
    Private bInitOkay As Boolean

    'Rendering Mode
    Private bRenderWireframe As Boolean
    Private bRenderTextures As Boolean

    'Engine Status
    Private bBackFaceCulling As Boolean

    Private _BackColor As System.Drawing.Color
    Private _AlphaBlend As Boolean
    Private _ShowIndicator As Boolean

    Private bWindowed As Boolean


    ''' <summary>
    ''' Cleared after a successful device creation, reset or recovery, and set when ResetD3DEngine
    ''' or initializeDevice fails.
    ''' </summary>
    Public bDeviceLost As Boolean

    Private fontFamily As FontFamily
    ''' <summary>
    ''' font3D is the device font used for all 2D text and the axis labels. font2D is a GDI font
    ''' that each AddNew3DText call replaces, and it is used only to build text meshes.
    ''' </summary>
    Private font3D As Direct3D.Font
    Private font2D As System.Drawing.Font


    Public Property EyePosition() As Vector3
        Get
            Return _EyePosition
        End Get
        Set(ByVal Value As Vector3)
            _EyePosition = Value
        End Set
    End Property

    Public Property ShowIndicator() As Boolean
        Get
            Return _ShowIndicator
        End Get
        Set(ByVal Value As Boolean)
            _ShowIndicator = Value
        End Set
    End Property

    Public Property Upvector() As Vector3
        Get
            Return _Upvector
        End Get
        Set(ByVal Value As Vector3)
            _Upvector = Value
        End Set
    End Property

    Public Property ScreenCenterVector() As Vector3
        Get
            Return _ScreenCenterVector
        End Get
        Set(ByVal Value As Vector3)
            _ScreenCenterVector = Value
        End Set
    End Property

    ''' <summary>
    ''' Read straight from the device, so it reflects the size after the latest reset and needs
    ''' D3DDev to exist.
    ''' </summary>
    Public ReadOnly Property Viewport() As Viewport
        Get
            Return D3DDev.Viewport
        End Get
    End Property

    Public Property FOV() As Double
        Get
            Return _FOV
        End Get
        Set(ByVal Value As Double)
            _FOV = Value
        End Set
    End Property

    Public Property ViewAspectRatio() As Single      'ex:(4 / 3)
        Get
            Return _AspectRatio
        End Get
        Set(ByVal Value As Single)
            _AspectRatio = Value
        End Set
    End Property

    Public Property ViewZNearPlane() As Single      'ex:(1)
        Get
            Return _ZnearPlane
        End Get
        Set(ByVal Value As Single)
            _ZnearPlane = Value
        End Set
    End Property

    Public Property ViewZFarPlane() As Single       'ex:(1000)
        Get
            Return _ZfarPlane
        End Get
        Set(ByVal Value As Single)
            _ZfarPlane = Value
        End Set
    End Property


    Public Property LightingON() As Boolean
        Get
            Return _LightON
        End Get
        Set(ByVal Value As Boolean)
            _LightON = Value
        End Set
    End Property

    Public Property LightPos() As Vector3
        Get
            Return _LightPos
        End Get
        Set(ByVal Value As Vector3)
            _LightPos = Value
        End Set
    End Property

    Public Property LightDir() As Vector3
        Get
            Return _LightDir
        End Get
        Set(ByVal Value As Vector3)
            _LightDir = Value
        End Set
    End Property


    Public Property LightType() As LightType
        Get
            Return _LightType
        End Get
        Set(ByVal Value As LightType)
            _LightType = Value
        End Set
    End Property

    Public Property LightDiffuseColor() As System.Drawing.Color
        Get
            Return _LightDiffuseColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _LightDiffuseColor = Value
        End Set
    End Property

    Public Property AmbientColor() As System.Drawing.Color
        Get
            Return _AmbientColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _AmbientColor = Value
        End Set

    End Property

    Public ReadOnly Property Initialized() As Boolean
        Get
            Return bInitOkay
        End Get
    End Property


    Public Property BackColor() As System.Drawing.Color
        Get
            Return _BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _BackColor = Value
        End Set
    End Property

    Public Property MaterialDiffuseColor() As System.Drawing.Color
        Get
            Return _MaterialDiffuseColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _MaterialDiffuseColor = Value
        End Set
    End Property

    Public Property MaterialAmbientColor() As System.Drawing.Color
        Get
            Return _MaterialAmbientColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _MaterialAmbientColor = Value
        End Set
    End Property

    Public Property MaterialSpecularColor() As System.Drawing.Color
        Get
            Return _MaterialSpecularColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _MaterialSpecularColor = Value
        End Set
    End Property

    Public Property MaterialEmissiveColor() As System.Drawing.Color
        Get
            Return _MaterialEmissiveColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _MaterialEmissiveColor = Value
        End Set
    End Property

    Public Property AlphablendON() As Boolean
        Get
            Return _AlphaBlend
        End Get
        Set(ByVal Value As Boolean)
            _AlphaBlend = Value
        End Set
    End Property

    ''' <summary>
    ''' Programs light 0 from the stored position and direction. The type is always Point here
    ''' whatever LightType holds. Direct3D ignores direction and cone angles for point lights, so
    ''' only position, range and attenuation take effect.
    ''' </summary>
    Private Sub SetupLights()

        'Point light
        D3DDev.Lights(0).Type = LightType.Point   '// make the light type 'point'
        D3DDev.Lights(0).Position = _LightPos     ' // set the light's position 
        D3DDev.Lights(0).Direction = _LightDir
        D3DDev.Lights(0).InnerConeAngle = 0
        D3DDev.Lights(0).OuterConeAngle = CSng(Math.PI / 4)
        D3DDev.Lights(0).Range = 1000                    '// a range of 1000
        ' With only the constant term set, Direct3D divides the intensity by 0.3 at every distance
        ' inside the 1000-unit range. The light is therefore about 3.3 times as bright and does
        ' not fade with distance.
        D3DDev.Lights(0).Attenuation0 = 0.3              '// no diminishing of brightness as distance from light src increases


        ' Commit light changes to the hardware device
        D3DDev.Lights(0).Update()
        ' Finally, turn on the light
        D3DDev.Lights(0).Enabled = True

        ' Global ambient light, applied to every lit vertex together with the material's ambient
        ' colour.
        D3DDev.RenderState.Ambient = _AmbientColor
       
    End Sub

    ''' <summary>
    ''' Builds one material from the four stored colours and sets it, along with the blend states,
    ''' on the device. Each colour keeps its RGB, and alpha becomes 127 when AlphablendON is set.
    ''' For example, a diffuse colour of (200,100,50) becomes ARGB (127,200,100,50) with blending.
    ''' The device keeps this material for everything drawn afterwards, until another material is
    ''' set, as Draw3DText does.
    ''' </summary>
    Private Sub SetupMaterial()
        Dim ColorTmp As Color
        Dim d3dMtrl As New Material()
        If _AlphaBlend = True Then
            ColorTmp = Color.FromArgb(127, _MaterialDiffuseColor.R, _MaterialDiffuseColor.G, _MaterialDiffuseColor.B)
        Else
            ' FromArgb with three components gives alpha 255, so without blending every material
            ' colour is fully opaque.
            ColorTmp = Color.FromArgb(_MaterialDiffuseColor.R, _MaterialDiffuseColor.G, _MaterialDiffuseColor.B)
        End If
        d3dMtrl.Diffuse = ColorTmp

        If _AlphaBlend = True Then
            ColorTmp = Color.FromArgb(127, _MaterialAmbientColor.R, _MaterialAmbientColor.G, _MaterialAmbientColor.B)
        Else
            ColorTmp = Color.FromArgb(_MaterialAmbientColor.R, _MaterialAmbientColor.G, _MaterialAmbientColor.B)
        End If
        d3dMtrl.Ambient = ColorTmp

        If _AlphaBlend = True Then
            ColorTmp = Color.FromArgb(127, _MaterialSpecularColor.R, _MaterialSpecularColor.G, _MaterialSpecularColor.B)
        Else
            ColorTmp = Color.FromArgb(_MaterialSpecularColor.R, _MaterialSpecularColor.G, _MaterialSpecularColor.B)
        End If
        d3dMtrl.Specular = ColorTmp

        If _AlphaBlend = True Then
            ColorTmp = Color.FromArgb(127, _MaterialEmissiveColor.R, _MaterialEmissiveColor.G, _MaterialEmissiveColor.B)
        Else
            ColorTmp = Color.FromArgb(_MaterialEmissiveColor.R, _MaterialEmissiveColor.G, _MaterialEmissiveColor.B)
        End If
        d3dMtrl.Emissive = ColorTmp

        D3DDev.Material = d3dMtrl

        ' Blending follows the flag; the blend factors below are set only when it is on.
        D3DDev.RenderState.AlphaBlendEnable = _AlphaBlend

        If _AlphaBlend Then
            ' The result is src * srcAlpha + dest * (1 - srcAlpha). With alpha 127 the old pixel
            ' keeps a weight of 128/255, about 0.5.
            D3DDev.RenderState.SourceBlend = Blend.SourceAlpha
            D3DDev.RenderState.DestinationBlend = Blend.InvSourceAlpha
            ' Makes lighting take the diffuse colour, and so its alpha of 127, from the material
            ' rather than from vertex colours.
            D3DDev.RenderState.DiffuseMaterialSource = ColorSource.Material
            D3DDev.RenderState.AlphaTestEnable = True
        End If

    End Sub


    '--------------------------------------------------------------------------------
    ' Geometry Manipulate
    '--------------------------------------------------------------------------------
    Public Sub AddNewGeometry(ByVal geoName As String, ByVal PrimType As PrimitiveType, ByVal PrimNum As Integer, ByVal verts() As CustomVertex.PositionNormalColored, ByVal Vertsformat As VertexFormats)
        ' Stores a vertex array as a named geometry without a colour. Triangle lists are split
        ' into Managed meshes of at most 31998 vertices, each with the plain index list 0, 1, 2,
        ' ...; line lists go into one vertex buffer. Any other primitive type returns before
        ' Deleted is cleared. The slot then keeps the Deleted state a fresh cGeometry starts with,
        ' so FindGeoID cannot find it and GetFreeGeoID will hand it out again.
        Dim NewGeoID As Integer
        Dim vbStream As GraphicsStream


        NewGeoID = GetFreeGeoID()

        With _Geo(NewGeoID)

            .Name = geoName
            .PrimType = PrimType
            .PrimNum = PrimNum
            .VertsFormat = Vertsformat

            If PrimType = PrimitiveType.TriangleList Then
                'Compute the number of Mesh need to load all of the data
                Dim nVert As Integer    'No. of remaining not-assign vertices
                Dim nVertMesh As Integer
                Dim nVertAssign As Integer

                ' MeshNum ends as the number of 31998-vertex chunks, rounded up. With 70000
                ' vertices the loop runs twice (leaving 38002, then 6004), so MeshNum is 3.
                nVert = verts.Length
                .MeshNum = 0
                '31998 is the maximum no. of vertices that a D3DMesh can create & hold
                '10666 is the maximum no. of triangle that a D3DMesh can create & hold
                'a Mesh with No. of indices = 3 X No. of triangles can hold <=10666 triangles

                '========================================================
                '*** Modify a Mesh to hold a large amount of data now ***
                '========================================================
                Do While nVert > 31998
                    .MeshNum += 1
                    nVert -= 31998
                Loop
                .MeshNum += 1

                ReDim .Mesh(.MeshNum - 1)
                Dim NewIndexData() As Short
                Dim NewVertexData() As CustomVertex.PositionNormalColored

                ' Chunk iMesh starts at iMesh * 31998 (10666 * 3) and takes up to 31998 vertices.
                ' For 70000 vertices the chunks are 0-31997, 31998-63995 and 63996-69999, the last
                ' holding 6004 vertices. The 31998 cap keeps every index below the Short limit of
                ' 32767, and because it is a multiple of 3 it keeps triangles whole when the input
                ' length is a multiple of 3.
                For iMesh As Integer = 0 To .MeshNum - 1
                    nVertMesh = iMesh * 10666 * 3
                    nVertAssign = Math.Min(31998, verts.Length - nVertMesh)

                    ReDim NewVertexData(nVertAssign - 1)
                    Array.Copy(verts, nVertMesh, NewVertexData, 0, nVertAssign)
                    ReDim NewIndexData(nVertAssign - 1)
                    ' Each chunk indexes its own vertices in order, so vertex j belongs to
                    ' triangle j \ 3 and no vertex is shared between triangles.
                    For j As Integer = 0 To NewIndexData.Length - 1
                        NewIndexData(j) = CShort(j)
                    Next

                    ' The face count is the index count / 3. The declared layout has a normal and
                    ' a diffuse colour to match CustomVertex.PositionNormalColored.
                    .Mesh(iMesh) = New Mesh(NewIndexData.Length / 3, NewVertexData.Length, MeshFlags.Managed, VertexFormats.PositionNormal Or VertexFormats.Diffuse, D3DDev)

                    ' Managed meshes keep a system-memory copy, so Direct3D can restore them after
                    ' a device reset without this code rebuilding them.
                    .Mesh(iMesh).VertexBuffer.SetData(NewVertexData, 0, LockFlags.None)
                    .Mesh(iMesh).IndexBuffer.SetData(NewIndexData, 0, LockFlags.None)
                Next
            ElseIf PrimType = PrimitiveType.LineList Then

                ' Line lists are stored whole in one buffer with no 31998 cap and no mesh, so
                ' MeshNum keeps its default of 1 while Mesh stays Nothing.
                .vb = New VertexBuffer(GetType(CustomVertex.PositionNormalColored), UBound(verts) + 1, D3DDev, Usage.None, VertexFormats.PositionNormal Or VertexFormats.Diffuse, Pool.Default)
                vbStream = .vb.Lock(0, 0, LockFlags.None)
                vbStream.Write(verts)
                .vb.Unlock()
            Else
                Exit Sub
            End If

            ' Deleted is cleared last, so FindGeoID sees the slot only after its buffers are
            ' filled.
            .Deleted = False
            .Drawn = True
        End With
    End Sub

    ''' <summary>
    ''' Works like the first overload but also records GeoColor. Vertsformat picks the mesh or
    ''' buffer layout from the two combinations handled: position-normal-colour or position-colour.
    ''' Here a primitive type other than TriangleList or LineList does not return early, so Deleted
    ''' is still cleared at the end.
    ''' </summary>
    Public Sub AddNewGeometry(ByVal geoName As String, ByVal PrimType As PrimitiveType, ByVal PrimNum As Integer, ByVal verts() As CustomVertex.PositionNormalColored, ByVal Vertsformat As VertexFormats, ByVal GeoColor As System.Drawing.Color)
        Dim NewGeoID As Integer
        Dim vbStream As GraphicsStream


        NewGeoID = GetFreeGeoID()

        With _Geo(NewGeoID)

            .Name = geoName
            .PrimType = PrimType
            .PrimNum = PrimNum
            .VertsFormat = Vertsformat
            If PrimType = PrimitiveType.TriangleList Then
                'Compute the number of Mesh need to load all of the data
                Dim nVert As Integer    'No. of remaining not-assign vertices
                Dim nVertMesh As Integer
                Dim nVertAssign As Integer

                nVert = verts.Length
                .MeshNum = 0
                '31998 is the maximum no. of vertices that a D3DMesh can create & hold
                '10666 is the maximum no. of triangle that a D3DMesh can create & hold
                'a Mesh with No. of indices = 3 X No. of triangles can hold <=10666 triangles

                '========================================================
                '*** Modify a Mesh to hold a large amount of data now ***
                '========================================================
                Do While nVert > 31998
                    .MeshNum += 1
                    nVert -= 31998
                Loop
                .MeshNum += 1

                ReDim .Mesh(.MeshNum - 1)
                Dim NewIndexData() As Short
                Dim NewVertexData() As CustomVertex.PositionNormalColored

                For iMesh As Integer = 0 To .MeshNum - 1
                    ' Chunking matches the first overload: chunk iMesh covers up to 31998 vertices
                    ' starting at iMesh * 31998.
                    nVertMesh = iMesh * 10666 * 3
                    nVertAssign = Math.Min(31998, verts.Length - nVertMesh)

                    ReDim NewVertexData(nVertAssign - 1)
                    Array.Copy(verts, nVertMesh, NewVertexData, 0, nVertAssign)
                    ReDim NewIndexData(nVertAssign - 1)
                    For j As Integer = 0 To NewIndexData.Length - 1
                        NewIndexData(j) = CShort(j)
                    Next

                    ' Vertsformat alone decides which vertex format each chunk mesh is declared
                    ' with.
                    Select Case Vertsformat
                        Case VertexFormats.PositionNormal Or VertexFormats.Diffuse
                            .Mesh(iMesh) = New Mesh(NewIndexData.Length / 3, NewVertexData.Length, MeshFlags.Managed, VertexFormats.PositionNormal Or VertexFormats.Diffuse, D3DDev)
                        Case (VertexFormats.Position Or VertexFormats.Diffuse)
                            .Mesh(iMesh) = New Mesh(NewIndexData.Length / 3, NewVertexData.Length, MeshFlags.Managed, VertexFormats.Position Or VertexFormats.Diffuse, D3DDev)
                    End Select
                    .Mesh(iMesh).VertexBuffer.SetData(NewVertexData, 0, LockFlags.None)
                    .Mesh(iMesh).IndexBuffer.SetData(NewIndexData, 0, LockFlags.None)

                Next
            ElseIf PrimType = PrimitiveType.LineList Then

                Select Case Vertsformat
                    Case VertexFormats.PositionNormal Or VertexFormats.Diffuse
                        .vb = New VertexBuffer(GetType(CustomVertex.PositionNormalColored), UBound(verts) + 1, D3DDev, Usage.None, VertexFormats.PositionNormal Or VertexFormats.Diffuse, Pool.Default)
                    Case VertexFormats.Position Or VertexFormats.Diffuse
                        .vb = New VertexBuffer(GetType(CustomVertex.PositionColored), UBound(verts) + 1, D3DDev, Usage.None, VertexFormats.Position Or VertexFormats.Diffuse, Pool.Default)
                End Select
                vbStream = .vb.Lock(0, 0, LockFlags.None)
                vbStream.Write(verts)
                .vb.Unlock()
            End If

            .Deleted = False
            ' Color is only recorded; the buffers hold the vertex colours already present in
            ' verts.
            .Color = GeoColor
            .Drawn = True
        End With
    End Sub

    ''' <summary>
    ''' Variant for position-colour vertices without normals. Chunking and the Vertsformat choice
    ''' follow the overload above, and each chunk is copied as PositionColored.
    ''' </summary>
    Public Sub AddNewGeometry(ByVal geoName As String, ByVal PrimType As PrimitiveType, ByVal PrimNum As Integer, ByVal verts() As CustomVertex.PositionColored, ByVal Vertsformat As VertexFormats, ByVal GeoColor As System.Drawing.Color)
        Dim NewGeoID As Integer
        Dim vbStream As GraphicsStream


        NewGeoID = GetFreeGeoID()

        With _Geo(NewGeoID)

            .Name = geoName
            .PrimType = PrimType
            .PrimNum = PrimNum
            .VertsFormat = Vertsformat
            If PrimType = PrimitiveType.TriangleList Then
                'Compute the number of Mesh need to load all of the data
                Dim nVert As Integer    'No. of remaining not-assign vertices
                Dim nVertMesh As Integer
                Dim nVertAssign As Integer

                nVert = verts.Length
                .MeshNum = 0
                '31998 is the maximum no. of vertices that a D3DMesh can create & hold
                '10666 is the maximum no. of triangle that a D3DMesh can create & hold
                'a Mesh with No. of indices = 3 X No. of triangles can hold <=10666 triangles

                '========================================================
                '*** Modify a Mesh to hold a large amount of data now ***
                '========================================================
                Do While nVert > 31998
                    .MeshNum += 1
                    nVert -= 31998
                Loop
                .MeshNum += 1

                ReDim .Mesh(.MeshNum - 1)
                Dim NewIndexData() As Short
                Dim NewVertexData() As CustomVertex.PositionColored

                For iMesh As Integer = 0 To .MeshNum - 1
                    nVertMesh = iMesh * 10666 * 3
                    nVertAssign = Math.Min(31998, verts.Length - nVertMesh)

                    ReDim NewVertexData(nVertAssign - 1)
                    Array.Copy(verts, nVertMesh, NewVertexData, 0, nVertAssign)
                    ReDim NewIndexData(nVertAssign - 1)
                    For j As Integer = 0 To NewIndexData.Length - 1
                        NewIndexData(j) = CShort(j)
                    Next

                    Select Case Vertsformat
                        Case VertexFormats.PositionNormal Or VertexFormats.Diffuse
                            .Mesh(iMesh) = New Mesh(NewIndexData.Length / 3, NewVertexData.Length, MeshFlags.Managed, VertexFormats.PositionNormal Or VertexFormats.Diffuse, D3DDev)
                        Case (VertexFormats.Position Or VertexFormats.Diffuse)
                            .Mesh(iMesh) = New Mesh(NewIndexData.Length / 3, NewVertexData.Length, MeshFlags.Managed, VertexFormats.Position Or VertexFormats.Diffuse, D3DDev)
                    End Select
                    .Mesh(iMesh).VertexBuffer.SetData(NewVertexData, 0, LockFlags.None)
                    .Mesh(iMesh).IndexBuffer.SetData(NewIndexData, 0, LockFlags.None)
                Next
            ElseIf PrimType = PrimitiveType.LineList Then

                Select Case Vertsformat
                    Case VertexFormats.PositionNormal Or VertexFormats.Diffuse
                        .vb = New VertexBuffer(GetType(CustomVertex.PositionNormalColored), UBound(verts) + 1, D3DDev, Usage.None, VertexFormats.PositionNormal Or VertexFormats.Diffuse, Pool.Default)
                    Case VertexFormats.Position Or VertexFormats.Diffuse
                        .vb = New VertexBuffer(GetType(CustomVertex.PositionColored), UBound(verts) + 1, D3DDev, Usage.None, VertexFormats.Position Or VertexFormats.Diffuse, Pool.Default)
                End Select
                vbStream = .vb.Lock(0, 0, LockFlags.None)
                vbStream.Write(verts)
                .vb.Unlock()
            End If

            .Deleted = False
            .Color = GeoColor
            .Drawn = True
        End With
    End Sub


    ''' <summary>
    ''' Builds a single mesh from caller-supplied indices, so triangles can share vertices; for
    ''' example, 36 indices over 8 vertices make a 12-face mesh. There is no chunking, so index
    ''' values must fit in a Short. MeshNum keeps its default of 1, which matches the one mesh that
    ''' IsOnObject will test.
    ''' </summary>
    Public Sub AddNewGeometry(ByVal geoName As String, ByVal PrimNum As Integer, ByVal index() As Short, ByVal verts() As CustomVertex.PositionNormalColored, ByVal Vertsformat As VertexFormats)
        Dim NewGeoID As Integer

        NewGeoID = GetFreeGeoID()

        With _Geo(NewGeoID)
            .Name = geoName
            .PrimType = PrimitiveType.TriangleList
            .PrimNum = PrimNum
            .VertsFormat = Vertsformat

            ReDim .Mesh(0)
            .Mesh(0) = New Mesh(index.Length / 3, verts.Length, MeshFlags.Managed, VertexFormats.PositionNormal Or VertexFormats.Diffuse, D3DDev)

            .Mesh(0).VertexBuffer.SetData(verts, 0, LockFlags.None)
            .Mesh(0).IndexBuffer.SetData(index, 0, LockFlags.None)

            .Deleted = False
            .Drawn = True
        End With
    End Sub

    ''' <summary>
    ''' Same as the overload above for position-colour vertices; the mesh is declared with position
    ''' and diffuse colour only.
    ''' </summary>
    Public Sub AddNewGeometry(ByVal geoName As String, ByVal PrimNum As Integer, ByVal index() As Short, ByVal verts() As CustomVertex.PositionColored, ByVal Vertsformat As VertexFormats)
        Dim NewGeoID As Integer

        NewGeoID = GetFreeGeoID()

        With _Geo(NewGeoID)
            .Name = geoName
            .PrimType = PrimitiveType.TriangleList
            .PrimNum = PrimNum
            .VertsFormat = Vertsformat

            ReDim .Mesh(0)
            .Mesh(0) = New Mesh(index.Length / 3, verts.Length, MeshFlags.Managed, VertexFormats.Position Or VertexFormats.Diffuse, D3DDev)

            .Mesh(0).VertexBuffer.SetData(verts, 0, LockFlags.None)
            .Mesh(0).IndexBuffer.SetData(index, 0, LockFlags.None)

            .Deleted = False
            .Drawn = True
        End With
    End Sub


    '--------------------------------------------------------------------------------
    ' 2DText Manipulate
    '--------------------------------------------------------------------------------
    Public Sub AddNew2DText(ByVal Name2DText As String, ByVal TextString As String, ByVal ShowMode As c3DGraphicEngine.cText2D.Text2DShowMode, ByVal Location As Vector3, ByVal TextColor As System.Drawing.Color)

        ' Registers screen text that Draw2DText draws later; ShowMode decides how Location is
        ' read. A reused slot is overwritten field by field, and setting Drawn here makes the text
        ' visible even if the old entry had been hidden.
        Dim New2DTextID As Integer
        New2DTextID = GetFree2DTextID()

        With _2DText(New2DTextID)
            .Name = Name2DText
            .TextString = TextString
            .ShowMode = ShowMode
            .Location = Location
            .Deleted = False
            .Drawn = True
            .TextColor = TextColor

        End With

    End Sub


    '--------------------------------------------------------------------------------
    ' Line Manipulate
    '--------------------------------------------------------------------------------
    Public Sub AddNewLine(ByVal NameLine As String, ByVal LineStripVectors() As Vector3, ByVal LineColor As System.Drawing.Color, Optional ByVal LineWidth As Integer = 1)
        ' Stores the caller's array reference rather than a copy or a device buffer, so later
        ' changes to that array show up in the stored line. Drawn is not set: a new slot starts
        ' visible through the cLine default, while a reused slot keeps whatever Drawn value it
        ' had.
        Dim NewLineID As Integer

        NewLineID = GetFreeLineID()

        _Line(NewLineID).Name = NameLine
        _Line(NewLineID).LineVectors = LineStripVectors
        _Line(NewLineID).LineColor = LineColor
        _Line(NewLineID).LineWidth = LineWidth
        _Line(NewLineID).Deleted = False
       
    End Sub

    '--------------------------------------------------------------------------------
    ' Ray Manipulate
    '--------------------------------------------------------------------------------
    Public Sub AddNewRay(ByVal NameRay As String, ByVal RayStripVectors() As CustomVertex.PositionColored, ByVal RayColor As System.Drawing.Color, Optional ByVal RayWidth As Integer = 1)
        ' Copies the points into a position-colour vertex buffer. LineNum is the point count minus
        ' one, the number of segments in a strip; for example, 5 points give 4 segments. RayColor
        ' is recorded, but the buffer holds each vertex's own colour.
        Dim NewRayID As Integer

        NewRayID = GetFreeRayID()

        Dim vbStream As GraphicsStream

        With _Ray(NewRayID)
            .Name = NameRay
            .LineNum = RayStripVectors.Length - 1
            .vb = New VertexBuffer(GetType(CustomVertex.PositionColored), RayStripVectors.Length, D3DDev, Usage.None, VertexFormats.Position Or VertexFormats.Diffuse, Pool.Default)
            vbStream = .vb.Lock(0, 0, LockFlags.None)
            vbStream.Write(RayStripVectors)
            .vb.Unlock()

            .Deleted = False
            .RayColor = RayColor
            .Drawn = True
            .Deleted = False
        End With
    End Sub

    Public Sub AddNew3DLine(ByVal Name As String, ByVal LineVectors() As CustomVertex.PositionColored)
        Dim NewID As Integer

        NewID = GetFree3DLineID()

        Dim vbStream As GraphicsStream

        With _3DLine(NewID)
            .Name = Name
            ' LineVectors is read as a line list with two vertices per segment, so 6 vertices give
            ' a LineNum of 3.
            .LineNum = LineVectors.Length / 2
            .vb = New VertexBuffer(GetType(CustomVertex.PositionColored), LineVectors.Length, D3DDev, Usage.None, VertexFormats.Position Or VertexFormats.Diffuse, Pool.Default)
            vbStream = .vb.Lock(0, 0, LockFlags.None)
            vbStream.Write(LineVectors)
            .vb.Unlock()

            .Deleted = False
            .Drawn = True
            .Deleted = False
        End With
    End Sub

    '--------------------------------------------------------------------------------
    ' Sphere Manipulate
    '--------------------------------------------------------------------------------
    Public Sub AddNewSphere(ByVal Name As String, ByVal Location As Vector3, ByVal Radius As Single, ByVal DisplayColor As System.Drawing.Color, Optional ByVal Slices As Integer = 10, Optional ByVal Stacks As Integer = 10)

        ' Builds a sphere as an ordinary geometry slot, not in _Sphere. The D3DX sphere is centred
        ' on the origin and placed by a translation world matrix, so SetGeoWorldMatrix can move it
        ' later. The mesh is rebuilt with a per-vertex colour so that it can be drawn and picked
        ' like any other triangle-list geometry.
        Dim NewGeoID As Integer

        NewGeoID = GetFreeGeoID()

        With _Geo(NewGeoID)
            .Name = Name
            .WorldMatrix = Matrix.Translation(Location)
            .Drawn = True
            ReDim .Mesh(0)
            .Mesh(0) = Mesh.Sphere(D3DDev, Radius, Slices, Stacks)
            .Mesh(0).ComputeNormals()

            'Transform it into TriangleList type mesh
            Dim NewMesh As Mesh = CType(.Mesh(0).Clone(.Mesh(0).Options.Value, VertexFormats.PositionNormal, D3DDev), Mesh)
            ' Cloning to the plain PositionNormal layout means each vertex read back is exactly
            ' one CustomVertex.PositionNormal, whatever layout the D3DX mesh used.
            Dim vbStream As GraphicsStream = NewMesh.LockVertexBuffer(LockFlags.ReadOnly)
            Dim Vertices(NewMesh.NumberVertices - 1) As CustomVertex.PositionNormal
            Dim i, j As Integer
            For i = 0 To NewMesh.NumberVertices - 1
                Vertices(i) = CType(vbStream.Read(GetType(CustomVertex.PositionNormal)), CustomVertex.PositionNormal)
            Next
            NewMesh.UnlockVertexBuffer()

            ' Copies the position and the normal from ComputeNormals, and gives every vertex the
            ' same display colour.
            Dim VerticesColored(UBound(Vertices)) As CustomVertex.PositionNormalColored
            For i = 0 To UBound(Vertices)
                VerticesColored(i).Position = Vertices(i).Position
                VerticesColored(i).Normal = Vertices(i).Normal
                VerticesColored(i).Color = DisplayColor.ToArgb
            Next

            ' Indices are read as 16-bit values, three per face, in face order.
            Dim ibStream As GraphicsStream = NewMesh.IndexBuffer.Lock(0, 0, LockFlags.None)
            Dim ibData(NewMesh.NumberFaces * 3 - 1) As Short
            For j = 0 To ibData.Length - 1
                ibData(j) = CShort(ibStream.Read(GetType(Short)))
            Next
            NewMesh.IndexBuffer.Unlock()
            ' Both intermediate meshes are disposed once their data has been copied out; only the
            ' rebuilt mesh stays in the slot.
            NewMesh.Dispose()
            .Mesh(0).Dispose()

            ' The rebuilt mesh keeps the original vertex and face counts but declares a diffuse
            ' colour, so the SetData below can write PositionNormalColored vertices.
            NewMesh = New Mesh(ibData.Length / 3, Vertices.Length, MeshFlags.Managed, VertexFormats.PositionNormal Or VertexFormats.Diffuse, D3DDev)
            NewMesh.VertexBuffer.SetData(VerticesColored, 0, LockFlags.None)
            NewMesh.IndexBuffer.SetData(ibData, 0, LockFlags.None)

            .Mesh(0) = NewMesh
            .Color = DisplayColor
            .PrimNum = .Mesh(0).NumberFaces
            .PrimType = PrimitiveType.TriangleList
            .VertsFormat = .Mesh(0).VertexFormat
            .Deleted = False
        End With
    End Sub

    '--------------------------------------------------------------------------------
    ' TetrahedronManipulate
    '--------------------------------------------------------------------------------
    Public Sub AddNewTetrahedron(ByVal Name As String, ByVal WorldMatrix As Matrix, ByVal v0 As Vector3, ByVal v1 As Vector3, ByVal v2 As Vector3, ByVal v3 As Vector3, ByVal DisplayColor As System.Drawing.Color)
        ' Builds a four-vertex, four-face mesh from the given corners and places it with
        ' WorldMatrix. Vertex 0 is always blue and the other three take DisplayColor, so faces
        ' meeting at vertex 0 shade from blue toward the display colour.
        Dim NewGeoID As Integer
        NewGeoID = GetFreeGeoID()

        With _Geo(NewGeoID)
            .Name = Name
            .WorldMatrix = WorldMatrix
            .Drawn = True

            Dim indices(11) As Short
            Dim vertices(3) As CustomVertex.PositionNormalColored

            vertices(0).Position = v0
            vertices(0).Color = Color.Blue.ToArgb
            vertices(1).Position = v1
            vertices(1).Color = DisplayColor.ToArgb
            vertices(2).Position = v2
            vertices(2).Color = DisplayColor.ToArgb
            vertices(3).Position = v3
            vertices(3).Color = DisplayColor.ToArgb

            ' The loop fills the faces (0,1,2), (0,2,3) and (0,3,1) around vertex 0, using (i Mod
            ' 3) + 1 to wrap 3 back to 1. It also writes 1, 2 and 3 into indices 9 to 11 to form
            ' the base face.
            For i As Integer = 1 To 3
                indices((i - 1) * 3) = 0
                indices((i - 1) * 3 + 1) = CShort(i)
                indices((i - 1) * 3 + 2) = CShort((i Mod 3) + 1)

                indices(8 + i) = CShort(i)
            Next

            ReDim .Mesh(0)
            .Mesh(0) = New Mesh(indices.Length / 3, vertices.Length, MeshFlags.Managed, VertexFormats.PositionNormal Or VertexFormats.Diffuse, D3DDev)
            .Mesh(0).VertexBuffer.SetData(vertices, 0, LockFlags.None)
            .Mesh(0).IndexBuffer.SetData(indices, 0, LockFlags.None)
            .Color = DisplayColor
            .PrimNum = CInt(indices.Length / 3)
            .PrimType = PrimitiveType.TriangleList

            .Deleted = False
            .VertsFormat = .Mesh(0).VertexFormat
        End With
    End Sub

    Public Sub AddNewBox(ByVal Name As String, ByVal WorldMatrix As Matrix, ByVal Width As Single, ByVal Height As Single, ByVal Depth As Single, ByVal DisplayColor As System.Drawing.Color)
        ' Applies the same rebuild as AddNewSphere to a D3DX box of the given width, height and
        ' depth, centred on the origin and placed by WorldMatrix.
        Dim NewGeoID As Integer
        NewGeoID = GetFreeGeoID()

        With _Geo(NewGeoID)
            .Name = Name
            .WorldMatrix = WorldMatrix
            .Drawn = True

            ReDim .Mesh(0)
            .Mesh(0) = Mesh.Box(D3DDev, Width, Height, Depth)
            .Mesh(0).ComputeNormals()

            'Transform it into TriangleList type mesh
            Dim NewMesh As Mesh = CType(.Mesh(0).Clone(.Mesh(0).Options.Value, VertexFormats.PositionNormal, D3DDev), Mesh)
            Dim vbStream As GraphicsStream = NewMesh.LockVertexBuffer(LockFlags.ReadOnly)
            Dim Vertices(NewMesh.NumberVertices - 1) As CustomVertex.PositionNormal
            Dim i, j As Integer
            For i = 0 To NewMesh.NumberVertices - 1
                Vertices(i) = CType(vbStream.Read(GetType(CustomVertex.PositionNormal)), CustomVertex.PositionNormal)
            Next
            NewMesh.UnlockVertexBuffer()

            Dim VerticesColored(UBound(Vertices)) As CustomVertex.PositionNormalColored
            For i = 0 To UBound(Vertices)
                VerticesColored(i).Position = Vertices(i).Position
                VerticesColored(i).Normal = Vertices(i).Normal
                VerticesColored(i).Color = DisplayColor.ToArgb
            Next

            Dim ibStream As GraphicsStream = NewMesh.IndexBuffer.Lock(0, 0, LockFlags.None)
            Dim ibData(NewMesh.NumberFaces * 3 - 1) As Short
            For j = 0 To ibData.Length - 1
                ibData(j) = CShort(ibStream.Read(GetType(Short)))
            Next
            NewMesh.IndexBuffer.Unlock()
            NewMesh.Dispose()
            .Mesh(0).Dispose()

            NewMesh = New Mesh(ibData.Length / 3, Vertices.Length, MeshFlags.Managed, VertexFormats.PositionNormal Or VertexFormats.Diffuse, D3DDev)
            NewMesh.VertexBuffer.SetData(VerticesColored, 0, LockFlags.None)
            NewMesh.IndexBuffer.SetData(ibData, 0, LockFlags.None)

            .Mesh(0) = NewMesh
            .Color = DisplayColor
            .PrimNum = .Mesh(0).NumberFaces
            .PrimType = PrimitiveType.TriangleList
            .VertsFormat = .Mesh(0).VertexFormat
            .Deleted = False
        End With

    End Sub

    '--------------------------------------------------------------------------------
    ' Interactive Sphere Manipulate
    '-------------------------------------------------------------------------------- 
    Public Sub AddNewInteractiveSphere(ByVal Name As String, ByVal Location As Vector3, ByVal Radius As Single, ByVal DisplayColor As System.Drawing.Color, ByVal HighlightColor As System.Drawing.Color, ByVal MoveMode As c3DGraphicEngine.cInteractiveSphere.MoveModes)
        ' Adds a pickable sphere, or replaces the live entry with the same name (compared
        ' case-insensitively) instead of creating a duplicate. Each new cInteractiveSphere builds
        ' its own sphere mesh, and a replaced object is simply dropped from the array.
        Dim SameNameID As Integer

        SameNameID = FindInteractiveSphereID(Name)
        If SameNameID = -1 Then
            Dim FreeID As Integer = GetFreeInteractiveSphereID()
            _InteractiveSphere(FreeID) = New cInteractiveSphere(D3DDev, Name, Location, Radius, DisplayColor, HighlightColor)
            _InteractiveSphere(FreeID).MoveMode = MoveMode
        Else
            _InteractiveSphere(SameNameID) = New cInteractiveSphere(D3DDev, Name, Location, Radius, DisplayColor, HighlightColor)
            _InteractiveSphere(SameNameID).MoveMode = MoveMode
        End If

    End Sub


    '--------------------------------------------------------------------------------
    ' 3DText Manipulate
    '-------------------------------------------------------------------------------- 
    Public Sub AddNew3DText(ByVal Name3DText As String, ByVal TextString As String, ByVal FontSize As Integer, ByVal TextStyle As FontStyle, ByVal RotationAxis As Vector3, ByVal RotAng As Double, ByVal Location As Vector3, ByVal TextMaterial As Direct3D.Material)

        ' Builds a text mesh in the current font family. It is placed by rotating by RotAng about
        ' RotationAxis through the origin, then translating to Location. With Managed DirectX's
        ' row-vector matrices, the left factor of the product is applied first.
        ' Matrix.RotationAxis takes the angle in radians.
        Dim New3DTextID As Integer
        New3DTextID = GetFree3DTextID()


        With _3DText(New3DTextID)
            .Name = Name3DText

            ' font2D is a shared field replaced on every call, in the style asked for. The text
            ' is flat (no extrusion). fontFamily must be set before any 3D text is added.
            If Not font2D Is Nothing Then font2D.Dispose()
            font2D = New System.Drawing.Font(fontFamily, CSng(FontSize), TextStyle)
            'Get Mesh from font
            .TextMesh = Mesh.TextFromFont(D3DDev, font2D, TextString, CSng(FontSize), 0)
            .MeshMaterial = TextMaterial
            'Transform it using the same matrix
            .TransformMatrix = Matrix.RotationAxis(RotationAxis, CSng(RotAng)) * Matrix.Translation(Location)

            .Deleted = False
            .Drawn = True

        End With

    End Sub

    ''' <summary>
    ''' Same as the overload above, but the caller supplies the complete transform.
    ''' </summary>
    Public Sub AddNew3DText(ByVal Name3DText As String, ByVal TextString As String, ByVal FontSize As Integer, ByVal TextStyle As FontStyle, ByVal TransformMatrix As Matrix, ByVal TextMaterial As Direct3D.Material)
        Dim New3DTextID As Integer
        New3DTextID = GetFree3DTextID()


        With _3DText(New3DTextID)
            .Name = Name3DText

            If Not font2D Is Nothing Then font2D.Dispose()
            font2D = New System.Drawing.Font(fontFamily, CSng(FontSize), TextStyle)
            'Get Mesh from font
            .TextMesh = Mesh.TextFromFont(D3DDev, font2D, TextString, CSng(FontSize), 0)
            .MeshMaterial = TextMaterial
            'Transform it using the same matrix
            .TransformMatrix = TransformMatrix

            .Deleted = False
            .Drawn = True

        End With
    End Sub

    '--------------------------------------------------------------------------------
    ' Remove Geometry Patch from Rendering
    '--------------------------------------------------------------------------------
    Public Sub RemoveGeometry(ByVal geoName As String)
        ' Marks the first live geometry with that name as deleted. The Deleted setter drops its
        ' Texture and Mesh references, and GetFreeGeoID can then reuse the slot. Unknown names are
        ' ignored.
        Dim geoID As Integer

        geoID = FindGeoID(geoName)
        If geoID <> -1 Then
            _Geo(geoID).Deleted = True
            If Not _Geo(geoID).Mesh Is Nothing Then
                _Geo(geoID).Mesh = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same, by index; -1 is ignored so that a FindGeoID miss can be passed straight in.
    ''' </summary>
    Public Sub RemoveGeometry(ByVal geoID As Integer)
        If geoID <> -1 Then
            _Geo(geoID).Deleted = True
            If Not _Geo(geoID).Mesh Is Nothing Then
                _Geo(geoID).Mesh = Nothing
            End If
        End If
    End Sub
    '--------------------------------------------------------------------------------
    ' Remove 2D Text Patch from Rendering
    '--------------------------------------------------------------------------------
    Public Sub Remove2DText(ByVal Name2DText As String)
        ' Only the flag changes; the entry stays in place until GetFree2DTextID reuses the slot.
        Dim geoID As Integer

        geoID = Find2DTextID(Name2DText)
        If geoID <> -1 Then
            _2DText(geoID).Deleted = True
        End If
    End Sub

    '--------------------------------------------------------------------------------
    ' Remove Line from Rendering
    '--------------------------------------------------------------------------------
    Public Sub RemoveLine(ByVal NameLine As String)
        Dim geoID As Integer

        geoID = FindLineID(NameLine)
        If geoID <> -1 Then
            _Line(geoID).Deleted = True
        End If
    End Sub

    '--------------------------------------------------------------------------------
    ' Remove Ray from Rendering
    '--------------------------------------------------------------------------------
    Public Sub RemoveRay(ByVal NameRay As String)
        ' The ray's vertex buffer stays referenced until a later AddNewRay reuses the slot and
        ' replaces it.
        Dim geoID As Integer

        geoID = FindRayID(NameRay)
        If geoID <> -1 Then
            _Ray(geoID).Deleted = True
        End If
    End Sub

    Public Sub Remove3DLine(ByVal Name As String)
        Dim geoID As Integer

        geoID = Find3DLineID(Name)
        If geoID <> -1 Then
            _3DLine(geoID).Deleted = True
        End If
    End Sub

    Public Sub RemoveSphere(ByVal Name As String)
        Dim geoID As Integer

        geoID = FindSphereID(Name)
        If geoID <> -1 Then
            ' The mesh is disposed before the flag is set, so a removed sphere's MeshData must not
            ' be used again.
            _Sphere(geoID).MeshData.Dispose()
            _Sphere(geoID).Deleted = True
        End If
    End Sub

    Public Sub RemoveinteractiveSphere(ByVal Name As String)
        Dim geoID As Integer

        geoID = FindInteractiveSphereID(Name)
        If geoID <> -1 Then
            ' The cInteractiveSphere Deleted setter disposes the sphere's picking mesh.
            _InteractiveSphere(geoID).Deleted = True
        End If
    End Sub


    '--------------------------------------------------------------------------------
    ' Remove 3D Text Patch from Rendering
    '--------------------------------------------------------------------------------
    Public Sub Remove3DText(ByVal Name3DText As String)

        Dim geoID As Integer

        geoID = Find3DTextID(Name3DText)
        If geoID <> -1 Then
            _3DText(geoID).Deleted = True
        End If

    End Sub

    '--------------------------------------------------------------------------------
    ' Clear All Objects
    '--------------------------------------------------------------------------------
    Public Sub ClearGeometries()
        ' Leaves one empty element and a count of 0; the next GetFreeGeoID sees the 0 and rebuilds
        ' element 0.
        ReDim _Geo(0)
        _GeoNum = 0
    End Sub

    Public Sub Clear2DText()
        ReDim _2DText(0)
        _2DTextNum = 0
    End Sub

    Public Sub Clear3DText()
        ReDim _3DText(0)
        _3DTextNum = 0
    End Sub

    Public Sub Clear3DLines()
        ReDim _3DLine(0)
        _3DLineNum = 0
    End Sub

    Public Sub ClearRays()
        ReDim _Ray(0)
        _RayNum = 0
    End Sub

    Public Sub ClearSphere()
        ReDim _Sphere(0)
        _SphereNum = 0
    End Sub

    Public Sub ClearInteractiveSphere()
        ReDim _InteractiveSphere(0)
        _InteractiveSphereNum = 0
    End Sub


    Public Sub ClearLine()
        ReDim _Line(0)
        _LineNum = 0
    End Sub


    '--------------------------------------------------------------------------------
    ' Utilities (Change Geo World Matrix)
    '--------------------------------------------------------------------------------
    Public Sub SetGeoWorldMatrix(ByVal geoName As String, ByVal wMatrix As Matrix)
        ' IsOnObject and GetFaceNorminGeo also read the world matrix, so picking and face normals
        ' follow the new placement.
        Dim geoID As Integer

        geoID = FindGeoID(geoName)
        If geoID <> -1 Then
            _Geo(geoID).WorldMatrix = wMatrix
        End If

    End Sub


    ''' <summary>
    ''' Stores only the reference; the Deleted setter clears it later.
    ''' </summary>
    Public Sub SetGeoTexture(ByVal geoName As String, ByVal geoTexture As Texture)
        Dim geoID As Integer

        geoID = FindGeoID(geoName)
        If geoID <> -1 Then
            _Geo(geoID).Texture = geoTexture
        End If
    End Sub

    ''' <summary>
    ''' TestCooperativeLevel throws while the device is lost or needs a reset, and only then is
    ''' Reset tried with the stored d3dPP. If Reset itself throws, the exception leaves this method
    ''' and bDeviceLost keeps its value.
    ''' </summary>
    Protected Sub AttemptRecovery()

        Dim ex As Exception

        Try
            D3DDev.TestCooperativeLevel()
        Catch ex
            D3DDev.Reset(New PresentParameters() {d3dPP})
            bDeviceLost = False
        End Try

    End Sub

    '--------------------------------------------------------------------------------
    ' Draw 3D  Text
    '--------------------------------------------------------------------------------
    Private Sub Draw3DText(ByVal Text3D As c3DGraphicEngine.cText3D)
        ' Sets the world transform and the text's own material, then draws subset 0 of its mesh.
        ' Both settings stay on the device afterwards. Any exception is swallowed, so a failing
        ' text is skipped silently.
        Dim Ex As Exception

        Try
            With Text3D
                D3DDev.Transform.World = .TransformMatrix
                D3DDev.Material = .MeshMaterial
                .TextMesh.DrawSubset(0)

            End With

        Catch Ex

        End Try
    End Sub


    '--------------------------------------------------------------------------------
    ' Draw 2D  Text
    '--------------------------------------------------------------------------------
    Private Sub Draw2DText(ByVal Text2D As c3DGraphicEngine.cText2D)
        ' Draws one text with the device font inside a rectangle sized by MeasureString; NoClip
        ' lets the text run outside it. Abs2DScreen reads Location as pixels. Rel2DScreen reads it
        ' as fractions of the viewport size, so (0.5, 0.1) on an 800x600 viewport draws at (400,
        ' 60). Abs3DSpace reads it as a world point and projects it.
        Dim TextSize As Drawing.Rectangle
        Dim xTmp As Double
        Dim yTmp As Double
        Dim Pos As Rectangle
        Dim tmpVec As Vector3


        Select Case Text2D.ShowMode

            Case cText2D.Text2DShowMode.Abs2DScreen
                With Text2D

                    ' With a Nothing sprite, MeasureString only returns the size the text needs.
                    ' It uses the same flags as the drawing call, so the measured size and the
                    ' layout agree.
                    TextSize = font3D.MeasureString(Nothing, .TextString, DrawTextFormat.WordBreak Or DrawTextFormat.ExpandTabs Or DrawTextFormat.NoClip, .TextColor)
                    font3D.DrawText(Nothing, .TextString, New Rectangle(CInt(.Location.X), CInt(.Location.Y), TextSize.Width, TextSize.Height), DrawTextFormat.WordBreak Or DrawTextFormat.ExpandTabs Or DrawTextFormat.NoClip, .TextColor)
                End With

            Case cText2D.Text2DShowMode.Rel2DScreen

                With Text2D
                    TextSize = font3D.MeasureString(Nothing, .TextString, DrawTextFormat.WordBreak Or DrawTextFormat.ExpandTabs Or DrawTextFormat.NoClip, .TextColor)
                    xTmp = D3DDev.Viewport.Width * .Location.X
                    yTmp = D3DDev.Viewport.Height * .Location.Y
                    font3D.DrawText(Nothing, .TextString, New Rectangle(CInt(xTmp), CInt(yTmp), TextSize.Width, TextSize.Height), DrawTextFormat.WordBreak Or DrawTextFormat.ExpandTabs Or DrawTextFormat.NoClip, .TextColor)
                End With

            Case cText2D.Text2DShowMode.Abs3DSpace
                With Text2D
                    ' Projected with an identity world matrix, so Location is taken as a
                    ' world-space point. Only the X and Y of the result place the text.
                    tmpVec = Vector3.Project(.Location, D3DDev.Viewport, D3DDev.Transform.Projection, D3DDev.Transform.View, Matrix.Identity)
                    TextSize = font3D.MeasureString(Nothing, .TextString, DrawTextFormat.WordBreak Or DrawTextFormat.ExpandTabs Or DrawTextFormat.NoClip, .TextColor)
                    font3D.DrawText(Nothing, .TextString, New Rectangle(CInt(tmpVec.X), CInt(tmpVec.Y), TextSize.Width, TextSize.Height), DrawTextFormat.WordBreak Or DrawTextFormat.ExpandTabs Or DrawTextFormat.NoClip, .TextColor)
                End With
        End Select

    End Sub

    '--------------------------------------------------------------------------------
    ' Draw Coordination symbol
    '--------------------------------------------------------------------------------
    Private Sub DrawCoordinationSymbol()
        ' Draws a small XYZ axis symbol, 30 pixels in from the lower-left corner of the viewport,
        ' that turns with the camera. The three unit axes at _ScreenCenterVector are projected to
        ' the screen, and their screen directions are scaled so that the longest one is 20 pixels
        ' long.
        Dim CenterVector As Vector3
        Dim CenterVectorX As Vector3
        Dim CenterVectorY As Vector3
        Dim CenterVectorZ As Vector3
        Dim Vectors() As CustomVertex.TransformedColored
        Dim SphereVB As VertexBuffer
        Dim vbStream As GraphicsStream
        Dim dist As Double
        Dim ratio As Single

        Dim tmpVec As Vector3
        CenterVector = _ScreenCenterVector
        tmpVec = CenterVector
        CenterVectorX = tmpVec + New Vector3(1, 0, 0)
        tmpVec = CenterVector
        CenterVectorY = tmpVec + New Vector3(0, 1, 0)
        tmpVec = CenterVector
        CenterVectorZ = tmpVec + New Vector3(0, 0, 1)
        ' Each point is projected with an identity world, so the symbol shows world axes and only
        ' the view and projection turn it.
        CenterVector = Vector3.Project(CenterVector, D3DDev.Viewport, D3DDev.Transform.Projection, D3DDev.Transform.View, Matrix.Identity)
        CenterVectorX = Vector3.Project(CenterVectorX, D3DDev.Viewport, D3DDev.Transform.Projection, D3DDev.Transform.View, Matrix.Identity)
        CenterVectorY = Vector3.Project(CenterVectorY, D3DDev.Viewport, D3DDev.Transform.Projection, D3DDev.Transform.View, Matrix.Identity)
        CenterVectorZ = Vector3.Project(CenterVectorZ, D3DDev.Viewport, D3DDev.Transform.Projection, D3DDev.Transform.View, Matrix.Identity)

        ' dist is the longest projected axis in pixels. For example, axis lengths of 80, 40 and 10
        ' give a ratio of 0.25, which draws lines of 20, 10 and 2.5 pixels.
        dist = Math.Max(Math.Max(Vector3.Length(CenterVectorX - CenterVector), Vector3.Length(CenterVectorY - CenterVector)), Vector3.Length(CenterVectorZ - CenterVector))
        ratio = CSng(20 / dist)

        ' If the centre projects to NaN, the symbol is skipped.
        If Double.IsNaN(CenterVector.X) Then
            Exit Sub
        End If

        ' Six pre-transformed vertices, drawn in pairs as three lines from the same corner point.
        ' Pre-transformed positions bypass the world, view and projection transforms and are used
        ' directly as pixel coordinates.
        ReDim Vectors(5)
        Vectors(0).Position = New Vector4(D3DDev.Viewport.X + 30, (D3DDev.Viewport.Y + D3DDev.Viewport.Height - 30), 0, 0)
        Vectors(0).Color = Color.Red.ToArgb
        Vectors(1).Position = Vectors(0).Position + ratio * New Vector4(CenterVectorX.X - CenterVector.X, CenterVectorX.Y - CenterVector.Y, 0, 0)
        Vectors(1).Color = Color.Red.ToArgb
        Vectors(2).Position = New Vector4(D3DDev.Viewport.X + 30, (D3DDev.Viewport.Y + D3DDev.Viewport.Height - 30), 0, 0)
        Vectors(2).Color = Color.Green.ToArgb
        Vectors(3).Position = Vectors(0).Position + ratio * New Vector4(CenterVectorY.X - CenterVector.X, CenterVectorY.Y - CenterVector.Y, 0, 0)
        Vectors(3).Color = Color.Green.ToArgb
        Vectors(4).Position = New Vector4(D3DDev.Viewport.X + 30, (D3DDev.Viewport.Y + D3DDev.Viewport.Height - 30), 0, 0)
        Vectors(4).Color = Color.Blue.ToArgb
        Vectors(5).Position = Vectors(0).Position + ratio * New Vector4(CenterVectorZ.X - CenterVector.X, CenterVectorZ.Y - CenterVector.Y, 0, 0)
        Vectors(5).Color = Color.Blue.ToArgb
        
        ' A temporary buffer is created, drawn and disposed on every call.
        SphereVB = New VertexBuffer(GetType(CustomVertex.TransformedColored), UBound(Vectors) + 1, D3DDev, Usage.None, CustomVertex.TransformedColored.Format, Pool.Default)
        vbStream = SphereVB.Lock(0, 0, LockFlags.None)
        vbStream.Write(Vectors)
        SphereVB.Unlock()

       
        D3DDev.SetStreamSource(0, SphereVB, 0)
        D3DDev.VertexFormat = CustomVertex.TransformedColored.Format
        ' Three primitives, one per vertex pair.
        D3DDev.DrawPrimitives(PrimitiveType.LineList, 0, 3)
        SphereVB.Dispose()


        ' Each label's 30x30 rectangle starts at the tip of its axis line.
        font3D.DrawText(Nothing, "X", New Rectangle(CInt(Vectors(1).X), CInt(Vectors(1).Y), 30, 30), 0, System.Drawing.Color.Red)
        font3D.DrawText(Nothing, "Y", New Rectangle(CInt(Vectors(3).X), CInt(Vectors(3).Y), 30, 30), 0, System.Drawing.Color.Green)
        font3D.DrawText(Nothing, "Z", New Rectangle(CInt(Vectors(5).X), CInt(Vectors(5).Y), 30, 30), 0, System.Drawing.Color.Blue)

    End Sub


    '--------------------------------------------------------------------------------
    ' Management (Obtain new object ID)
    '--------------------------------------------------------------------------------
    Private Function GetFreeGeoID() As Integer

        ' Returns a slot for a new geometry: slot 0 when the list is empty, otherwise the first
        ' deleted slot, otherwise a new slot appended by growing the array by one. The slot always
        ' receives a fresh cGeometry, which resets any earlier WorldMatrix, Texture and MeshNum.
        ' That object starts with Deleted True until its Add method finishes. For example, slots
        ' [live, deleted, live] give 1.
        If _GeoNum = 0 Then
            _GeoNum += 1

            ReDim _Geo(0)
            _Geo(0) = New cGeometry
            Return 0
        End If

        Dim emptySlotFound As Boolean = False

        For i As Integer = 0 To _GeoNum - 1
            If _Geo(i).Deleted = True Then   'find a slot haden been deleted
                _Geo(i) = New cGeometry
                Return i
            End If
        Next

        _GeoNum += 1           'no dirty slot that has not deleted
        ' ReDim Preserve copies the whole array, so each append costs time in proportion to the
        ' slot count.
        ReDim Preserve _Geo(_GeoNum - 1)
        _Geo(_GeoNum - 1) = New cGeometry

        Return _GeoNum - 1

    End Function

    Private Function GetFree2DTextID() As Integer

        ' Same search as GetFreeGeoID, but a reused deleted slot keeps its old cText2D object and
        ' field values; only appended slots get a new object. The GetFree functions for lines,
        ' rays, 3D lines and 3D text below follow this same pattern.
        If _2DTextNum = 0 Then
            _2DTextNum += 1
            ReDim _2DText(0)
            _2DText(0) = New cText2D
            Return 0
        End If

        Dim emptySlotFound As Boolean = False

        For i As Integer = 0 To _2DTextNum - 1
            If _2DText(i).Deleted = True Then   'find a slot haden been deleted
                Return i
            End If
        Next

        _2DTextNum += 1           'no dirty slot that has not deleted
        ReDim Preserve _2DText(_2DTextNum - 1)
        _2DText(_2DTextNum - 1) = New cText2D

        Return _2DTextNum - 1

    End Function

    Private Function GetFreeLineID() As Integer

        If _LineNum = 0 Then
            _LineNum += 1
            ReDim _Line(0)
            _Line(0) = New cLine
            Return 0
        End If

        Dim emptySlotFound As Boolean = False

        For i As Integer = 0 To _LineNum - 1
            If _Line(i).Deleted = True Then   'find a slot haden been deleted
                Return i
            End If
        Next

        _LineNum += 1           'no dirty slot that has not deleted
        ReDim Preserve _Line(_LineNum - 1)
        _Line(_LineNum - 1) = New cLine

        Return _LineNum - 1

    End Function

    Private Function GetFreeRayID() As Integer

        If _RayNum = 0 Then
            _RayNum += 1
            ReDim _Ray(0)
            _Ray(0) = New cRay
            Return 0
        End If

        Dim emptySlotFound As Boolean = False

        For i As Integer = 0 To _RayNum - 1
            If _Ray(i).Deleted = True Then   'find a slot haden been deleted
                Return i
            End If
        Next

        _RayNum += 1           'no dirty slot that has not deleted
        ReDim Preserve _Ray(_RayNum - 1)
        _Ray(_RayNum - 1) = New cRay

        Return _RayNum - 1

    End Function

    Private Function GetFree3DLineID() As Integer

        If _3DLineNum = 0 Then
            _3DLineNum += 1
            ReDim _3DLine(0)
            _3DLine(0) = New c3DLine
            Return 0
        End If

        Dim emptySlotFound As Boolean = False

        For i As Integer = 0 To _3DLineNum - 1
            If _3DLine(i).Deleted = True Then   'find a slot haden been deleted
                Return i
            End If
        Next

        _3DLineNum += 1           'no dirty slot that has not deleted
        ReDim Preserve _3DLine(_3DLineNum - 1)
        _3DLine(_3DLineNum - 1) = New c3DLine

        Return _3DLineNum - 1

    End Function

    Private Function GetFreeSphereID() As Integer

        ' Unlike the functions above, no cSphere is created here. The caller must store an object
        ' in the returned slot before any field is touched, because an appended slot holds Nothing
        ' until then.
        If _SphereNum = 0 Then
            _SphereNum += 1
            ReDim _Sphere(0)
            Return 0
        End If

        Dim emptySlotFound As Boolean = False

        For i As Integer = 0 To _SphereNum - 1
            If _Sphere(i).Deleted = True Then   'find a slot haden been deleted
                Return i
            End If
        Next

        _SphereNum += 1           'no dirty slot that has not deleted
        ReDim Preserve _Sphere(_SphereNum - 1)

        Return _SphereNum - 1

    End Function

    Private Function GetFreeInteractiveSphereID() As Integer

        ' Same as GetFreeSphereID; AddNewInteractiveSphere stores the new object itself.
        If _InteractiveSphereNum = 0 Then
            _InteractiveSphereNum += 1
            ReDim _InteractiveSphere(0)
            Return 0
        End If

        Dim emptySlotFound As Boolean = False

        For i As Integer = 0 To _InteractiveSphereNum - 1
            If _InteractiveSphere(i).Deleted = True Then   'find a slot haden been deleted
                Return i
            End If
        Next

        _InteractiveSphereNum += 1           'no dirty slot that has not deleted
        ReDim Preserve _InteractiveSphere(_InteractiveSphereNum - 1)

        Return _InteractiveSphereNum - 1

    End Function

    Private Function GetFree3DTextID() As Integer

        If _3DTextNum = 0 Then
            _3DTextNum += 1
            ReDim _3DText(0)
            _3DText(0) = New cText3D
            Return 0
        End If

        For i As Integer = 0 To _3DTextNum - 1

            If _3DText(i).Deleted = True Then   'find a slot haden been deleted
                Return i
            End If

        Next

        _3DTextNum += 1           'no dirty slot that has not deleted
        ReDim Preserve _3DText(_3DTextNum - 1)
        _3DText(_3DTextNum - 1) = New cText3D

        Return _3DTextNum - 1

    End Function

    Private Function FindGeoID(ByVal geoName As String) As Integer


        ' Linear, case-insensitive name search over live slots; returns the first match or -1. The
        ' Add methods do not reject duplicate names, so a later entry with the same name is found
        ' only once the earlier ones are removed.
        For i As Integer = 0 To _GeoNum - 1
            If (LCase(geoName) = LCase(_Geo(i).Name)) And (_Geo(i).Deleted = False) Then
                Return i
            End If
        Next

        Return -1

    End Function

    Private Function Find2DTextID(ByVal Name2DText As String) As Integer

        ' Same lookup for 2D texts; the Find functions below differ only in the array they search.
        For i As Integer = 0 To _2DTextNum - 1

            If (LCase(Name2DText) = LCase(_2DText(i).Name)) And (_2DText(i).Deleted = False) Then
                Return i
            End If

        Next

        Return -1
    End Function

    Private Function FindLineID(ByVal NameLine As String) As Integer

        For i As Integer = 0 To _LineNum - 1

            If (LCase(NameLine) = LCase(_Line(i).Name)) And (_Line(i).Deleted = False) Then
                Return i
            End If

        Next

        Return -1
    End Function

    Private Function FindRayID(ByVal NameRay As String) As Integer

        For i As Integer = 0 To _RayNum - 1

            If (LCase(NameRay) = LCase(_Ray(i).Name)) And (_Ray(i).Deleted = False) Then
                Return i
            End If

        Next

        Return -1
    End Function

    Private Function Find3DLineID(ByVal Name As String) As Integer

        For i As Integer = 0 To _3DLineNum - 1

            If (LCase(Name) = LCase(_3DLine(i).Name)) And (_3DLine(i).Deleted = False) Then
                Return i
            End If

        Next

        Return -1
    End Function

    Private Function FindSphereID(ByVal Name As String) As Integer

        For i As Integer = 0 To _SphereNum - 1

            If (LCase(Name) = LCase(_Sphere(i).Name)) And (_Sphere(i).Deleted = False) Then
                Return i
            End If

        Next

        Return -1

    End Function

    Private Function FindInteractiveSphereID(ByVal Name As String) As Integer

        For i As Integer = 0 To _InteractiveSphereNum - 1

            If (LCase(Name) = LCase(_InteractiveSphere(i).Name)) And (_InteractiveSphere(i).Deleted = False) Then
                Return i
            End If

        Next

        Return -1

    End Function


    Private Function Find3DTextID(ByVal Name3DText As String) As Integer

        For i As Integer = 0 To _3DTextNum - 1

            If (LCase(Name3DText) = LCase(_3DText(i).Name)) And (_3DText(i).Deleted = False) Then
                Return i
            End If

        Next

        Return -1
    End Function

    Public Sub SetGeoVisibility(ByVal GeoName As String, ByVal Visibility As Boolean)
        Dim geoID As Integer

        ' Drawn only hides or shows the geometry. A hidden geometry is still found by name and
        ' still holds its slot, and IsOnObject skips it.
        geoID = FindGeoID(GeoName)
        If geoID <> -1 Then
            _Geo(geoID).Drawn = Visibility
        End If

    End Sub


    Public Sub Set2DTextVisibility(ByVal Name2DText As String, ByVal Visibility As Boolean)
        Dim geoID As Integer

        geoID = Find2DTextID(Name2DText)
        If geoID <> -1 Then
            _2DText(geoID).Drawn = Visibility
        End If

    End Sub


    Public Sub Set3DTextVisibility(ByVal Name3DText As String, ByVal Visibility As Boolean)
        Dim geoID As Integer

        geoID = Find3DTextID(Name3DText)

        If geoID <> -1 Then
            _3DText(geoID).Drawn = Visibility
        End If

    End Sub


    'Subroutine name: ResetD3DEngine
    'Function: Reset Direct3D Engine (Reset Device)
    'Created Date: 2005/8/2
    Public Sub ResetD3DEngine(ByVal Target As Control)
        ' Resets the device to the target's current client size. Zero back-buffer sizes in
        ' windowed mode make Direct3D take the window's client area. Afterwards the real client
        ' size is written back into d3dPP, so a later reset from d3dPP, as in AttemptRecovery,
        ' uses explicit dimensions. The aspect ratio becomes width / height; for example, 800x600
        ' gives 1.333.
        Dim ex As Exception
        Try

            d3dPP.BackBufferWidth = 0
            d3dPP.BackBufferHeight = 0

            D3DDev.Reset(New PresentParameters() {d3dPP})

            d3dPP.BackBufferWidth = Target.ClientSize.Width
            d3dPP.BackBufferHeight = Target.ClientSize.Height
            _AspectRatio = CSng(1 / (Target.ClientSize.Height / Target.ClientSize.Width))

            bDeviceLost = False

        Catch ex
            ' A failed reset marks the engine as both uninitialised and lost. Only
            ' initializeDevice sets bInitOkay back to True, so the wireframe setter throws until
            ' then.
            bInitOkay = False
            bDeviceLost = True
        End Try


    End Sub

    ''' <summary>
    ''' Creates the hardware device on adapter 0 for the target control. The back buffer format must
    ''' accept a 16-bit depth buffer, otherwise creation stops. Hardware vertex processing is used
    ''' when the adapter reports transform-and-lighting support, software processing otherwise, and
    ''' both carry the multithreaded flag. Any failure, including the depth check, ends in the same
    ''' generic exception with bInitOkay False and bDeviceLost True.
    ''' </summary>
    Private Sub initializeDevice(ByVal Target As Control, ByVal win As PresentParameters)
        Dim ex As Exception
        Dim Caps As Caps
        Dim Flags As Integer


        Try

            ' The same format is passed as the adapter format and the render-target format, so the
            ' check covers the back buffer format the caller asked for.
            If Manager.CheckDepthStencilMatch(0, DeviceType.Hardware, win.BackBufferFormat, win.BackBufferFormat, DepthFormat.D16) = True Then
                win.AutoDepthStencilFormat = DepthFormat.D16
                win.EnableAutoDepthStencil = True
            Else
                Throw (New Exception("Your hardware cannot support this depth buffer"))
            End If


            'Create Default Device
            Caps = Manager.GetDeviceCaps(0, DeviceType.Hardware)

            If Caps.DeviceCaps.SupportsHardwareTransformAndLight = True Then
                Flags = CreateFlags.HardwareVertexProcessing Or CreateFlags.MultiThreaded
            Else
                Flags = CreateFlags.SoftwareVertexProcessing Or CreateFlags.MultiThreaded
            End If

            D3DDev = New Device(0, DeviceType.Hardware, Target, CType(Flags, CreateFlags), New PresentParameters() {win})

            If D3DDev Is Nothing Then
                Throw (New Exception("Create D3D Device failed"))
            Else
                ' Depth testing is on for all drawing, and antialiased lines are off.
                D3DDev.RenderState.ZBufferEnable = True
                D3DDev.RenderState.AntiAliasedLineEnable = False

                bInitOkay = True
                bDeviceLost = False
            End If

        Catch ex
            bInitOkay = False
            bDeviceLost = True
            Throw (New Exception("Cound not initialize graphic engine"))
        End Try


    End Sub

    ''' <summary>
    ''' The setter applies the fill mode to the device at once, so the device must exist; the getter
    ''' reports the stored flag.
    ''' </summary>
    Public Property wireframe() As Boolean
        Get
            Return bRenderWireframe
        End Get
        Set(ByVal bValue As Boolean)

            If bInitOkay = False Then
                Throw New Exception("Device not initialized")
            End If

            bRenderWireframe = bValue

            If bValue = True Then
                D3DDev.RenderState.FillMode = FillMode.WireFrame
            Else
                D3DDev.RenderState.FillMode = FillMode.Solid
            End If
        End Set
    End Property

    'Function name: isDisplayModeOkay
    'Arguments: 
    '    iWidth, ex:800
    '    iHeight, ex:600
    '    iDepth, ex:16
    'Return value: True means a compatible resolution was found, False is opposite
    'Created date: 2006/7/17 
    'Function desciption: Check given resolution is supported by an adapter on the pc
    Public Shared Function isDisplayModeOkay(ByVal iWidth As Integer, ByVal iHeight As Integer, ByVal iDepth As Integer) As Boolean

        ' Depth 16 maps to R5G6B5 and depth 32 to X8R8G8B8; any other depth leaves dFormat at its
        ' default. The function returns True for the first adapter that lists a mode with that
        ' width and height in that format, whatever its refresh rate, and False otherwise. Both
        ' the exception thrown when nothing matches and any other exception are caught, so the
        ' function never throws.
        Dim dFormat As Format
        Dim x As AdapterInformation
        Dim y As DisplayMode

        Try

            Select Case iDepth
                Case 16
                    dFormat = Format.R5G6B5
                Case 32
                    dFormat = Format.X8R8G8B8
            End Select

            'Check each adapter for this resolution
            For Each x In Manager.Adapters

                For Each y In x.SupportedDisplayModes(dFormat)
                    If ((y.Width = iWidth) AndAlso (y.Height = iHeight)) Then
                        Return True
                    End If
                Next
            Next

            'no compatable resolution found 
            Throw New Exception("No compatable resolution was found")

        Catch e As Direct3DXException
            Return False

        Catch ex As Exception
            Return False

        End Try

    End Function

    'Function name: IsOnObject
    'Arguments: Pos System.Drawing.Point: 2D position on view
    'Return value: ID of interactive sphere you are clicking on
    'Created date: 2006/7/27 
    'Function desciption: Check if mouse click on a geometry
    Public Function IsOnObject(ByVal Pos As System.Drawing.Point) As Integer
        ' Picks the movable interactive sphere under a screen point, or returns -1. The point
        ' becomes a ray from the near plane (z 0) to the far plane (z 1). The ray is unprojected
        ' separately into each object's local space by passing that object's world matrix, so the
        ' untransformed mesh can be tested directly. Visible triangle-list geometries and spheres
        ' act only as blockers: if one of them is nearer than every interactive sphere hit, the
        ' result is -1.
        Dim StartV, EndV As Vector3
        Dim GeoID As Integer = -1
        Dim InteractiveID As Integer
        ' dist starts far beyond any real hit and holds the nearest hit found so far across all
        ' three passes.
        Dim dist As Double = 1.0E+20

        'Create Start and End vector (in screen coordinate)
        StartV = New Vector3(CSng(Pos.X), CSng(Pos.Y), 0)
        EndV = New Vector3(CSng(Pos.X), CSng(Pos.Y), 1)

        'Search for geometries
        If _GeoNum > 0 Then
            For i As Integer = 0 To _Geo.Length - 1
                If (_Geo(i).Deleted = False) AndAlso (_Geo(i).Drawn = True) Then
                    'Only trace for triangle list. Do yourself with other types
                    If _Geo(i).PrimType = PrimitiveType.TriangleList Then
                        Dim vStart As Vector3 = Vector3.Unproject(StartV, D3DDev.Viewport, D3DDev.Transform.Projection, D3DDev.Transform.View, _Geo(i).WorldMatrix)
                        Dim vEnd As Vector3 = Vector3.Unproject(EndV, D3DDev.Viewport, D3DDev.Transform.Projection, D3DDev.Transform.View, _Geo(i).WorldMatrix)
                        Dim vDirect As Vector3 = vEnd - vStart
                        vDirect.Normalize()

                        Dim hasHit As Boolean = False
                        Dim IntInfo As IntersectInformation
                        ' Every chunk mesh of a split geometry is tested. IntInfo.Dist is measured
                        ' along the normalised local-space direction, which equals world distance
                        ' when the world matrix has no scaling.
                        For j As Integer = 1 To _Geo(i).MeshNum
                            hasHit = _Geo(i).Mesh(j - 1).Intersect(vStart, vDirect, IntInfo)
                            If hasHit = True Then
                                If IntInfo.Dist < dist Then
                                    GeoID = i
                                    dist = IntInfo.Dist
                                End If
                            End If
                        Next
                    End If
                End If
            Next
        End If

        '(Ignore rays,lines and 3Dtexts)
        'Search for spheres
        Dim SphereID As Integer = -1
        If _SphereNum > 0 Then
            For i As Integer = 0 To _Sphere.Length - 1
                If (_Sphere(i).Deleted = False) AndAlso (_Sphere(i).Drawn = True) Then
                    Dim TransMatrix As Matrix = Matrix.Translation(_Sphere(i).Location)
                    Dim vStart As Vector3 = Vector3.Unproject(StartV, D3DDev.Viewport, D3DDev.Transform.Projection, D3DDev.Transform.View, TransMatrix)
                    Dim vEnd As Vector3 = Vector3.Unproject(EndV, D3DDev.Viewport, D3DDev.Transform.Projection, D3DDev.Transform.View, TransMatrix)
                    Dim vDirect As Vector3 = vEnd - vStart
                    vDirect.Normalize()

                    Dim hasHit As Boolean = False
                    Dim IntInfo As IntersectInformation

                    hasHit = _Sphere(i).MeshData.Intersect(vStart, vDirect, IntInfo)
                    If hasHit = True Then
                        If IntInfo.Dist < dist Then
                            ' A nearer sphere cancels any geometry hit, so at most one of the
                            ' three IDs is set at the end.
                            GeoID = -1
                            SphereID = i
                            dist = IntInfo.Dist
                        End If
                    End If
                End If
            Next
        End If

        'Search for interactive spheres
        InteractiveID = -1
        ' With no interactive spheres the method returns -1 before any MouseOnMe flag is updated
        ' or the scene is redrawn.
        If _InteractiveSphereNum = 0 Then
            Return InteractiveID
        End If


        For i As Integer = 0 To _InteractiveSphere.Length - 1
            ' Fixed spheres are never picked. Only Deleted is checked here, not Drawn.
            If (_InteractiveSphere(i).Deleted = False) AndAlso (_InteractiveSphere(i).MoveMode <> cInteractiveSphere.MoveModes.Fixed) Then
                Dim TransMatrix As Matrix = Matrix.Translation(_InteractiveSphere(i).Location)
                Dim vStart As Vector3 = Vector3.Unproject(StartV, D3DDev.Viewport, D3DDev.Transform.Projection, D3DDev.Transform.View, TransMatrix)
                Dim vEnd As Vector3 = Vector3.Unproject(EndV, D3DDev.Viewport, D3DDev.Transform.Projection, D3DDev.Transform.View, TransMatrix)
                Dim vDirect As Vector3 = vEnd - vStart
                vDirect.Normalize()

                Dim hasHit As Boolean = False
                Dim IntInfo As IntersectInformation

                hasHit = _InteractiveSphere(i).Geometry.MeshData.Intersect(vStart, vDirect, IntInfo)
                If hasHit = True Then
                    If IntInfo.Dist < dist Then
                        GeoID = -1
                        SphereID = -1
                        InteractiveID = i
                        dist = IntInfo.Dist
                    End If
                End If
            End If
        Next

        ' Every entry, deleted ones included, is cleared first, so at most one sphere ends up with
        ' MouseOnMe set.
        For i As Integer = 0 To _InteractiveSphere.Length - 1
            _InteractiveSphere(i).MouseOnMe = False
        Next
        If InteractiveID > -1 Then
            _InteractiveSphere(InteractiveID).MouseOnMe = True
        End If

        'Render the result
        Render()
        Return InteractiveID

    End Function

    'Function name: GetInteractiveSphere
    'Arguments: ID Integer or Name String
    'Return value: Pointer to interactive sphere
    'Created date: 2006/8/1 
    'Function desciption: Get a interactive sphere
    Public Function GetInteractiveSphere(ByVal ID As Integer) As cInteractiveSphere
        ' The bounds are checked against the array, not the count, and a deleted entry also gives
        ' Nothing. The returned object is the stored one, so changes made to it affect the scene.
        If ID < 0 OrElse ID > UBound(_InteractiveSphere) Then
            Return Nothing
        End If

        If _InteractiveSphere(ID).Deleted = True Then
            Return Nothing
        End If

        Return _InteractiveSphere(ID)
    End Function

    Public Function GetInteractiveSphere(ByVal Name As String) As cInteractiveSphere
        Dim ID As Integer

        ' A -1 from FindInteractiveSphereID fails the bounds check, so an unknown name gives
        ' Nothing.
        ID = FindInteractiveSphereID(Name)
        Return GetInteractiveSphere(ID)
    End Function


    'Function name: Unproject
    'Arguments: v Vector3
    'Return value: Vector3 position after processing
    'Created date: 2006/8/1 
    'Function desciption: Similar to stanard Project function in D3DX
    Public Function Unproject(ByVal v As Vector3, ByVal InteractiveID As Integer) As Vector3
        ' Unprojects a screen point (X and Y in pixels, Z from 0 at the near plane to 1 at the far
        ' plane) into the local space of an interactive sphere, that is, relative to its centre.
        ' Vector3 is a structure, so Return Nothing gives the zero vector, and an invalid or
        ' deleted ID returns (0,0,0).
        Dim FinalV As Vector3
        Dim tmat As Matrix

        If InteractiveID < 0 OrElse InteractiveID > UBound(_InteractiveSphere) Then
            Return Nothing
        End If

        If _InteractiveSphere(InteractiveID).Deleted = True Then
            Return Nothing
        End If


        tmat = Matrix.Translation(_InteractiveSphere(InteractiveID).Location)
        FinalV = Vector3.Unproject(v, D3DDev.Viewport, D3DDev.Transform.Projection, D3DDev.Transform.View, tmat)

        Return FinalV
    End Function


    Public Function Unproject(ByVal v As Vector3) As Vector3
        Dim FinalV As Vector3

        ' Same, but with an identity world, so the result is in world space.
        FinalV = Vector3.Unproject(v, D3DDev.Viewport, D3DDev.Transform.Projection, D3DDev.Transform.View, Matrix.Identity)
        Return FinalV
    End Function

    Private Function GetFaceNorminGeo(ByVal GeoID As Integer, ByVal MeshID As Integer, ByVal FaceIndex As Integer) As Vector3
        ' Returns the world-space unit normal of one face of one chunk mesh. The whole index
        ' buffer is read to get the face's three vertex indices, then the whole vertex buffer is
        ' read. The normal is (v1 - v0) x (v2 - v0); for example, (0,0,0), (1,0,0), (0,1,0) gives
        ' (0,0,1). If VertsFormat matches neither branch, no Return runs and the function yields
        ' the zero vector.
        Dim ibStream As GraphicsStream = _Geo(GeoID).Mesh(MeshID).IndexBuffer.Lock(0, 0, LockFlags.ReadOnly)
        Dim ib() As Short = CType(ibStream.Read(GetType(Short), New Integer() {_Geo(GeoID).Mesh(MeshID).NumberFaces * 3}), Short())
        Dim v0 As Integer = ib(FaceIndex * 3 + 0)
        Dim v1 As Integer = ib(FaceIndex * 3 + 1)
        Dim v2 As Integer = ib(FaceIndex * 3 + 2)
        _Geo(GeoID).Mesh(MeshID).IndexBuffer.Unlock()
        ibStream.Dispose()

        If (_Geo(GeoID).VertsFormat = (VertexFormats.PositionNormal Or VertexFormats.Diffuse)) Then
            Dim vbStream As GraphicsStream = _Geo(GeoID).Mesh(MeshID).VertexBuffer.Lock(0, 0, LockFlags.ReadOnly)
            Dim vb() As CustomVertex.PositionNormalColored = CType(vbStream.Read(GetType(CustomVertex.PositionNormalColored), New Integer() {_Geo(GeoID).Mesh(MeshID).NumberVertices}), CustomVertex.PositionNormalColored())
            Dim Direct_0_1, Direct_0_2 As Vector3

            Direct_0_1 = vb(v1).Position - vb(v0).Position
            Direct_0_2 = vb(v2).Position - vb(v0).Position
            _Geo(GeoID).Mesh(MeshID).VertexBuffer.Unlock()
            vbStream.Dispose()
            ' The normal follows the winding v0, v1, v2; swapping two vertices flips it.
            Dim vNorm As Vector3 = Vector3.Cross(Direct_0_1, Direct_0_2)

            'Check if the geometry has rotation. If so, the face norm should be synced to rotation also
            Dim ImatWorld As Matrix = _Geo(GeoID).WorldMatrix
            ' The normal is carried through the inverse transpose of the world matrix and then
            ' normalised. It is built from whichever of the two vertex layouts VertsFormat names.
            ImatWorld.Invert()
            ImatWorld = Matrix.TransposeMatrix(ImatWorld)
            vNorm.TransformNormal(ImatWorld)
            vNorm.Normalize()
            Return vNorm

        ElseIf (_Geo(GeoID).VertsFormat = (VertexFormats.Position Or VertexFormats.Diffuse)) Then
            Dim vbStream As GraphicsStream = _Geo(GeoID).Mesh(MeshID).VertexBuffer.Lock(0, 0, LockFlags.ReadOnly)
            Dim vb() As CustomVertex.PositionColored = CType(vbStream.Read(GetType(CustomVertex.PositionColored), New Integer() {_Geo(GeoID).Mesh(MeshID).NumberVertices}), CustomVertex.PositionColored())
            Dim Direct_0_1, Direct_0_2 As Vector3

            Direct_0_1 = vb(v1).Position - vb(v0).Position
            Direct_0_2 = vb(v2).Position - vb(v0).Position
            _Geo(GeoID).Mesh(MeshID).VertexBuffer.Unlock()
            vbStream.Dispose()
            Dim vNorm As Vector3 = Vector3.Cross(Direct_0_1, Direct_0_2)

            'Check if the geometry has rotation. If so, the face norm should be synced to rotation also
            Dim ImatWorld As Matrix = _Geo(GeoID).WorldMatrix
            ImatWorld.Invert()
            ImatWorld = Matrix.TransposeMatrix(ImatWorld)
            vNorm.TransformNormal(ImatWorld)
            vNorm.Normalize()
            Return vNorm

        End If


    End Function

    Private Function GetFaceNorminMesh(ByVal TargetMesh As Mesh, ByVal FaceIndex As Integer) As Vector3
        ' Works like GetFaceNorminGeo for a bare mesh whose vertices are read as
        ' PositionNormalColored, but with no world transform and no normalising. The length is
        ' twice the face area: the triangle (0,0,0), (1,0,0), (0,1,0) gives (0,0,1), of length 1
        ' for an area of 0.5.
        Dim ibStream As GraphicsStream = TargetMesh.IndexBuffer.Lock(0, 0, LockFlags.ReadOnly)
        Dim ib() As Short = CType(ibStream.Read(GetType(Short), New Integer() {TargetMesh.NumberFaces * 3}), Short())
        Dim v0 As Integer = ib(FaceIndex * 3 + 0)
        Dim v1 As Integer = ib(FaceIndex * 3 + 1)
        Dim v2 As Integer = ib(FaceIndex * 3 + 2)
        TargetMesh.IndexBuffer.Unlock()
        ibStream.Dispose()

        Dim vbStream As GraphicsStream = TargetMesh.VertexBuffer.Lock(0, 0, LockFlags.ReadOnly)
        Dim vb() As CustomVertex.PositionNormalColored = New CustomVertex.PositionNormalColored(TargetMesh.NumberVertices - 1) {}
        For i As Integer = 0 To UBound(vb)
            vb(i) = CType(vbStream.Read(GetType(CustomVertex.PositionNormalColored)), CustomVertex.PositionNormalColored)
        Next

        Dim Direct_0_1 As Vector3 = vb(v1).Position - vb(v0).Position
        Dim Direct_0_2 As Vector3 = vb(v2).Position - vb(v0).Position
        TargetMesh.VertexBuffer.Unlock()
        vbStream.Dispose()

        Dim vNorm As Vector3 = Vector3.Cross(Direct_0_1, Direct_0_2)

        Return vNorm
    End Function

    Public Function TransformMesh(ByVal OriginalMesh As Mesh, ByVal TransformMatrix As Matrix) As Mesh
        ' Returns a new mesh with every vertex position transformed by TransformMatrix. Normals
        ' are copied unchanged. The original mesh is left untouched and undisposed, so the caller
        ' owns both meshes. ReadMeshBuffer fills the arrays, and the vertices are used as
        ' PositionNormalColored.
        Dim IndexBuff() As Short = Nothing
        Dim VertBuff() As CustomVertex.PositionNormalColored = Nothing
        Dim NewMesh As Mesh

        ReadMeshBuffer(OriginalMesh, IndexBuff, VertBuff)

        'Transform the vertices
        For j As Integer = 0 To VertBuff.Length - 1
            ' TransformCoordinate divides by the resulting w, so projective matrices also give
            ' proper 3D points.
            VertBuff(j).Position = Vector3.TransformCoordinate(VertBuff(j).Position, TransformMatrix)
        Next

        'Create a new mesh with those infor
        NewMesh = New Mesh(IndexBuff.Length / 3, VertBuff.Length, MeshFlags.Managed, VertexFormats.PositionNormal Or VertexFormats.Diffuse, D3DDev)
        NewMesh.IndexBuffer.SetData(IndexBuff, 0, LockFlags.None)
        NewMesh.VertexBuffer.SetData(VertBuff, 0, LockFlags.None)

        Return NewMesh
    End Function

    Public Sub test()

    End Sub

    Private Sub RemoveClosePoints(ByRef ib() As Short, ByRef vb() As CustomVertex.PositionNormalColored)
        ' Welds vertices closer than 0.1 by repointing indices rather than deleting vertices: each
        ' vertex's references move to the first later vertex within range. Chains collapse toward
        ' the end. With x = 0, 0.05 and 0.1, references to vertex 0 move to 1 and then, when i
        ' reaches 1, on to 2, even though 0 and 2 are exactly 0.1 apart. vb itself is not changed.
        ' The nested loops cost the vertex count squared times the index count.
        Dim v1, v2 As Vector3

        For i As Integer = 0 To vb.Length - 2
            v1 = vb(i).Position
            For j As Integer = i + 1 To vb.Length - 1
                v2 = vb(j).Position
                If (v1 - v2).Length() < 0.1 Then
                    For k As Integer = 0 To ib.Length - 1
                        If ib(k) = i Then
                            ib(k) = CShort(j)
                        End If
                    Next
                End If
            Next
        Next
    End Sub

    Public Shared Function GetDirectXVersion() As System.Version
        ' Reads the Version string under HKLM\SOFTWARE\Microsoft\DirectX and parses it as a
        ' System.Version. A missing key or value, or an unparsable string, ends in the catch and
        ' returns Nothing. The key is closed whenever it was opened.
        Dim ver As Integer = 0
        Dim key As Microsoft.Win32.RegistryKey
        Dim subkey As String = "SOFTWARE\Microsoft\DirectX"

        key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(subkey)

        Try
            Dim strVersion As String = CType(key.GetValue("Version"), String)
            Dim sysVersion As New System.Version(strVersion)
            Return sysVersion
        Catch ex As Exception
            Return Nothing
        Finally
            If Not key Is Nothing Then key.Close()
        End Try

    End Function

    #Region "Object Classes"
    ''' <summary>
    ''' One 2D text entry. A fresh object has both Deleted and Drawn False, because neither field
    ''' has an initialiser.
    ''' </summary>
    Public Class cText2D
        Public Name As String
        Public TextString As String
        Public fontOBJ As Direct3D.Font
        Public ShowMode As Text2DShowMode
        Public Location As Vector3
        Public TextColor As System.Drawing.Color
        Public Deleted As Boolean
        Public Drawn As Boolean


        ''' <summary>
        ''' Abs2DScreen reads Location X and Y as pixels, Rel2DScreen as fractions of the viewport
        ''' size, and Abs3DSpace as a world point projected each time the text is drawn.
        ''' </summary>
        Public Enum Text2DShowMode
            Abs2DScreen
            Rel2DScreen
            Abs3DSpace
        End Enum
    End Class

    ''' <summary>
    ''' One 3D text entry: its mesh, its own material and the full world transform that Draw3DText
    ''' sets before drawing.
    ''' </summary>
    Public Class cText3D
        Public Name As String
        Public TextMesh As Mesh
        Public MeshMaterial As Material
        Public TransformMatrix As Matrix
        Public Deleted As Boolean
        Public Drawn As Boolean
    End Class

    ''' <summary>
    ''' One geometry slot. Triangle lists live in Mesh, one element per chunk and MeshNum elements
    ''' in all; line lists live in vb. Because mDeleted starts True, a new object counts as a free
    ''' slot until its Add method clears the flag.
    ''' </summary>
    Public Class cGeometry
        Public WorldMatrix As Matrix = Matrix.Identity
        Public Texture As Texture
        Public PrimType As PrimitiveType
        Public VertsFormat As VertexFormats
        Public vb As VertexBuffer
        Public PrimNum As Integer
        Public Name As String
        Private mDeleted As Boolean = True
        Public Drawn As Boolean = True
        Public Color As System.Drawing.Color
        Public Mesh() As Mesh
        Public MeshNum As Integer = 1
        Public Property Deleted() As Boolean
            Get
                Return mDeleted
            End Get
            Set(ByVal bValue As Boolean)
                mDeleted = bValue
                ' Deleting drops the Texture and Mesh references; setting the flag back to False
                ' does not restore them.
                If (mDeleted = True) Then
                    Texture = Nothing
                    Mesh = Nothing
                End If
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A line strip kept as plain vectors; a new object starts deleted and visible.
    ''' </summary>
    Public Class cLine
        Public Name As String
        Public LineWidth As Integer = 1
        Public LineColor As System.Drawing.Color
        Public LineVectors() As Vector3
        Public Deleted As Boolean = True
        Public Drawn As Boolean = True
    End Class

    ''' <summary>
    ''' A ray drawn from a vertex buffer as a strip of LineNum segments.
    ''' </summary>
    Public Class cRay
        Public WorldMatrix As Matrix = Matrix.Identity
        Public Name As String
        Public RayWidth As Integer = 1
        Public RayColor As System.Drawing.Color
        Public vb As VertexBuffer
        Public LineNum As Integer
        Public Deleted As Boolean = True
        Public Drawn As Boolean = True
    End Class

    ''' <summary>
    ''' A line list in a vertex buffer; LineNum is the number of vertex pairs.
    ''' </summary>
    Public Class c3DLine
        Public WorldMatrix As Matrix = Matrix.Identity
        Public Name As String
        Public Color As System.Drawing.Color
        Public vb As VertexBuffer
        Public LineNum As Integer
        Public Deleted As Boolean = True
        Public Drawn As Boolean = True
    End Class

    ''' <summary>
    ''' A pickable sphere whose MoveMode says along which axes it may move; IsOnObject never picks
    ''' Fixed spheres. It owns one cSphere, built in the constructor, whose mesh IsOnObject tests,
    ''' and IsOnObject sets MouseOnMe on the sphere under the cursor.
    ''' </summary>
    Public Class cInteractiveSphere

        Public Enum MoveModes
            Fixed           'Can not move
            AlongX          'Can only move along X Axis
            AlongY          'Can only move along Y Axis
            AlongZ          'Can only move along Z Axis
            Free            'Can move anywhere
        End Enum

        'Basic Properties
        Private mName As String
        Private mLocation As Vector3
        Private mRadius As Double = 1.0
        Private mObject As cSphere
        Private mMoveMode As MoveModes = MoveModes.Fixed
        Private mColor As System.Drawing.Color = Color.White
        Private mHighlightColor As System.Drawing.Color = Color.Red
        Private mDeleted As Boolean = False
        Private mSphere As cSphere


        'Control
        Public MouseOnMe As Boolean = False

        Public Property Name() As String
            Get
                Return mName
            End Get
            Set(ByVal Value As String)
                mName = Value
            End Set
        End Property

        Public Property Location() As Vector3
            Get
                Return mLocation
            End Get
            Set(ByVal Value As Vector3)
                mLocation = Value
            End Set
        End Property

        Public Property Radius() As Double
            Get
                Return mRadius
            End Get
            Set(ByVal Value As Double)
                ' Only the stored value changes; the picking mesh in Geometry keeps the radius it
                ' was built with.
                mRadius = Value
            End Set
        End Property

        Public Property DisplayColor() As System.Drawing.Color
            Get
                Return mColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                mColor = Value
            End Set
        End Property

        Public Property HighlightColor() As System.Drawing.Color
            Get
                Return mHighlightColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                mHighlightColor = Value
            End Set
        End Property

        Public Property Deleted() As Boolean
            Get
                Return mDeleted
            End Get
            Set(ByVal Value As Boolean)
                ' Setting True disposes the picking mesh; setting False does not rebuild it.
                mDeleted = Value
                If (mDeleted = True) Then
                    mSphere.MeshData.Dispose()
                End If
            End Set
        End Property

        Public Property MoveMode() As MoveModes
            Get
                Return mMoveMode
            End Get
            Set(ByVal Value As MoveModes)
                mMoveMode = Value
            End Set
        End Property

        Public ReadOnly Property Geometry() As cSphere
            Get
                Return mSphere
            End Get
        End Property

        ''' <summary>
        ''' Sets mDeleted directly rather than through Deleted, so no disposal runs. It builds the
        ''' sphere from the given name and radius with 10 slices and 10 stacks.
        ''' </summary>
        Public Sub New(ByVal Dev As Device, ByVal Name As String, ByVal Location As Vector3, ByVal Radius As Double, ByVal DisplayColor As System.Drawing.Color, ByVal HighlightColor As System.Drawing.Color)
            mName = Name
            mLocation = Location
            mRadius = Radius
            mColor = DisplayColor
            mHighlightColor = HighlightColor
            mDeleted = False

            'Create sphere
            mSphere = New cSphere(Dev, Name, CSng(Radius), 10, 10)

        End Sub

       
    End Class

    ''' <summary>
    ''' A sphere mesh plus its placement. MeshData is centred on the origin, and Location is applied
    ''' separately as a translation, as IsOnObject does.
    ''' </summary>
    Public Class cSphere
        Public MeshData As Mesh
        Private mName As String     'Name of this geo
        Private mDrawn As Boolean   'display flag
        Private mRadius As Single   'Radius of sphere
        Private mSlices As Integer  'Slices of sphere
        Private mStacks As Integer  'Stacks of sphere
        Private md3dDevice As Device        'Current d3ddevice
        Private mLocation As Vector3        'Center of sphere
        Public Deleted As Boolean
        Public DisplayColor As System.Drawing.Color

        Public Property Drawn() As Boolean
            Get
                Return mDrawn
            End Get
            Set(ByVal Value As Boolean)
                mDrawn = Value
            End Set
        End Property

        Public Property Radius() As Single
            Get
                Return mRadius
            End Get
            Set(ByVal Value As Single)
                mRadius = Value
                ' Radius, Slices and Stacks each dispose MeshData and rebuild it from all three
                ' current values. MeshData must therefore already exist and md3dDevice must be
                ' set.
                MeshData.Dispose()
                MeshData = Mesh.Sphere(md3dDevice, mRadius, mSlices, mStacks)
            End Set
        End Property

        Public Property Slices() As Integer
            Get
                Return mSlices
            End Get
            Set(ByVal Value As Integer)
                mSlices = Value
                MeshData.Dispose()
                MeshData = Mesh.Sphere(md3dDevice, mRadius, mSlices, mStacks)
            End Set
        End Property

        Public Property Stacks() As Integer
            Get
                Return mStacks
            End Get
            Set(ByVal Value As Integer)
                mStacks = Value
                MeshData.Dispose()
                MeshData = Mesh.Sphere(md3dDevice, mRadius, mSlices, mStacks)
            End Set
        End Property

        Public Property Location() As Vector3
            Get
                Return mLocation
            End Get
            Set(ByVal Value As Vector3)
                ' Moving a sphere only stores the new centre; the mesh is not rebuilt.
                mLocation = Value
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

       
    End Class
    #End Region

End Class
