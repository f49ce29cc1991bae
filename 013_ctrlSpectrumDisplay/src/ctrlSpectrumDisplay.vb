''' <summary>
''' Displays a spectrum, a list of (wavelength, intensity) points, as a dashed line plot inside a
''' fixed fraction of the control, with axes and numeric labels. Data enters through the AddData
''' overloads, DeleteData and ClearData, each of which keeps mData sorted by wavelength, resets or
''' widens the wavelength range through AdjustPlotRange, and redraws. DrawSpectrum renders
''' everything into the cached bitmap mBG using DataToPos for every coordinate, and the Paint
''' handler only copies that bitmap to the screen, so a change becomes visible only after
''' DrawSpectrum runs. The range and color setters redraw at once, while DisplaySamplingBarOrNot
''' takes effect on the next redraw.
''' </summary>
Public Class ctrlSpectrumDisplay
    Public Enum SpectrumType
        Table
        Rect
        Gaussian
        Solar
    End Enum

    ''' <summary>
    ''' Kept sorted ascending by X, and Nothing rather than empty when there are no points; every
    ''' method checks for Nothing before indexing.
    ''' </summary>
    Dim mData As PointF() 'The input spectral data: how much energy corresponds to each wavelength (in um)
    Dim mMinWV, mMaxWV As Double 'the wavelength range we are working with
    Dim mMinInt, mMaxInt As Double 'the intensity range we are working with
    ''' <summary>
    ''' Replaced and disposed on each redraw; the Paint handler only reads it.
    ''' </summary>
    Dim mBG As Bitmap 'The background that we will draw the spectrum on.
    Dim mBackColor As Color
    ''' <summary>
    ''' With the constructor's values a 400 x 300 control plots in a 312 x 240 pixel area whose left
    ''' edge is at 60 px and bottom at 255 px.
    ''' </summary>
    Dim mDrawPort As RectangleF 'The part of the actual control that we want to draw the spectrum itself on (as relative percentage to the whole control)
    Dim mDisplaySamplingBarOrNot As Boolean

    Public Property MinWavelength() As Double
        Get
            Return mMinWV
        End Get
        Set(ByVal Value As Double)
            mMinWV = Value
            DrawSpectrum()
        End Set
    End Property
    Public Property MaxWavelength() As Double
        Get
            Return mMaxWV
        End Get
        Set(ByVal Value As Double)
            mMaxWV = Value
            DrawSpectrum()
        End Set
    End Property
    Public Property MinIntensity() As Double
        Get
            Return mMinInt
        End Get
        Set(ByVal Value As Double)
            mMinInt = Value
            DrawSpectrum()
        End Set
    End Property
    Public Property MaxIntensity() As Double
        Get
            Return mMaxInt
        End Get
        Set(ByVal Value As Double)
            mMaxInt = Value
            DrawSpectrum()
        End Set
    End Property
    Public Overloads Property BackColor() As Color
        Get
            Return mBackColor
        End Get
        Set(ByVal Value As Color)
            mBackColor = Value
            DrawSpectrum()
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other setters this one does not redraw, so a change shows only after the next
    ''' data change, resize or property set.
    ''' </summary>
    Public Property DisplaySamplingBarOrNot() As Boolean
        Get
            Return mDisplaySamplingBarOrNot
        End Get
        Set(ByVal Value As Boolean)
            mDisplaySamplingBarOrNot = Value
        End Set
    End Property
    ''' <summary>
    ''' Relies on mData being sorted, so index 0 and the last index hold the extreme wavelengths.
    ''' </summary>
    Private Sub AdjustPlotRange()
        If mData Is Nothing Then
            MinWavelength = 0.3
            MaxWavelength = 0.85
            Exit Sub
        End If

        ' Pads 0.05 only when the data reaches or passes the default edge. Example: a first point
        ' at 0.25 gives a minimum of 0.20, while a first point at 0.4 keeps 0.3.
        If Math.Abs(mData(0).X - 0.3) < 0.001 Or mData(0).X < 0.3 Then
            MinWavelength = mData(0).X - 0.05
        Else
            MinWavelength = 0.3
        End If

        If Math.Abs(mData(mData.Length - 1).X - 0.85) < 0.001 Or mData(mData.Length - 1).X > 0.85 Then
            MaxWavelength = mData(mData.Length - 1).X + 0.05
        Else
            MaxWavelength = 0.85
        End If

        ' Each property set above already redrew, so the plot is drawn several times per call.
        DrawSpectrum()
    End Sub
    ''' <summary>
    ''' A point within 1e-6 of a stored wavelength replaces that point in place; the X barely
    ''' changes, so no sort or range adjustment follows.
    ''' </summary>
    Public Sub AddData(ByVal newData As PointF)
        If mData Is Nothing Then
            ReDim mData(0)
            mData(0) = newData
            AdjustPlotRange()
            DrawSpectrum()
            Exit Sub
        End If

        For i = 0 To UBound(mData)
            If Math.Abs(mData(i).X - newData.X) < 0.000001 Then
                mData(i) = newData
                DrawSpectrum()
                Exit Sub
            End If
        Next

        ' Appended at the end and then re-sorted so AdjustPlotRange and the curve see ascending
        ' wavelengths.
        ReDim Preserve mData(UBound(mData) + 1)
        mData(UBound(mData)) = newData
        mData = SortData(mData)
        AdjustPlotRange()
        DrawSpectrum()
    End Sub
    ''' <summary>
    ''' Unlike the single-point overload, incoming points matching a stored wavelength within 1e-7
    ''' are dropped rather than replacing it; points repeated within newData are not compared with
    ''' each other and are all kept.
    ''' </summary>
    Public Sub AddData(ByVal newData() As PointF)
        If newData Is Nothing OrElse newData.Length = 0 Then
            Exit Sub
        End If

        Dim NumOfPoints As Integer = 0
        Dim tempPoint() As PointF = Nothing

        If mData Is Nothing Then
            ' On first load mData takes newData's size and the copy loop below fills it from
            ' offset 0.
            ReDim mData(UBound(newData))
            NumOfPoints = 0
            tempPoint = CType(newData.Clone, PointF())
        Else
            Dim j As Integer = 0
            Dim hit As Boolean = False
            For i = 0 To UBound(newData)
                hit = False

                For k = 0 To UBound(mData)
                    If Math.Abs(mData(k).X - newData(i).X) < 0.0000001 Then
                        hit = True
                        ' Pushing the loop counter past its bound ends the search at the first
                        ' match.
                        k = UBound(mData) + 1
                    End If
                Next

                If Not hit Then
                    ReDim Preserve tempPoint(j)
                    tempPoint(j) = newData(i)
                    j = j + 1
                End If
            Next
            ' Example: 5 stored points and 3 new ones give NumOfPoints 5 and UBound(tempPoint) 2,
            ' so mData is resized to indices 0-7 and the new points land at 5, 6 and 7.
            NumOfPoints = UBound(mData) + 1
            ' If every new point was a duplicate, tempPoint stays Nothing and mData keeps its
            ' size; the sort and redraw still run.
            If tempPoint IsNot Nothing Then ReDim Preserve mData(NumOfPoints + UBound(tempPoint))
        End If

        If tempPoint IsNot Nothing Then
            For i = 0 To UBound(tempPoint)
                mData(NumOfPoints + i) = tempPoint(i)
            Next
        End If

        mData = SortData(mData)
        AdjustPlotRange()
        DrawSpectrum()

    End Sub
    ''' <summary>
    ''' Only the first point within 1e-6 of WV is removed; later elements shift down one place, so
    ''' the order is kept.
    ''' </summary>
    Public Sub DeleteData(ByVal WV As Double)
        If mData Is Nothing Then Exit Sub

        For i = 0 To UBound(mData)
            If Math.Abs(mData(i).X - WV) < 0.000001 Then
                If i = UBound(mData) Then
                    ReDim Preserve mData(UBound(mData) - 1)
                Else
                    For j = i + 1 To UBound(mData)
                        mData(j - 1) = mData(j)
                    Next
                    ReDim Preserve mData(UBound(mData) - 1)
                End If
                ' An empty array goes back to Nothing so AdjustPlotRange resets to the default
                ' window.
                If mData.Length = 0 Then mData = Nothing
                AdjustPlotRange()
                DrawSpectrum()
                Exit Sub
            End If
        Next
    End Sub 'Delete the point at wavelength WV
    Public Sub ClearData()
        mData = Nothing
        AdjustPlotRange()
        DrawSpectrum()

    End Sub
    Public Function GetAllData() As PointF()
        If mData Is Nothing Then Return Nothing
        ' PointF is a structure, so the caller gets independent copies and cannot alter the stored
        ' data.
        Return mData.Clone
    End Function 'Return the values of all the data points (to save)

    Private Sub DrawSpectrum()
        ' Rebuilt at the current control size on every call, so a resize gets a bitmap of matching
        ' size.
        If mBG IsNot Nothing Then mBG.Dispose()
        mBG = New Bitmap(Me.Width, Me.Height)
        Dim g As Graphics = Graphics.FromImage(mBG)
        g.Clear(mBackColor)
        Dim p As New Pen(Color.Red) 'we draw the sampling bars in red.
        p.Width = 2
        Dim prevPoint, currPoint As Point

        'The font
        Dim f As Font
        Dim tempStr As String
        Dim textSize, tempSize As SizeF
        Dim fScale As Single
        Dim pt As Point

        If mData IsNot Nothing Then
            'Now it is time to draw the spectrum itself.
            'If We want to display the sampling bars.
            If mDisplaySamplingBarOrNot Then
                Dim barasStartPoint As Point
                Dim barasEndPoint As Point
                For dumb = 0 To UBound(mData)
                    ' Each bar drops from the point to intensity 0, not to mMinInt.
                    barasStartPoint = DataToPos(mData(dumb))
                    barasEndPoint = DataToPos(New PointF(mData(dumb).X, 0))
                    g.DrawLine(p, barasStartPoint, barasEndPoint)
                Next
            End If
            'Then, the curve
            prevPoint = DataToPos(New PointF(mMinWV, mData(0).Y))
            p.Color = Color.Green
            p.Width = 1
            p.DashStyle = Drawing2D.DashStyle.Dash
            For i = 0 To UBound(mData)
                currPoint = DataToPos(mData(i))
                g.DrawLine(p, prevPoint, currPoint)

                prevPoint = currPoint
            Next
            currPoint = DataToPos(New PointF(mMaxWV, mData(UBound(mData)).Y))
            g.DrawLine(p, prevPoint, currPoint)
        End If
        'Finally, draw the axes at the lower edges of the plot range
        p.Dispose()
        p = New Pen(Color.LightYellow)
        p.Width = 3
        p.DashStyle = Drawing2D.DashStyle.Solid
        ' The axes lie along the minimum wavelength and the minimum intensity, not along zero.
        prevPoint = DataToPos(New PointF(mMinWV, mMaxInt))
        currPoint = DataToPos(New PointF(mMinWV, mMinInt))
        g.DrawLine(p, prevPoint, currPoint)
        prevPoint = DataToPos(New PointF(mMinWV, mMinInt))
        currPoint = DataToPos(New PointF(mMaxWV, mMinInt))
        g.DrawLine(p, prevPoint, currPoint)

        'Then it is time to add the numbers

        f = New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Pixel)
        tempStr = Format(mMinWV, "0.00")
        textSize = g.MeasureString(tempStr, f)
        ' Text width grows linearly with font size, so this size makes the minimum-wavelength
        ' label 15% of the plot width. Example: a 400 px control gives a 312 px plot and a 46.8 px
        ' target; text measuring 24 px at size 10 gives fScale = 10 * 46.8 / 24 = 19.5.
        fScale = (10 * Me.Width * mDrawPort.Width * 0.15) / textSize.Width
        f.Dispose()
        f = New Font("Arial", fScale, FontStyle.Regular, GraphicsUnit.Pixel)
        ' The offset is 0.02 times the port height fraction of the intensity range, here 1.6%, so
        ' the label's top sits just below the axis; subtracting half the text width centres it on
        ' the tick.
        pt = DataToPos(New PointF(mMinWV, mMinInt - (mMaxInt - mMinInt) * 0.02 * mDrawPort.Height))
        textSize = g.MeasureString(tempStr, f)
        pt.X = pt.X - textSize.Width / 2
        g.DrawString(tempStr, f, Brushes.White, pt)

        tempStr = Format(mMaxWV, "0.00")
        textSize = g.MeasureString(tempStr, f)
        pt = DataToPos(New PointF(mMaxWV, mMinInt - (mMaxInt - mMinInt) * 0.02 * mDrawPort.Height))
        pt.X = pt.X - textSize.Width / 2
        g.DrawString(tempStr, f, Brushes.White, pt)

        tempStr = Format((mMaxWV + mMinWV) / 2, "0.00")
        ' Only values of 100 or more format longer than 5 characters, e.g. "100.00" becomes
        ' "100.0".
        If Len(tempStr) > 5 Then tempStr = Mid(tempStr, 1, 5)
        textSize = g.MeasureString(tempStr, f)
        pt = DataToPos(New PointF((mMaxWV + mMinWV) / 2, mMinInt - (mMaxInt - mMinInt) * 0.02 * mDrawPort.Height))
        pt.X = pt.X - textSize.Width / 2
        g.DrawString(tempStr, f, Brushes.White, pt)

        ' The intensity labels are fixed text at intensities 1 and 0.5; their positions follow
        ' mMinInt and mMaxInt, their text does not.
        tempStr = "1.0"
        textSize = g.MeasureString(tempStr, f)
        ' This places the label 15.6% of the wavelength range left of the axis; in the 400 px
        ' example about 49 px left of x = 60, near x = 11. Lifting by half the text height centres
        ' it on its intensity.
        pt = DataToPos(New PointF(mMinWV - (mMaxWV - mMinWV) * 0.2 * mDrawPort.Width, 1))
        pt.Y = pt.Y - textSize.Height / 2
        g.DrawString(tempStr, f, Brushes.White, pt)

        tempStr = "0.5"
        textSize = g.MeasureString(tempStr, f)
        pt = DataToPos(New PointF(mMinWV - (mMaxWV - mMinWV) * 0.2 * mDrawPort.Width, 0.5))
        pt.Y = pt.Y - textSize.Height / 2
        g.DrawString(tempStr, f, Brushes.White, pt)

        p.Dispose()
        f.Dispose()
        g.Dispose()
        ' Refresh raises Paint, which copies the bitmap to the screen.
        Me.Refresh()

    End Sub 'Draw the spectrum and everything else on the spectrum
    ''' <summary>
    ''' Maps the current ranges linearly into mDrawPort, with Y flipped so higher intensity is drawn
    ''' higher. Example on the 400 x 300 control with default ranges: (0.575, 0.5) gives X = 60 +
    ''' 0.275 * 312 / 0.55 = 216 and Y = 255 - 0.5 * 240 = 135.
    ''' </summary>
    Private Function DataToPos(ByVal Data As PointF) As Point
        'Data is a point on the spectrum, this function returns location of that data point in pixels.

        Dim wdtPx As Integer = Me.Width * mDrawPort.Width
        Dim hgtPx As Integer = Me.Height * mDrawPort.Height

        Dim leftPx As Integer = Me.Width * mDrawPort.Left
        Dim botPx As Integer = Me.Height * (mDrawPort.Top + mDrawPort.Height)

        Dim XPos As Integer = leftPx + CInt((Data.X - mMinWV) * wdtPx / (mMaxWV - mMinWV))
        Dim YPos As Integer = botPx - CInt((Data.Y - mMinInt) * hgtPx / (mMaxInt - mMinInt))

        Return New Point(XPos, YPos)
    End Function

    Private Sub ctrlSpectrumDisplay_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Until the first DrawSpectrum nothing is painted.
        If mBG Is Nothing Then Exit Sub
        e.Graphics.DrawImage(mBG, New Point(0, 0))
    End Sub

    Private Sub ctrlSpectrumDisplay_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        DrawSpectrum()
    End Sub

    ''' <summary>
    ''' The plot area leaves room on the left and at the bottom for the labels; the ranges start at
    ''' the 0.3-0.85 um of AdjustPlotRange and at the 0-1 intensity of the fixed labels.
    ''' </summary>
    Public Sub New()
        ' Fields are set directly rather than through the redrawing properties, and before
        ' InitializeComponent, so any Resize raised during it finds a valid plot area and ranges.
        mDrawPort = New RectangleF(0.15, 0.05, 0.78, 0.8)
        mMinWV = 0.3 : mMaxWV = 0.85
        mMinInt = 0 : mMaxInt = 1
        mBackColor = Color.Black
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Array.Sort with a key array reorders data by X in place, so the returned array is the one
    ''' passed in.
    ''' </summary>
    Private Function SortData(ByVal data() As PointF) As PointF()
        Dim keys(UBound(data)) As Single
        For i = 0 To UBound(data)
            keys(i) = data(i).X
        Next
        Array.Sort(keys, data)
        Return data
    End Function
End Class
