''' <summary>
''' A serializable record of one 2D ray: origin point, direction, flux, wavelength, entry and exit
''' angles, a kind telling how it arose, an integer ID and an array of earlier rays. Clone and the
''' text format both carry the scalar and point fields but not RayHistory. ToString writes a
''' "[cRay]" header followed by one "Key:value" line per field, and StringToObject reads that text
''' back, returning Nothing when a recognised field cannot be parsed. InAngle and OutAngle are
''' copied by Clone but are not written or read as text.
''' </summary>
<Serializable()> Public Class c2DRay
    Public Enum RayTypes
        Start
        Reflected
        Refracted
        TIR
        Eliminated
    End Enum
    Private mOrigin As MathTool.struPoint
    Private mDir As MathTool.struPoint
    Private mFlux As Double
    Private mWavelength As Double
    Private mRayHistory() As c2DRay
    Private mInAngle, mOutAngle As Double
    ''' <summary>
    ''' New rays start as Start, and their ID stays -1 until one is assigned.
    ''' </summary>
    Private mType As RayTypes = RayTypes.Start
    Private mID As Integer = -1
    Public Property ID() As Integer
        Get
            Return mID
        End Get
        Set(ByVal Value As Integer)
            mID = Value
        End Set
    End Property
    Public Property OutAngle() As Double
        Get
            Return mOutAngle
        End Get
        Set(ByVal Value As Double)
            mOutAngle = Value
        End Set
    End Property
    Public Property InAngle() As Double
        Get
            Return mInAngle
        End Get
        Set(ByVal Value As Double)
            mInAngle = Value
        End Set
    End Property
    Public Property RayType() As RayTypes
        Get
            Return mType
        End Get
        Set(ByVal Value As RayTypes)
            mType = Value
        End Set
    End Property
    Public Property RayHistory() As c2DRay()
        Get
            Return mRayHistory
        End Get
        Set(ByVal Value As c2DRay())
            mRayHistory = Value
        End Set
    End Property

    Public Property Origin() As MathTool.struPoint
        Get
            Return mOrigin
        End Get
        Set(ByVal Value As MathTool.struPoint)
            mOrigin = Value
        End Set
    End Property

    Public Property Direction() As MathTool.struPoint
        Get
            Return mDir
        End Get
        Set(ByVal Value As MathTool.struPoint)
            mDir = Value
        End Set
    End Property

    Public Property Flux() As Double
        Get
            Return mFlux
        End Get
        Set(ByVal Value As Double)
            mFlux = Value
        End Set
    End Property

    Public Property Wavelength() As Double
        Get
            Return mWavelength
        End Get
        Set(ByVal Value As Double)
            mWavelength = Value
        End Set
    End Property
    ''' <summary>
    ''' The returned ray has no RayHistory, so code that needs the chain of earlier rays must set it
    ''' on the clone.
    ''' </summary>
    Public Function Clone() As c2DRay
        Clone = New c2DRay()
        Clone.Direction = Direction
        Clone.Flux = Flux
        Clone.Origin = Origin
        Clone.Wavelength = Wavelength
        Clone.RayType = RayType
        Clone.InAngle = InAngle
        Clone.OutAngle = OutAngle
        Clone.ID = ID
    End Function
    ''' <summary>
    ''' Declared Overloads rather than Overrides, so only calls made through a c2DRay-typed
    ''' reference reach this method. Every line ends in CRLF, so the parsed text ends in an empty
    ''' element that the parser skips.
    ''' </summary>
    Public Overloads Function ToString() As String
        Dim sEOL As String = vbCrLf
        Dim val As String = ""
        val = "[cRay]" & sEOL
        val += "ID:" & mID.ToString() & sEOL
        val += "Origin:" & mOrigin.ToString() & sEOL
        val += "Direction:" & mDir.ToString() & sEOL
        val += "Wavelength:" & _CStr(mWavelength) & sEOL
        val += "Flux:" & _CStr(mFlux) & sEOL
        val += "Type:" & mType.ToString() & sEOL
        Return val
    End Function
    Public Shared Function StringToObject(str As String) As c2DRay
        ' Removing CR lets text with either CRLF or LF line endings be split on LF alone.
        str = str.Replace(vbCr, "")
        Dim sList As String = str
        Dim sData() As String = sList.Split(vbLf)
        If (sData Is Nothing) Then Return Nothing
        ' The header must be the exact first line, with matching case and no spaces around it.
        If sData(0) <> "[cRay]" Then Return Nothing
        Dim temReturn As New c2DRay()
        ' Keys match regardless of case, and blank or unknown lines match no Case, so they are
        ' skipped.
        For i As Integer = 1 To UBound(sData)
            ' The split is made at every colon, so a value can only use the part after the first
            ' colon and before the next one.
            Dim subdata() As String = sData(i).Split(Chr(Asc(":")))
            Select Case LCase(subdata(0))
                Case "id"
                    Try
                        ' A line with no value makes subdata(1) out of range, and the Catch then
                        ' turns that into a Nothing result.
                        temReturn.ID = Integer.Parse(subdata(1))
                    Catch ex As Exception
                        Return Nothing
                    End Try
                Case "origin"
                    ' Point text is read as x,y, with parentheses allowed; for example
                    ' "Origin:(1.5,2)" becomes "1.5,2" and gives x 1.5, y 2.
                    If subdata.Length < 2 Then Return Nothing
                    subdata(1) = subdata(1).Replace("(", "")
                    subdata(1) = subdata(1).Replace(")", "")
                    Dim lData() As String = subdata(1).Split(Chr(Asc(",")))
                    Try
                        temReturn.Origin = New MathTool.struPoint(_CDbl(lData(0)), _CDbl(lData(1)))
                    Catch ex As Exception
                        Return Nothing
                    End Try
                Case "direction"
                    If subdata.Length < 2 Then Return Nothing
                    subdata(1) = subdata(1).Replace("(", "")
                    subdata(1) = subdata(1).Replace(")", "")
                    Dim lData() As String = subdata(1).Split(Chr(Asc(",")))
                    Try
                        temReturn.Direction = New MathTool.struPoint(_CDbl(lData(0)), _CDbl(lData(1)))
                    Catch ex As Exception
                        Return Nothing
                    End Try
                Case "wavelength"
                    Try
                        temReturn.Wavelength = _CDbl(subdata(1))
                    Catch ex As Exception
                        Return Nothing
                    End Try
                Case "flux"
                    Try
                        temReturn.Flux = _CDbl(subdata(1))
                    Catch ex As Exception
                        Return Nothing
                    End Try
                Case "type"
                    If subdata.Length < 2 Then Return Nothing
                    ' Names are matched regardless of case, and the index k is used as the value,
                    ' which works because RayTypes uses the default values 0 to 4. For example
                    ' "tir" matches index 3, giving TIR. An unknown name leaves the type as Start
                    ' and does not make the parse fail.
                    Dim lName() As String = System.Enum.GetNames(GetType(RayTypes))
                    Dim lValue() As Integer = System.Enum.GetValues(GetType(RayTypes))
                    For k As Integer = 0 To lName.Length - 1
                        If LCase(subdata(1)) = LCase(lName(k)) Then
                            temReturn.RayType = k
                            Exit For
                        End If
                    Next
            End Select
        Next
        ' Fields with no line in the text keep their defaults: ID -1, type Start, and zero for
        ' numbers.
        Return temReturn
    End Function
End Class
