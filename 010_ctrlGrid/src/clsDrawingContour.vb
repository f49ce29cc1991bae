' Renders a gridded Z field into a bitmap, either as filled colour bands (DrawContour) or as
' boundary pixels between bands (DrawContourLine). Callers set the bitmap, the X and Y axes, the Z
' grid indexed (x, y) and ascending contour levels, then start a draw. AxisPos maps each pixel
' centre onto the axes, BiSection2 finds the enclosing grid cell, PixelValue interpolates inside
' it, and PixelColor turns the value into a band colour. While a draw runs, mLocked makes the
' setters and further draw calls do nothing, and results come back only through the three events.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Public Class clsDrawingContour
    Public Event DrawContourDone()
    Public Event SingleLineDone()
    Public Event JobAborted()

    Private mBitMap As Bitmap
    Private mLocked As Boolean = False
    Private mXAxis() As Double
    Private mYAxis() As Double
    Private mZvalue(,) As Double
    Dim mContourInterval() As Double
    ''' <summary>
    ''' Cleared when a draw starts and set by AbortJob or by an exception. Its value after the loops
    ''' decides whether JobAborted or DrawContourDone is raised.
    ''' </summary>
    Private mAborted As Boolean = False

    Public Property ContourBitmap() As Bitmap
        Get
            Return mBitMap
        End Get
        Set(ByVal Value As Bitmap)
            ' While locked, the new bitmap is dropped without notice rather than applied after the
            ' draw.
            If Not mLocked Then
                mBitMap = Value
            End If
        End Set
    End Property

    Public ReadOnly Property Locked() As Boolean
        Get
            Return mLocked
        End Get
    End Property

    Public WriteOnly Property XAxis() As Double()
        Set(ByVal Value() As Double)
            If mLocked Then Exit Property
            ' The copy is element by element, so later edits to the caller's array do not reach a
            ' draw. Values must ascend, because BiSection2 depends on sorted order.
            ReDim mXAxis(UBound(Value))
            For i = 0 To UBound(Value)
                mXAxis(i) = Value(i)
            Next
        End Set
    End Property
    Public WriteOnly Property YAxis() As Double()
        Set(ByVal Value() As Double)
            If mLocked Then Exit Property
            ReDim mYAxis(UBound(Value))
            For i = 0 To UBound(Value)
                mYAxis(i) = Value(i)
            Next
        End Set
    End Property
    Public WriteOnly Property ZValue() As Double(,)
        Set(ByVal Value(,) As Double)
            If mLocked Then Exit Property
            ' The first dimension runs along X and the second along Y, matching how PixelValue
            ' reads mZvalue(x, y). Each bound should equal the matching axis array's bound.
            ReDim mZvalue(UBound(Value, 1), UBound(Value, 2))
            For i = 0 To UBound(Value, 1)
                For j = 0 To UBound(Value, 2)
                    mZvalue(i, j) = Value(i, j)
                Next
            Next
        End Set
    End Property

    Public WriteOnly Property ContourInterval() As Double()
        Set(ByVal Value() As Double)
            If mLocked Then Exit Property
            ' Levels must ascend. LevelID also assumes they are evenly spaced by the gap between
            ' the first two, while PixelColor compares against every level. With a single level,
            ' PixelColor divides by zero, the conversion throws, and the draw ends with
            ' JobAborted.
            ReDim mContourInterval(UBound(Value))
            For i = 0 To UBound(Value)
                mContourInterval(i) = Value(i)
            Next
        End Set
    End Property


    Public Sub DrawContour()
        ' A draw already running makes this call return without raising any event.
        If mLocked Then Exit Sub
        mAborted = False
        mLocked = True
        Dim bmd As BitmapData = Nothing
        Try
            Dim bmp_rect As New Rectangle(0, 0, mBitMap.Width, mBitMap.Height)

            ' Asking for 32bpp ARGB gives 4 bytes per pixel in B, G, R, A order, which the offsets
            ' below follow. Stride can include row padding, so rows are addressed by Stride rather
            ' than Width * 4.
            bmd = mBitMap.LockBits(bmp_rect, _
            ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)

            ' Get the address of the first line.
            Dim ptr As IntPtr = bmd.Scan0

            ' Declare an array to hold the bytes of the bitmap.
            Dim numBytes As Integer = mBitMap.Height * bmd.Stride
            Dim byteArray(numBytes - 1) As Byte

            ' Copy the bitmap to byte array
            Marshal.Copy(ptr, byteArray, 0, numBytes)

            Dim kernel As Double
            Dim p As Integer
            Dim Col As Color
            ' Columns form the outer loop, so SingleLineDone fires once per pixel column. After an
            ' abort, each remaining column leaves its inner loop at once but still raises
            ' SingleLineDone.
            For w = 0 To mBitMap.Width - 1
                For h = 0 To mBitMap.Height - 1
                    If mAborted Then
                        Exit For
                    End If
                    p = w * 4 + h * bmd.Stride
                    ' Maps the pixel onto the axis range. With an axis from 0 to 50 and a
                    ' 200-pixel-wide bitmap, w = 100 gives 25.125 (the pixel's centre).
                    kernel = PixelValue(AxisPos(mXAxis, w, mBitMap.Width), AxisPos(mYAxis, h, mBitMap.Height), mXAxis, mYAxis)
                    Col = PixelColor(kernel)
                    byteArray(p) = Col.B
                    byteArray(p + 1) = Col.G
                    byteArray(p + 2) = Col.R
                    ' Alpha is forced to opaque because PixelColor builds its colours with alpha
                    ' 0.
                    byteArray(p + 3) = 255
                Next
                RaiseEvent SingleLineDone()
            Next

            ' Copy the RGB values back to the bitmap
            Marshal.Copy(byteArray, 0, ptr, numBytes)

            ' Unlock the bits.
            mBitMap.UnlockBits(bmd)
            bmd = Nothing
            mLocked = False
        Catch ex As Exception
            ' Any exception is reported through JobAborted, and the bitmap is released.
            mAborted = True
            If bmd IsNot Nothing Then mBitMap.UnlockBits(bmd)
            mLocked = False
        End Try
        ' Reached after success and after failure. An abort requested during the loops still
        ' writes the partly drawn bytes back before JobAborted fires.
        If mAborted Then
            RaiseEvent JobAborted()
        Else
            RaiseEvent DrawContourDone()
        End If
    End Sub

    Public Sub DrawContourLine()
        If mLocked Then Exit Sub
        mAborted = False
        mLocked = True
        Dim bmd As BitmapData = Nothing
        Try
            ' The value of every pixel is computed before any drawing, because the edge test below
            ' reads the neighbours to the right and below.
            Dim ZV(mBitMap.Width - 1, mBitMap.Height - 1) As Double
            For j = 0 To UBound(ZV, 1)
                For i = 0 To UBound(ZV, 2)
                    ZV(j, i) = PixelValue(AxisPos(mXAxis, j, mBitMap.Width), AxisPos(mYAxis, i, mBitMap.Height), mXAxis, mYAxis)
                Next
            Next

            Dim bmp_rect As New Rectangle(0, 0, mBitMap.Width, mBitMap.Height)

            bmd = mBitMap.LockBits(bmp_rect, _
            ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)

            ' Get the address of the first line.
            Dim ptr As IntPtr = bmd.Scan0

            ' Declare an array to hold the bytes of the bitmap.
            Dim numBytes As Integer = mBitMap.Height * bmd.Stride
            Dim byteArray(numBytes - 1) As Byte

            ' Copy the bitmap to byte array
            Marshal.Copy(ptr, byteArray, 0, numBytes)

            Dim p As Integer
            Dim a, b As Integer
            Dim Col1, Col2, col3 As Color
            ' The last column and row serve only as neighbours. The loops stop one short so that w
            ' + 1 and h + 1 stay in range.
            For w = 0 To UBound(ZV, 1) - 1
                For h = 0 To UBound(ZV, 2) - 1
                    If mAborted Then
                        Exit For
                    End If
                    a = LevelID(ZV(w, h))
                    ' Pixels below the first level or at and above the top level are skipped; other
                    ' pixels go on to the neighbour checks.
                    If a < 0 OrElse a >= UBound(mContourInterval) Then
                        Continue For
                    End If
                    b = LevelID(ZV(w + 1, h))
                    ' When the right neighbour is in another band, only that boundary is drawn and
                    ' the other two neighbours are not checked. Pixels on no boundary keep their
                    ' existing bytes, since the array began as a copy of the bitmap.
                    If b <> a Then
                        'draw line
                        If a < b Then
                            Col1 = PixelColor(ZV(w, h))
                            p = w * 4 + h * bmd.Stride
                        Else

                            Col1 = PixelColor(ZV(w + 1, h))
                            p = (w + 1) * 4 + h * bmd.Stride
                        End If
                        byteArray(p) = Col1.B
                        byteArray(p + 1) = Col1.G
                        byteArray(p + 2) = Col1.R
                        byteArray(p + 3) = 255
                    Else
                        ' Only reached when the right neighbour shares the band. Both the lower
                        ' and the diagonal neighbour can then mark a pixel.
                        b = LevelID(ZV(w, h + 1))
                        If b <> a Then
                            'draw line
                            If a < b Then
                                Col2 = PixelColor(ZV(w, h))
                                p = w * 4 + h * bmd.Stride
                            Else

                                Col2 = PixelColor(ZV(w, h + 1))
                                p = w * 4 + (h + 1) * bmd.Stride
                            End If
                            byteArray(p) = Col2.B
                            byteArray(p + 1) = Col2.G
                            byteArray(p + 2) = Col2.R
                            byteArray(p + 3) = 255
                        End If
                        b = LevelID(ZV(w + 1, h + 1))
                        If b <> a Then
                            'draw line
                            If a < b Then
                                col3 = PixelColor(ZV(w, h))
                                p = w * 4 + h * bmd.Stride
                            Else

                                col3 = PixelColor(ZV(w + 1, h + 1))
                                p = (w + 1) * 4 + (h + 1) * bmd.Stride
                            End If
                            byteArray(p) = col3.B
                            byteArray(p + 1) = col3.G
                            byteArray(p + 2) = col3.R
                            byteArray(p + 3) = 255
                        End If
                    End If
                Next
                RaiseEvent SingleLineDone()
            Next

            ' Copy the RGB values back to the bitmap
            Marshal.Copy(byteArray, 0, ptr, numBytes)

            ' Unlock the bits.
            mBitMap.UnlockBits(bmd)
            bmd = Nothing
            mLocked = False
        Catch ex As Exception
            ' Any exception is reported through JobAborted, and the bitmap is released, as in
            ' DrawContour.
            mAborted = True
            If bmd IsNot Nothing Then mBitMap.UnlockBits(bmd)
            mLocked = False
        End Try
        If mAborted Then
            RaiseEvent JobAborted()
        Else
            RaiseEvent DrawContourDone()
        End If
    End Sub

    Private Function LevelID(ByVal value As Double) As Integer
        ' Values below the first level give -1, and values above the top level give the top index.
        If value < mContourInterval(0) Then
            Return -1
        ElseIf value > mContourInterval(UBound(mContourInterval)) Then
            Return UBound(mContourInterval)
        End If
        Dim id As Integer
        Try
            ' With levels 0, 10, 20, 30, a value of 25 gives Fix(2.5) = 2, and exactly 30 gives 3,
            ' which the caller skips. A zero gap makes the quotient non-finite, its conversion
            ' throws, and band 0 is used.
            id = Fix((value - mContourInterval(0)) / (mContourInterval(1) - mContourInterval(0)))
        Catch ex As Exception
            id = 0
        End Try
        Return id
    End Function

    Private Function PixelValue(ByVal PixelXPos As Double, ByVal PixelYPos As Double, _
                                   ByRef XAxis() As Double, ByRef YAxis() As Double) As Double
        Dim x1 As Double, x2 As Double, y1 As Double, y2 As Double
        ' The cell corner indices come back as Doubles and are used directly as array indices
        ' below.
        BiSection2(XAxis, PixelXPos, x1, x2)
        BiSection2(YAxis, PixelYPos, y1, y2)
        Dim k1 As Double = mZvalue(x1, y1)
        Dim k2 As Double = mZvalue(x2, y1)
        Dim k3 As Double = mZvalue(x2, y2)
        Dim k4 As Double = mZvalue(x1, y2)
        ' The fraction of the way across the cell. Between X values 10 and 20, a position of 15
        ' gives 0.5.
        Dim Fx As Double = (PixelXPos - XAxis(x1)) / (XAxis(x2) - XAxis(x1))
        Dim Fy As Double = (PixelYPos - YAxis(y1)) / (YAxis(y2) - YAxis(y1))
        ' Bilinear interpolation: k1 is corner (x1, y1) and k3 the opposite corner (x2, y2). The
        ' four weights always add up to 1.
        Dim Fxy As Double = (1 - Fx) * (1 - Fy) * k1 + Fx * (1 - Fy) * k2 + Fx * Fy * k3 + (1 - Fx) * Fy * k4
        ' Negative results are raised to zero, so every value below zero is treated as 0.
        If Fxy < 0 Then Fxy = 0
        Return Fxy
    End Function

    Private Sub BiSection2(ByRef axis() As Double, ByVal x As Double, ByRef k1 As Double, ByRef k2 As Double)
        Dim m, low, high As Integer
        low = 0
        high = axis.Length - 1
        ' Narrows [low, high] until the two indices are adjacent. On axis 0, 10, 20, 30 with x =
        ' 15, m = 1 moves low to 1, then m = 2 moves high to 2, giving the cell 1..2.
        While high - low > 1
            m = Fix((high + low) / 2)
            If axis(m) > x Then
                high = m
            Else
                low = m
            End If
        End While
        k1 = low
        k2 = high
    End Sub

    Private Function PixelColor(ByVal Value As Double) As Color
        ' Rounding to 5 decimals puts a value that is a hair below a level into the upper band,
        ' for example 9.999999 into the band starting at 10.
        Value = Math.Round(Value, 5)
        Dim nId As Integer
        Dim Found As Boolean = False
        ' Bands are half-open [level i, level i+1), so a value exactly on a level belongs to the
        ' band above it.
        For i = 0 To UBound(mContourInterval) - 1
            If Value >= mContourInterval(i) AndAlso Value < mContourInterval(i + 1) Then
                nId = i
                Found = True
                Exit For
            End If
        Next
        ' Values at or above the top level take the last band, and values below the first level
        ' take band 0.
        If Not Found Then
            If Value >= mContourInterval(UBound(mContourInterval)) Then
                nId = UBound(mContourInterval) - 1
            Else
                nId = 0
            End If
        End If
        ' Colour step per band. With 6 levels (5 bands), 512/5 rounds to 102. Band 0 is pure blue,
        ' and band 4 gives red 153 and green 102. Components are kept within 0..255, since the
        ' rounded step can overshoot (3 levels give a step of 256).
        Dim delta As Integer = 512 / (UBound(mContourInterval))
        Dim c As Color
        ' In the lower half of the bands the colour fades from blue to green. In the upper half
        ' red rises while green falls, and blue is 0.
        If nId <= UBound(mContourInterval) / 2 Then
            c = Color.FromArgb(0, 0, Math.Min(255, nId * delta), Math.Max(0, 255 - nId * delta))
        Else
            c = Color.FromArgb(0, Math.Min(255, CInt((nId - UBound(mContourInterval) / 2) * delta)), Math.Max(0, CInt(255 - (nId - UBound(mContourInterval) / 2) * delta)), 0)
        End If
        Return c
    End Function

    ''' <summary>
    ''' The axis value at the centre of pixel i of n, the bitmap spanning the axis from its first
    ''' to its last value.
    ''' </summary>
    Private Function AxisPos(ByVal axis() As Double, ByVal i As Integer, ByVal n As Integer) As Double
        ' The pixel centres run from half a step above the first axis value to half a step below
        ' the last, so the end values are never sampled exactly.
        Return axis(0) + (i + 0.5) * (axis(UBound(axis)) - axis(0)) / n
    End Function

    Public Sub AbortJob()
        ' Only the flag is set. A running draw sees it at its next pixel, writes back what it has
        ' drawn and raises JobAborted. If no draw is running, the next draw clears the flag when
        ' it starts.
        mAborted = True
    End Sub

End Class
