Public Class ctrlBitmapButtons
    Public Enum SizeModes
        Zoom = 0
        Stretch = 1
    End Enum

    Public Event ClickOnLayer(ByVal LayerName As String)
    Public Event DblClickOnLayer(ByVal LayerName As String)

    ''' <summary>
    ''' mLayer and mDeleted are parallel arrays of equal length. A slot flagged in mDeleted is
    ''' skipped when drawing, hit testing and looking up names.
    ''' </summary>
    Private mLayer() As clsLayerData
    Private mDeleted() As Boolean
    Private mBG As Bitmap
    ''' <summary>
    ''' -1 means no layer is under the mouse. Otherwise this is an index into mLayer.
    ''' </summary>
    Private mMouseOnID As Integer = -1
    Private mActivated As Boolean = False
    Private mBackColor As Color
    Private mColorKey As Color
    ''' <summary>
    ''' Canvas size in design units. Layer locations and bitmaps use these units and are scaled to
    ''' the control size. A zero value makes the scale factors infinite.
    ''' </summary>
    Private mWidth As Integer = 100
    Private mHeight As Integer = 100
    Private mSizeMode As SizeModes = SizeModes.Zoom

    ''' <summary>
    ''' The setter does not rebuild the background. The new size only takes effect at the next
    ''' rebuild.
    ''' </summary>
    Public Property CampusSize() As Size
        Get
            CampusSize = New Size(mWidth, mHeight)
        End Get
        Set(ByVal value As Size)
            mWidth = value.Width
            mHeight = value.Height
        End Set
    End Property

    ''' <summary>
    ''' Hides the inherited BackColor. Paint uses this colour to fill every area not covered by a
    ''' layer.
    ''' </summary>
    Public Shadows Property BackColor() As Color
        Get
            BackColor = mBackColor
        End Get
        Set(ByVal Value As Color)
            mBackColor = Value
            CreateBG()
            Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Pixels of exactly this colour become transparent when layers are composed and when the
    ''' canvas is painted. Setting it does not rebuild the background.
    ''' </summary>
    Public Property ColorKey() As Color
        Get
            ColorKey = mColorKey
        End Get
        Set(ByVal Value As Color)
            mColorKey = Value
        End Set
    End Property

    Public Property SizeMode() As SizeModes
        Get
            Return mSizeMode
        End Get
        Set(ByVal Value As SizeModes)
            If mSizeMode = Value Then Exit Property
            mSizeMode = Value
            CreateBG()
            Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Names are not checked for duplicates. Lookups ignore case and return the lowest index, so a
    ''' later layer with the same name cannot be reached by name. Each layer needs the bitmaps for
    ''' every state it can show before the background is built.
    ''' </summary>
    Public Sub AddLayer(ByVal LayerName As String, ByVal Origin As Point)
        Dim ID As Integer = GetLayerID()
        mLayer(ID).Name = LayerName
        mLayer(ID).Location = Origin
    End Sub

    Public Sub SetLayerDisabledBitmap(ByVal LayerName As String, ByVal BM As Bitmap)
        Dim ID As Integer = GetLayerID(LayerName)
        If ID = -1 Then Exit Sub
        mLayer(ID).DisabledBitmap = BM
    End Sub

    Public Sub SetLayerOnBitmapLow(ByVal LayerName As String, ByVal BM As Bitmap)
        Dim ID As Integer = GetLayerID(LayerName)
        If ID = -1 Then Exit Sub
        mLayer(ID).OnBitmapLow = BM
    End Sub

    Public Sub SetLayerOnBitmapHigh(ByVal LayerName As String, ByVal BM As Bitmap)
        Dim ID As Integer = GetLayerID(LayerName)
        If ID = -1 Then Exit Sub
        mLayer(ID).OnBitmapHigh = BM

    End Sub

    Public Sub SetLayerOffBitmapLow(ByVal LayerName As String, ByVal BM As Bitmap)
        Dim ID As Integer = GetLayerID(LayerName)
        If ID = -1 Then Exit Sub
        mLayer(ID).OffBitmapLow = BM
    End Sub

    Public Sub SetLayerOffBitmapHigh(ByVal LayerName As String, ByVal BM As Bitmap)
        Dim ID As Integer = GetLayerID(LayerName)
        If ID = -1 Then Exit Sub
        mLayer(ID).OffBitmapHigh = BM
    End Sub

    Public Sub SetLayerControlMask(ByVal LayerName As String, ByVal BM As Bitmap)
        Dim ID As Integer = GetLayerID(LayerName)
        If ID = -1 Then Exit Sub
        mLayer(ID).ControlMask = BM
    End Sub

    Public Sub SetLayerEnabled(ByVal LayerName As String)
        Dim ID As Integer = GetLayerID(LayerName)
        If ID = -1 Then Exit Sub
        mLayer(ID).Enabled = True
    End Sub

    Public Sub SetLayerDisabled(ByVal LayerName As String)
        Dim ID As Integer = GetLayerID(LayerName)
        If ID = -1 Then Exit Sub
        mLayer(ID).Enabled = False
    End Sub

    ''' <summary>
    ''' Builds the background before enabling painting and hit testing. Until then, Paint draws
    ''' nothing and MouseMove tracks nothing.
    ''' </summary>
    Public Sub Activate()
        CreateBG()
        mActivated = True
    End Sub

    Public Sub Deactivate()
        mActivated = False
    End Sub

    Public Sub SetLayerStatus(ByVal LayerName As String, ByVal Status As Boolean)
        Dim ID As Integer = GetLayerID(LayerName)
        If ID = -1 Then Exit Sub
        mLayer(ID).Status = Status
        CreateBG()
        Refresh()
    End Sub

    ''' <summary>
    ''' An unknown name also returns False, which looks the same as a layer that is off.
    ''' </summary>
    Public Function GetLayerStatus(ByVal LayerName As String) As Boolean
        Dim ID As Integer = GetLayerID(LayerName)
        If ID = -1 Then Return False
        Return mLayer(ID).Status
    End Function

    Public Function IsLayerEnabled(ByVal LayerName As String) As Boolean
        Dim ID As Integer = GetLayerID(LayerName)
        If ID = -1 Then Return False
        Return mLayer(ID).Enabled
    End Function

    Public Sub SetLayerToggleMode(ByVal LayerName As String, ByVal Toggled As Boolean)
        Dim ID As Integer = GetLayerID(LayerName)
        If ID = -1 Then Exit Sub
        mLayer(ID).Toggled = Toggled
    End Sub

    Public Function GetLayerToggleMode(ByVal LayerName As String) As Boolean
        Dim ID As Integer = GetLayerID(LayerName)
        If ID = -1 Then Return False
        Return mLayer(ID).Toggled
    End Function

    Private Function GetLayerID() As Integer
        ' Returns an ID for a new layer
        ' It may be a new layer, or it may reuse the ID of a deleted layer

        If mLayer Is Nothing Then
            ' Both arrays start together so that they keep the same length.
            ReDim mLayer(0)
            mLayer(0) = New clsLayerData
            ReDim mDeleted(0)
            mDeleted(0) = False
            Return 0
        Else
            ' A reused slot keeps its old clsLayerData object. AddLayer overwrites only Name and
            ' Location.
            For n As Integer = 0 To mLayer.Length - 1
                If mDeleted(n) = True Then
                    ' An deleted layer was found
                    mDeleted(n) = False
                    Return n
                End If
            Next

            ' No empty space was found; resizing
            ReDim Preserve mLayer(mLayer.Length)
            ' ReDim to the old length adds one element. For example, length 3 becomes length 4,
            ' and the new index is 3.
            mLayer(mLayer.Length - 1) = New clsLayerData
            ReDim Preserve mDeleted(mDeleted.Length)
            mDeleted(mDeleted.Length - 1) = False
            Return mDeleted.Length - 1
        End If
    End Function

    Private Function GetLayerID(ByVal LayerName As String) As Integer
        If mLayer Is Nothing Then Return -1
        For n As Integer = 0 To mLayer.Length - 1
            If LCase(mLayer(n).Name) = LCase(LayerName) And mDeleted(n) = False Then
                Return n
            End If
        Next
        Return -1
    End Function

    Private Sub CreateBG()
        ' Loops through all layers and creates the background

        ' A control of no width or height (docked in a minimized form) keeps its background until
        ' a resize gives it a size again.
        If mLayer Is Nothing OrElse Width = 0 OrElse Height = 0 Then Exit Sub

        ' The background is sized to the control and rebuilt whole on every state or hover change.
        If mBG IsNot Nothing Then mBG.Dispose()
        mBG = New Bitmap(Width, Height)
        Dim BM As Bitmap
        Dim g As Graphics
        Dim ImX As Integer = 0
        Dim ScaleX As Double
        Dim ImY As Integer = 0
        Dim ScaleY As Double

        ' Example: a 341x363 control with a 100x100 canvas gives scales of 3.41 and 3.63. Zoom
        ' uses 3.41 for both, with ImX 0 and ImY (363-341)/2 = 11.
        Select Case mSizeMode
            Case SizeModes.Stretch
                ScaleX = mBG.Width / mWidth
                ScaleY = mBG.Height / mHeight
            Case SizeModes.Zoom
                ScaleX = mBG.Width / mWidth
                ScaleY = mBG.Height / mHeight
                Dim s As Double = Math.Min(ScaleX, ScaleY)
                ScaleX = s : ScaleY = s
                ImX = (mBG.Width - mWidth * ScaleX) / 2
                ImY = (mBG.Height - mHeight * ScaleY) / 2
        End Select
        g = Graphics.FromImage(mBG)
        ' Layers are drawn in index order, so higher indexes paint on top.
        For n As Integer = 0 To mLayer.Length - 1
            If mDeleted(n) = True Then Continue For
            With mLayer(n)
                ' A disabled layer always shows DisabledBitmap and never highlights.
                If .Enabled Then
                    If .Status Then
                        If mMouseOnID = n Then
                            BM = mLayer(n).OnBitmapHigh
                        Else
                            BM = mLayer(n).OnBitmapLow
                        End If
                    Else
                        If mMouseOnID = n Then
                            BM = mLayer(n).OffBitmapHigh
                        Else
                            BM = mLayer(n).OffBitmapLow
                        End If
                    End If
                Else
                    BM = mLayer(n).DisabledBitmap
                End If

                ' Draw the bitmap
                Dim imgAttr As New Imaging.ImageAttributes
                imgAttr.SetColorKey(mColorKey, mColorKey)
                ' Both position and size are scaled, and then rounded to whole pixels.
                g.DrawImage(BM, New Rectangle(New Point(ImX + mLayer(n).Location.X * ScaleX, ImY + mLayer(n).Location.Y * ScaleY), New Size(BM.Size.Width * ScaleX, BM.Size.Height * ScaleY)), 0, 0, BM.Width, BM.Height, GraphicsUnit.Pixel, imgAttr)
                imgAttr.Dispose()

            End With
        Next
        g.Dispose()
    End Sub

    Private Sub ctrlBitmapButtons_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        ' Acts on the layer found by the last MouseMove, not on e.Location.
        If mMouseOnID = -1 Then Exit Sub

        ' The event is raised after the repaint, so a handler reading the status sees the new
        ' value. Clicking a non-toggle layer that is already on raises nothing.
        If mLayer(mMouseOnID).Toggled Then
            mLayer(mMouseOnID).Status = Not mLayer(mMouseOnID).Status
            CreateBG()
            Refresh()
            RaiseEvent ClickOnLayer(mLayer(mMouseOnID).Name)
        Else
            If mLayer(mMouseOnID).Status = False Then
                mLayer(mMouseOnID).Status = True
                CreateBG()
                Refresh()
                RaiseEvent ClickOnLayer(mLayer(mMouseOnID).Name)
            End If
        End If
    End Sub

    Private Sub ctrlBitmapButtons_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDoubleClick

    End Sub

    ''' <summary>
    ''' Clears the hover so that no highlight remains after the mouse leaves.
    ''' </summary>
    Private Sub ctrlBitmapButtons_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        mMouseOnID = -1
        CreateBG()
        Refresh()
    End Sub

    Private Sub ctrlBitmapButtons_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Dim ID As Integer

        ' This assume that no control areas of different layers overlap
        ' How do we handle overlapping? If the X-Y coordinate control returns true for different the 
        ' one in top is selected first.

        ' Loops through all layers and checks if the Point is on the Layer
        ' It also checks if the layer can receive clicks (If not disabled)

        If mActivated = False Then
            mMouseOnID = -1
            Exit Sub
        End If

        If mLayer Is Nothing Then
            mMouseOnID = -1
            Exit Sub
        End If

        Dim ImX As Integer
        ' This scaling must match CreateBG, otherwise the highlighted areas and the drawn buttons
        ' would not line up.
        Dim ScaleX As Double = Me.Width / mWidth
        Dim ImY As Integer
        Dim ScaleY As Double = Me.Height / mHeight

        ImX = 0 : ImY = 0
        Select Case mSizeMode
            Case SizeModes.Stretch

            Case SizeModes.Zoom
                ' Zoom
                Dim s As Double = Math.Min(ScaleX, ScaleY)
                ScaleX = s : ScaleY = s
                ImX = (Me.Width - mWidth * ScaleX) / 2
                ImY = (Me.Height - mHeight * ScaleY) / 2
        End Select

        ' Scans from the top drawn layer down, so the topmost enabled layer whose mask is hit
        ' wins.
        For n As Integer = mLayer.Length - 1 To 0 Step -1
            If mDeleted(n) = False Then
                If mLayer(n).Enabled Then
                    ' How do we handle the case when the bitmaps overlap? (Then several controls have the same mask?)
                    ' The solution I see is to make sure that you do not have two bitmaps on eachother when you load them in mForm
                    ' The other, more complicated solution, is to make the system check for mask on all layers and pick the one 
                    ' that is "most likely to be clicked", the top one. Right now, we check mask starting with the top layer and 
                    ' and return control of the first found layer (that layer may not be the top layer).

                    If mLayer(n).IsOnControlArea(e.Location, ScaleX, ScaleY, ImX, ImY) Then
                        ' Rebuilds only when the hovered layer changes, not on every mouse move.
                        If mMouseOnID <> n Then
                            mMouseOnID = n
                            CreateBG()
                            Refresh()
                            Exit Sub
                        End If
                        Exit Sub
                    End If
                End If
            End If
        Next
        ' No layer was hit, so any highlight is removed.
        If mMouseOnID <> -1 Then
            mMouseOnID = -1
            CreateBG()
            Refresh()
        End If
    End Sub

    Private Sub ctrlBitmapButtons_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim gg As Graphics
        Dim bg As Bitmap

        ' This should be the last thing that is done. This routine draws the bitmap on the menu

        If mBG Is Nothing Then Exit Sub
        ' Composes onto a bitmap cleared with mBackColor, so keyed and empty canvas areas show the
        ' back colour.
        If mActivated = False Then Exit Sub
        gg = e.Graphics
        bg = New Bitmap(Me.Width, Me.Height)
        Dim g As Graphics = Graphics.FromImage(bg)
        g.Clear(mBackColor)

        ' Draw the bitmap
        Dim imgAttr As New Imaging.ImageAttributes
        imgAttr.SetColorKey(mColorKey, mColorKey)
        g.DrawImage(mBG, New Rectangle(0, 0, mBG.Width, mBG.Height), 0, 0, mBG.Width, mBG.Height, GraphicsUnit.Pixel, imgAttr)
        gg.DrawImage(bg, 0, 0)
        imgAttr.Dispose()
        g.Dispose()
        bg.Dispose()
    End Sub

    Private Sub ctrlBitmapButtons_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub ctrlBitmapButtons_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Loops through all layers and creates the background
        CreateBG()
        ' The background is sized to the control, so it must be rebuilt after every resize.
        Refresh()
    End Sub

End Class
