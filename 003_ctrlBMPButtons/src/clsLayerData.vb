''' <summary>
''' Holds one button layer of a bitmap-button control: its name, its origin on the design canvas, a
''' hit-test mask, on and off bitmaps in low and high variants, a disabled bitmap, and state flags.
''' Each bitmap setter hands off to ReplaceWithClone, so the layer keeps its own copies and frees
''' each one it replaces. IsOnControlArea undoes the owner's scaling and centering offset to turn a
''' control point into a mask pixel, and reports a hit when that pixel lies inside the mask and is
''' not black.
''' </summary>
Public Class clsLayerData
    Private mName As String
    Private mLocation As Point
    Private mControlMask As Bitmap
    Private mOnBitmapLow As Bitmap
    Private mOnBitmapHigh As Bitmap
    Private mOffBitmapLow As Bitmap
    Private mOffBitmapHigh As Bitmap
    Private mDisabledBitmap As Bitmap
    Private mEnableClick As Boolean
    Private mEnableDblClick As Boolean
    Private mEnableHighlight As Boolean
    ''' <summary>
    ''' Picks the On or Off bitmap pair when the owner draws. With Toggled set, a click flips it;
    ''' otherwise a click only turns it on.
    ''' </summary>
    Private mStatus As Boolean
    Private mEnabled As Boolean
    Private mToggled As Boolean

    Public Property Name() As String
        Get
            Name = mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    Public Property Location() As Point
        Get
            Location = mLocation
        End Get
        Set(ByVal Value As Point)
            mLocation = Value
        End Set
    End Property

    Public Property ControlMask() As Bitmap
        Get
            ControlMask = mControlMask
        End Get
        Set(ByVal Value As Bitmap)
            ' Value must not be Nothing, since it is cloned; later edits to the caller's bitmap do
            ' not reach the stored mask.
            ReplaceWithClone(mControlMask, Value)
        End Set
    End Property

    Public Property OnBitmapLow() As Bitmap
        Get
            OnBitmapLow = mOnBitmapLow
        End Get
        Set(ByVal Value As Bitmap)
            ReplaceWithClone(mOnBitmapLow, Value)
        End Set
    End Property

    Public Property OnBitmapHigh() As Bitmap
        Get
            OnBitmapHigh = mOnBitmapHigh
        End Get
        Set(ByVal Value As Bitmap)
            ReplaceWithClone(mOnBitmapHigh, Value)
        End Set
    End Property

    Public Property OffBitmapLow() As Bitmap
        Get
            OffBitmapLow = mOffBitmapLow
        End Get
        Set(ByVal Value As Bitmap)
            ReplaceWithClone(mOffBitmapLow, Value)
        End Set
    End Property

    Public Property OffBitmapHigh() As Bitmap
        Get
            OffBitmapHigh = mOffBitmapHigh
        End Get
        Set(ByVal Value As Bitmap)
            ReplaceWithClone(mOffBitmapHigh, Value)
        End Set
    End Property

    Public Property DisabledBitmap() As Bitmap
        Get
            DisabledBitmap = mDisabledBitmap
        End Get
        Set(ByVal Value As Bitmap)
            ReplaceWithClone(mDisabledBitmap, Value)
        End Set
    End Property

    Public Property Status() As Boolean
        Get
            Status = mStatus
        End Get
        Set(ByVal Value As Boolean)
            mStatus = Value
        End Set
    End Property

    Public Property Enabled() As Boolean
        Get
            Enabled = mEnabled
        End Get
        Set(ByVal Value As Boolean)
            mEnabled = Value
        End Set
    End Property

    Public Property Toggled() As Boolean
        Get
            Toggled = mToggled
        End Get
        Set(ByVal Value As Boolean)
            mToggled = Value
        End Set
    End Property

    ''' <summary>
    ''' Needs ControlMask set. xr and yr are screen pixels per canvas pixel, and x0 and y0 are the
    ''' offset of the drawn canvas inside the control.
    ''' </summary>
    Public Function IsOnControlArea(ByVal Pos As Point, ByVal xr As Double, ByVal yr As Double, Optional ByVal x0 As Integer = 0, Optional ByVal y0 As Integer = 0) As Boolean
        Dim x As Integer
        Dim y As Integer
        Dim cmpCol As Color

        ' Convert the Pos to a pixel on the mask
        x = (Pos.X - x0) / xr - mLocation.X
        ' Both lines divide in Double and round to the nearest integer on assignment; e.g. Pos
        ' (110,60), offset (10,0), ratios 2 and Location (20,10) give mask pixel (30,20).
        y = (Pos.Y - y0) / yr - mLocation.Y
        ' Check if within boundaries
        If x >= mControlMask.Width Then Return False
        ' Points outside the mask rectangle are misses, which also keeps GetPixel within range.
        If x < 0 Then Return False
        If y >= mControlMask.Height Then Return False
        If y < 0 Then Return False
        ' Check the color of the pixel
        cmpCol = mControlMask.GetPixel(x, y)
        ' ToArgb compares alpha too, so only opaque pure black blocks a hit; near-black or
        ' transparent black counts as clickable.
        If cmpCol.ToArgb = Color.Black.ToArgb Then Return False
        Return True
    End Function

    ' Stores a clone of Value in target and disposes of the clone that target held before.
    Private Shared Sub ReplaceWithClone(ByRef target As Bitmap, ByVal Value As Bitmap)
        Dim old As Bitmap = target
        target = CType(Value.Clone, Bitmap)
        ' The old copy is freed only after the new one is stored, so a failing Clone leaves target
        ' unchanged.
        If old IsNot Nothing Then old.Dispose()
    End Sub
End Class
