' Reads light-source, material, surface and fluorescence records from a SQLite file named by a
' path. cTPSQLDB lists catalogs from fixed catalog tables. It maps a catalog name to a per-catalog
' table, prefixed "MATL-", "SURF-", "FLUORES-" or "SURFSRC-", and lists the names in that table.
' GetSrcData builds a clsSQLiteSrcProperty, which reads one header row for a source and,
' optionally, its per-temperature rows from the matching "-Data" table. Those rows are regrouped
' into one emission field per wavelength and sorted by wavelength, and GetSourceSpectrum then
' turns the stored spectral type into sampled wavelength/energy arrays. Every query opens its own
' connection built from the path.
Imports System.Data.SQLite

''' <summary>
''' One named surface source from one catalog. The scalar fields come from a single header row via
''' LoadBasicInfo, while mEmissionField is filled only by LoadData, so which members are usable
''' depends on how the instance was constructed.
''' </summary>
Public Class clsSQLiteSrcProperty
    Private mDbPath As String
    Private mCatalog As String
    Private mName As String
    Private mDescription As String

    ''' <summary>
    ''' Chooses which branch GetSourceSpectrum runs; it is stored as the integer from column 3 cast
    ''' to the enum, with no range check.
    ''' </summary>
    Private mSpectralType As SpectralType
    Private mAngularType As AngularType
    ''' <summary>
    ''' Derived from columns 5 and 6 in LoadBasicInfo; no property in this class exposes it.
    ''' </summary>
    Private mUnitsQuantity As UnitsQuantity
    Private mWavelength1 As Double 'Light source wavelength
    Private mWavelength2 As Double 'Only temp. to save BWHM of Gaussian 
    Private mAngle1 As Double
    Private mAngle2 As Double 'Only temp. to save BWHX of Normal1D source
    ''' <summary>
    ''' Taken from column 7 of the header row; nothing in this class reads it afterwards.
    ''' </summary>
    Private mTotalEmission As Double

    'with spec. Lum at sample points
    Private mEmissionField() As clsEmissionField

    Public ReadOnly Property SQLiteDatabasePath() As String
        Get
            Return mDbPath
        End Get
    End Property

    Public ReadOnly Property GetCatalog() As String
        Get
            Return mCatalog
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return mDescription
        End Get
    End Property

    Public ReadOnly Property Wavelength1() As Double
        Get
            Return mWavelength1
        End Get

    End Property

    Public ReadOnly Property Wavelength2() As Double
        Get
            Return mWavelength2
        End Get

    End Property

    Public ReadOnly Property Angle1() As Double
        Get
            Return mAngle1
        End Get
    End Property

    Public ReadOnly Property Angle2() As Double
        Get
            Return mAngle2
        End Get
    End Property

    ''' <summary>
    ''' Returns the enum's name as text, not the enum itself, so callers compare strings.
    ''' </summary>
    Public ReadOnly Property SpectralType() As String
        Get
            Return mSpectralType.ToString
        End Get
    End Property

    Public ReadOnly Property AngularType() As String
        Get
            Return mAngularType.ToString
        End Get
    End Property

    ''' <summary>
    ''' Leaves every field at its default, and mEmissionField stays Nothing until LoadData runs.
    ''' </summary>
    Public Sub New()
        'Nothing to do, just call parent
    End Sub

    ''' <summary>
    ''' Stores the identifiers first because both loaders read them from the fields. With
    ''' LoadWholeData False only the header row is read, and a caller can run the public LoadData
    ''' later to fill the emission fields.
    ''' </summary>
    Public Sub New(ByVal SQLiteDBPath As String, ByVal Catalog As String, ByVal Name As String, Optional ByVal LoadWholeData As Boolean = True)
        ' Load a new instance from SQLite database
        mDbPath = SQLiteDBPath
        mCatalog = Catalog
        mName = Name

        ' An empty path or a missing file raises this message here, before any connection is
        ' opened.
        If mDbPath = "" OrElse (Not My.Computer.FileSystem.FileExists(mDbPath)) Then
            Throw New Exception("DB file not existing")
        End If

        LoadBasicInfo()
        If LoadWholeData Then
            LoadData()
            ListEmissionField()
        End If

    End Sub

#Region "Load raw data from SQLite"
    ''' <summary>
    ''' Reads the first row whose Name matches from table "SURFSRC-&lt;catalog&gt;", using fixed
    ''' column positions: 2 is the description, 3 and 4 are the type codes, 5 and 6 are the unit
    ''' flags, 7 is the total emission, and 8 to 11 are the wavelengths and angles.
    ''' </summary>
    Private Function LoadBasicInfo() As Boolean
        'Load basic info from db
        Dim TmpStr As String
        Dim TmpStr1 As String
        Dim cnbuf As New SQLiteConnection() 'database conection variable 
        cnbuf.ConnectionString = "Data Source=" & mDbPath & ";"
        cnbuf.Open()

        Dim Rdr As SQLiteDataReader
        Dim cmd As SQLiteCommand
        Dim strsql As String = ""

        cmd = cnbuf.CreateCommand
        With cmd
            ' Stripping "]" from the catalog keeps the bracket-quoted table name from closing
            ' early, and the source name is passed as a parameter instead of being concatenated.
            .CommandText = "SELECT * FROM [SURFSRC-" & Replace(mCatalog, "]", "") & "] WHERE Name = @Name"
            .Parameters.AddWithValue("@Name", mName)
            Rdr = cmd.ExecuteReader()
            ' Only the first matching row is used. If no row matches, the Item calls below raise
            ' an exception.
            Rdr.Read()
            mDescription = Rdr.Item(2)
            '=========================================================================================

            'Get Spectral Type
            mSpectralType = CType(CInt(Rdr.Item(3)), Global.cTPSQLDB.SpectralType)
            '================================================================================================

            'Get Angular Type
            mAngularType = CType(CInt(Rdr.Item(4)), Global.cTPSQLDB.AngularType)

            'Get UnitsQuantity
            TmpStr1 = Rdr.Item(5)
            TmpStr = Rdr.Item(6)
            ' A nonzero column 5 selects photometric, and a nonzero column 6 selects the
            ' area-based quantity. For example, 0 and 1 give RadiometricIrradiance, and 1 and 0
            ' give PhotometricFlux. Both are text values converted with CDbl.
            If CDbl(TmpStr1) = 0.0# Then
                If CDbl(TmpStr) = 0.0# Then
                    mUnitsQuantity = Global.cTPSQLDB.UnitsQuantity.RadiometricFlux
                    'Radiometric --> Flux
                Else
                    mUnitsQuantity = Global.cTPSQLDB.UnitsQuantity.RadiometricIrradiance
                    'Radiometric --> Irradiance
                End If
            Else
                If CDbl(TmpStr) = 0.0# Then
                    mUnitsQuantity = Global.cTPSQLDB.UnitsQuantity.PhotometricFlux
                    'Photometric --> Flux
                Else
                    mUnitsQuantity = Global.cTPSQLDB.UnitsQuantity.PhotometricIlluminance
                    'Photometric --> Illuminance 
                End If
            End If

            '================================================================================================
            mTotalEmission = Rdr.Item(7)

            mWavelength1 = CDbl(Rdr.Item(8))

            'only temp. saves BW for Gaussian spec. and Lambert. -1~1 inc.Angle Src 
            mWavelength2 = CDbl(Rdr.Item(9))

            'only temp. saves angle for 1D Normal Inc. Angle Src
            mAngle1 = CDbl(Rdr.Item(10))
            mAngle2 = CDbl(Rdr.Item(11))
        End With
        cmd.Dispose()
        cnbuf.Close()


    End Function

    ''' <summary>
    ''' Reads every data row for this source from "SURFSRC-&lt;catalog&gt;-Data" in Temperature
    ''' order and builds one clsSingleData per row from columns 2 to 6. It then regroups the rows
    ''' per wavelength and sorts the result, and it relies on the constructor having set the path,
    ''' catalog and name.
    ''' </summary>
    Public Sub LoadData()
        'Load raw data from sqlite
        Dim cnbuf As New SQLiteConnection() 'database conection variable 
        cnbuf.ConnectionString = "Data Source=" & mDbPath & ";"
        cnbuf.Open()

        Dim Rdr As SQLiteDataReader
        Dim cmd As SQLiteCommand
        Dim DataList() As clsSingleData
        Dim strsql As String = ""

        cmd = cnbuf.CreateCommand
        With cmd
            .CommandText = "SELECT * FROM [SURFSRC-" & Replace(mCatalog, "]", "") & "-Data] WHERE Name = @Name ORDER BY Temperature"
            .Parameters.AddWithValue("@Name", mName)

            Rdr = cmd.ExecuteReader()
            Dim Cnt As Integer
            Cnt = 0
            While Rdr.Read
                ' The array grows by one element per row. With no rows at all, DataList is still
                ' Nothing when it is handed to ReOrginizeData.
                ReDim Preserve DataList(0 To Cnt)
                DataList(Cnt) = New clsSingleData(CDbl(Rdr.Item(2)), CDbl(Rdr.Item(3)), CDbl(Rdr.Item(4)), CDbl(Rdr.Item(5)), CDbl(Rdr.Item(6)))
                Cnt = Cnt + 1
            End While
        End With
        cmd.Dispose()
        cnbuf.Close()

        ' Regrouping must come first because it replaces mEmissionField, and the sort below then
        ' reorders that new array.
        ReOrginizeData(DataList)
        Me.SortclsEmissionFieldTableByWavelength()

    End Sub

    ''' <summary>
    ''' Replaces both ByRef arrays with a spectrum that depends on mSpectralType. Spectral types not
    ''' handled below leave the caller's arrays unchanged.
    ''' </summary>
    Public Sub GetSourceSpectrum(ByRef WavelengthList() As Double, ByRef RefEnergyList() As Double)
        'Return source color spectrum based on the spectral type
        Select Case mSpectralType
            ' One point per emission field, so it needs LoadData to have run. The points come out
            ' in wavelength order because LoadData sorts the fields.
            Case Global.cTPSQLDB.SpectralType.Table
                Dim i As Integer

                ReDim WavelengthList(0 To UBound(mEmissionField))
                ReDim RefEnergyList(0 To UBound(mEmissionField))
                For i = 0 To UBound(mEmissionField)
                    WavelengthList(i) = mEmissionField(i).Wavelength
                    RefEnergyList(i) = mEmissionField(i).IntegratedValue
                Next

            Case Global.cTPSQLDB.SpectralType.Rectangular
                'Wavelength1 and Wavelength2 for RectangularSpec now only have two meanings:
                ' one is to limit viewing color range, and two is to related with Total Flux range calculation
                'So source wavelength list would be 6 points, but its left and right side should be always 0
                ReDim WavelengthList(0 To 5)
                ReDim RefEnergyList(0 To 5)
                ' Pads each side by half the band width. For example, Wavelength1 400 and
                ' Wavelength2 500 give wavelengths 350, 400, 400, 500, 500, 550 with energies 0,
                ' 0, 1, 1, 0, 0, where the repeated wavelengths form vertical edges.
                WavelengthList(0) = mWavelength1 - (mWavelength2 - mWavelength1) / 2
                WavelengthList(1) = mWavelength1
                WavelengthList(2) = mWavelength1
                WavelengthList(3) = mWavelength2
                WavelengthList(4) = mWavelength2
                WavelengthList(5) = mWavelength2 + (mWavelength2 - mWavelength1) / 2

                RefEnergyList(0) = 0
                RefEnergyList(1) = 0
                RefEnergyList(2) = 1
                RefEnergyList(3) = 1
                RefEnergyList(4) = 0
                RefEnergyList(5) = 0


            Case Global.cTPSQLDB.SpectralType.Gaussian

                'CenterWavelength is stored in mWavelength1, the bandwidth (BW) in mWavelength2
                'Notes1:
                'we use BW in mWavelength2 and /2.355 to change BW to SD
                'Notes2:
                'BW=2*sqrt(2*ln2)SD
                'The viewed Gauss profile reaches BW*2 to the left and right of the center (assume Gauss is negligible out of this range)
                Dim selGaussDiv As Integer = 51
                Dim intTmp As Integer

                Dim X_toView1 As Double, X_toView2 As Double, Wvlngth As Double, dx As Double, Ref As Double, SD As Double
                Wvlngth = mWavelength1
                Ref = mWavelength2
                ' For example, a bandwidth of 20 gives an SD of about 8.49.
                SD = Ref / 2.355

                'Define ViewRange
                X_toView1 = Wvlngth - Ref * 2
                ' If the left edge would be negative, the range becomes 0 to twice the center,
                ' which stays centered. For example, center 30 and BW 20 gives -10, so the range
                ' becomes 0 to 60.
                X_toView2 = Wvlngth + Ref * 2
                If X_toView1 < 0 Then
                    X_toView1 = 0
                    X_toView2 = Wvlngth * 2
                End If


                'Define divider of wvlnthPart (include both end)
                dx = (X_toView2 - X_toView1) / (selGaussDiv - 1)

                ' There are 51 samples including both ends, so dx is a fiftieth of the range. For
                ' example, center 550 and BW 20 gives 510 to 590 with dx 1.6, and sample 25 lands
                ' exactly on the center.
                ReDim WavelengthList(0 To selGaussDiv - 1)
                ReDim RefEnergyList(0 To selGaussDiv - 1)

                ' The ends are forced to 0. The Gaussian two bandwidths from the center is
                ' exp(-4*2.355^2/2), which is about 1.5e-5, so the forced zero barely differs from
                ' it.
                WavelengthList(0) = X_toView1
                RefEnergyList(0) = 0

                For intTmp = 1 To selGaussDiv - 2
                    WavelengthList(intTmp) = X_toView1 + dx * intTmp
                    ' The peak is normalized to 1 at the center, not to unit area.
                    RefEnergyList(intTmp) = Math.Exp(-((WavelengthList(intTmp) - Wvlngth) ^ 2) / (2 * SD ^ 2))
                Next

                WavelengthList(selGaussDiv - 1) = X_toView2
                RefEnergyList(selGaussDiv - 1) = 0

        End Select

    End Sub

    ''' <summary>
    ''' Collects the distinct wavelength, polar and azimuth lists from the rows through
    ''' clsSingleData helpers and closes the angle grids. It then builds, for each wavelength, one
    ''' profile per azimuth, so mEmissionField has one entry per wavelength.
    ''' </summary>
    Private Sub ReOrginizeData(ByVal DataList() As clsSingleData)
        'Sub to organize emitphoton data temperature based order to angle based order
        Dim BasicWvlength() As Double
        Dim BasicAziDeg() As Double
        Dim BasicPolarDeg() As Double
        Dim i As Integer, j As Integer
        Dim bolIsCircleAdded As Boolean, bolIsNinetyAdded As Boolean
        Dim tmpEmissionProfile() As clsEmissionProfile

        'Get Basic Wavelength
        BasicWvlength = clsSingleData.GetWavelengthList(DataList)
        BasicPolarDeg = clsSingleData.GetPolarDegList(DataList)
        BasicAziDeg = clsSingleData.GeAziDegList(DataList)

        'Check the data set definition (mathematic defination - not reality), it end with 90 or 360
        bolIsNinetyAdded = False
        bolIsCircleAdded = False

        ' The last polar value is compared with 90 within 0.01. For example, a grid ending at 85
        ' gets 90 appended, and the flag tells GetSingleProfile that this boundary was added.
        If Math.Abs(BasicPolarDeg(UBound(BasicPolarDeg)) - 90) > 0.01 Then
            'If Lambertian it must end with 90
            'Add a boundary (value 90) for array
            bolIsNinetyAdded = True
            ReDim Preserve BasicPolarDeg(0 To UBound(BasicPolarDeg) + 1)
            BasicPolarDeg(UBound(BasicPolarDeg)) = 90
        End If

        ' Same test for the azimuth grid against 360. For example, 0 to 330 in steps of 30 gets
        ' 360 appended.
        If Math.Abs(BasicAziDeg(UBound(BasicAziDeg)) - 360) > 0.01 Then
            'If Lambertian it must end with 360
            'Add a boundary (value 360) for array
            bolIsCircleAdded = True
            ReDim Preserve BasicAziDeg(0 To UBound(BasicAziDeg) + 1)
            BasicAziDeg(UBound(BasicAziDeg)) = 360 'Add a boundary for array
        End If


        'Create class Array
        ReDim mEmissionField(0 To UBound(BasicWvlength))
        For i = 0 To UBound(BasicWvlength)
            ReDim tmpEmissionProfile(0 To UBound(BasicAziDeg))

            For j = 0 To UBound(BasicAziDeg)
                ' For an appended 360 entry, the profile is fetched again for the first azimuth
                ' and relabeled 360, so the data at the first azimuth repeats at 360 and closes
                ' the circle.
                If j = UBound(BasicAziDeg) And bolIsCircleAdded Then
                    tmpEmissionProfile(j) = clsSingleData.GetSingleProfile(DataList, BasicWvlength(i), BasicAziDeg(0), bolIsNinetyAdded)
                    tmpEmissionProfile(j).mAziDegree = BasicAziDeg(j)
                Else
                    tmpEmissionProfile(j) = clsSingleData.GetSingleProfile(DataList, BasicWvlength(i), BasicAziDeg(j), bolIsNinetyAdded)
                End If

            Next
            ' Fields are created in the order GetWavelengthList returns, which is why LoadData
            ' sorts them afterwards.
            mEmissionField(i) = New clsEmissionField(BasicWvlength(i), tmpEmissionProfile)
        Next

    End Sub

    ''' <summary>
    ''' Copies the wavelengths into a parallel key array and lets the Object overload of SortDataByX
    ''' reorder mEmissionField by those keys.
    ''' </summary>
    Public Sub SortclsEmissionFieldTableByWavelength()
        'Sort emission fields number from least wavelength 
        Dim dblWvl() As Double, i As Integer
        ReDim dblWvl(0 To UBound(mEmissionField))
        For i = 0 To UBound(mEmissionField)
            dblWvl(i) = mEmissionField(i).Wavelength
        Next
        Global.cTPSQLDB.cTPSQLDB.SortDataByX(dblWvl, mEmissionField)
    End Sub

    ''' <summary>
    ''' Calls PrintEmissionProfileList on each field. The constructor runs this only when
    ''' LoadWholeData is True.
    ''' </summary>
    Private Sub ListEmissionField()
        Dim intTmp As Integer
        For intTmp = 0 To UBound(mEmissionField)
            mEmissionField(intTmp).PrintEmissionProfileList()
        Next

    End Sub

#End Region

End Class

''' <summary>
''' Holds only the database path. Each list method checks the path, opens its own connection and
''' reads names from column 1. Catalog tables give a catalog's display name in column 1 and its
''' table suffix in column 2.
''' </summary>
Public Class cTPSQLDB
    Protected mDBPath As String

    Public Sub New()
    End Sub

    Public Sub New(ByVal DBpath As String)
        mDBPath = DBpath
    End Sub

    Public Property DBPath() As String
        Get
            Return mDBPath
        End Get
        Set(ByVal value As String)
            mDBPath = value
        End Set
    End Property

    ''' <summary>
    ''' Index 0 is always "None", so a database with two catalogs yields three entries.
    ''' </summary>
    Public Function GetMaterialCatalogs() As String()
        If mDBPath = "" OrElse (Not My.Computer.FileSystem.FileExists(mDBPath)) Then
            Throw New Exception("DB file not existing")
        End If

        Dim strList() As String
        Dim Cnt As Integer
        Dim cmd As SQLiteCommand
        Dim cnbuf As New SQLiteConnection() 'database conection variable 
        cnbuf.ConnectionString = "Data Source=" & mDBPath & ";"
        cnbuf.Open()

        cmd = cnbuf.CreateCommand
        cmd.CommandText = "SELECT * FROM [MaterialCatalogs]"
        Dim Rdr As SQLiteDataReader = cmd.ExecuteReader()
        ReDim strList(0)
        strList(0) = "None"
        Cnt = 1
        While Rdr.Read
            ReDim Preserve strList(0 To Cnt)
            strList(Cnt) = Rdr.Item(1)
            Cnt = Cnt + 1
        End While
        cmd.Dispose()
        cnbuf.Close()
        Return strList
    End Function

    ''' <summary>
    ''' Finds the catalog by exact, case-sensitive match on column 1, then lists column 1 of table
    ''' "MATL-"+column 2. It returns Nothing when the catalog is absent, and also when that table
    ''' has no rows, because strList starts as Nothing.
    ''' </summary>
    Public Function GetMaterialProperties(ByVal Catalogname As String) As String()
        If mDBPath = "" OrElse (Not My.Computer.FileSystem.FileExists(mDBPath)) Then
            Throw New Exception("DB file not existing")
        End If

        Dim Cnt As Integer
        Dim booFound As Boolean
        Dim strList() As String
        Dim cmd As SQLiteCommand
        Dim cnbuf As New SQLiteConnection() 'database conection variable 
        cnbuf.ConnectionString = "Data Source=" & mDBPath & ";"
        cnbuf.Open()

        cmd = cnbuf.CreateCommand
        cmd.CommandText = "SELECT * FROM [MaterialCatalogs]"
        Dim Rdr As SQLiteDataReader = cmd.ExecuteReader()
        booFound = False
        While Rdr.Read
            If Catalogname = Rdr.Item(1).ToString Then
                booFound = True
                Exit While
            End If
        End While
        If Not booFound Then Return Nothing

        ' The reader is still on the matched row after Exit While, so column 2 belongs to that
        ' catalog.
        Dim strTable As String = Rdr.Item(2).ToString
        strTable = "MATL-" & strTable
        Rdr.Close()
        cmd.Dispose()

        cmd = cnbuf.CreateCommand
        cmd.CommandText = "SELECT * FROM [" & Replace(strTable, "]", "") & "]"
        Rdr = cmd.ExecuteReader()
        strList = Nothing
        Cnt = 0
        While Rdr.Read
            ReDim Preserve strList(0 To Cnt)
            strList(Cnt) = Rdr.Item(1)
            Cnt = Cnt + 1
        End While
        Return strList
    End Function

    ''' <summary>
    ''' Index 0 is always "Default", which GetSurfaceProperties maps to its fixed table.
    ''' </summary>
    Public Function GetSurfacePropertyCatalogs() As String()
        If mDBPath = "" OrElse (Not My.Computer.FileSystem.FileExists(mDBPath)) Then
            Throw New Exception("DB file not existing")
        End If

        Dim strList() As String
        Dim Cnt As Integer
        Dim cmd As SQLiteCommand
        Dim cnbuf As New SQLiteConnection() 'database conection variable 
        cnbuf.ConnectionString = "Data Source=" & mDBPath & ";"
        cnbuf.Open()

        cmd = cnbuf.CreateCommand
        cmd.CommandText = "SELECT * FROM [SurfaceCatalogs]"
        Dim Rdr As SQLiteDataReader = cmd.ExecuteReader()
        ReDim strList(0)
        strList(0) = "Default"
        Cnt = 1
        While Rdr.Read
            ReDim Preserve strList(0 To Cnt)
            strList(Cnt) = Rdr.Item(1)
            Cnt = Cnt + 1
        End While
        cmd.Dispose()
        cnbuf.Close()
        Return strList
    End Function

    Public Function GetSurfaceProperties(ByVal Catalogname As String) As String()
        If mDBPath = "" OrElse (Not My.Computer.FileSystem.FileExists(mDBPath)) Then
            Throw New Exception("DB file not existing")
        End If

        Dim Cnt As Integer
        Dim strList() As String
        Dim cmd As SQLiteCommand
        Dim cnbuf As New SQLiteConnection() 'database conection variable 
        cnbuf.ConnectionString = "Data Source=" & mDBPath & ";"
        cnbuf.Open()

        Dim Rdr As SQLiteDataReader
        Dim strTable As String = ""
        cmd = cnbuf.CreateCommand
        Dim booFound As Boolean
        ' "default" in any letter case skips the catalog lookup and reads the fixed table
        ' SurfaceProperties.
        If LCase(Catalogname) = "default" Then
            strTable = "SurfaceProperties"
        Else
            cmd.CommandText = "SELECT * FROM [SurfaceCatalogs]"
            booFound = False
            Rdr = cmd.ExecuteReader()
            While Rdr.Read
                If Catalogname = Rdr.Item(1).ToString Then
                    booFound = True
                    Exit While
                End If
            End While
            If Not booFound Then Return Nothing

            strTable = Rdr.Item(2).ToString
            strTable = "SURF-" & strTable
            Rdr.Close()
        End If
        cmd.Dispose()

        cmd = cnbuf.CreateCommand
        cmd.CommandText = "SELECT * FROM [" & Replace(strTable, "]", "") & "]"
        Rdr = cmd.ExecuteReader()
        ' Index 0 is "<None>", so the result has one entry more than the table has rows.
        strList = New String() {"<None>"}
        Cnt = 1
        While Rdr.Read
            ReDim Preserve strList(0 To Cnt)
            strList(Cnt) = Rdr.Item(1)
            Cnt = Cnt + 1
        End While
        Return strList
    End Function

    ''' <summary>
    ''' Adds no placeholder entry. With no rows, the result is a one-element array holding Nothing.
    ''' </summary>
    Public Function GetFluorescenceCatalogs() As String()
        If mDBPath = "" OrElse (Not My.Computer.FileSystem.FileExists(mDBPath)) Then
            Throw New Exception("DB file not existing")
        End If

        Dim strList() As String
        Dim Cnt As Integer
        Dim cmd As SQLiteCommand
        Dim cnbuf As New SQLiteConnection() 'database conection variable 
        cnbuf.ConnectionString = "Data Source=" & mDBPath & ";"
        cnbuf.Open()

        cmd = cnbuf.CreateCommand
        cmd.CommandText = "SELECT * FROM [FluoresCatalogs]"
        Dim Rdr As SQLiteDataReader = cmd.ExecuteReader()
        ReDim strList(0)
        Cnt = 0
        While Rdr.Read
            ReDim Preserve strList(0 To Cnt)
            strList(Cnt) = Rdr.Item(1)
            Cnt = Cnt + 1
        End While
        cmd.Dispose()
        cnbuf.Close()
        Return strList
    End Function

    ''' <summary>
    ''' Same lookup as the other property lists, using the "FLUORES-" prefix. It returns Nothing
    ''' only when the catalog name is absent.
    ''' </summary>
    Public Function GetFluorescenceProperties(ByVal Catalogname As String) As String()
        If mDBPath = "" OrElse (Not My.Computer.FileSystem.FileExists(mDBPath)) Then
            Throw New Exception("DB file not existing")
        End If

        Dim Cnt As Integer
        Dim booFound As Boolean
        Dim strList() As String
        Dim cmd As SQLiteCommand
        Dim cnbuf As New SQLiteConnection() 'database conection variable 
        cnbuf.ConnectionString = "Data Source=" & mDBPath & ";"
        cnbuf.Open()

        Dim Rdr As SQLiteDataReader
        Dim strTable As String = ""
        cmd = cnbuf.CreateCommand
        cmd.CommandText = "SELECT * FROM [FluoresCatalogs]"
        booFound = False
        Rdr = cmd.ExecuteReader()
        While Rdr.Read
            If Catalogname = Rdr.Item(1).ToString Then
                booFound = True
                Exit While
            End If
        End While
        If Not booFound Then Return Nothing

        strTable = Rdr.Item(2).ToString
        strTable = "FLUORES-" & strTable
        Rdr.Close()
        cmd.Dispose()

        cmd = cnbuf.CreateCommand
        cmd.CommandText = "SELECT * FROM [" & Replace(strTable, "]", "") & "]"
        Rdr = cmd.ExecuteReader()
        ReDim strList(0)
        Cnt = 0
        While Rdr.Read
            ReDim Preserve strList(0 To Cnt)
            strList(Cnt) = Rdr.Item(1)
            Cnt = Cnt + 1
        End While
        Return strList
    End Function

    ''' <summary>
    ''' Hands the stored path straight to clsSQLiteFluoresData without checking it here.
    ''' </summary>
    Public Function GetFluoresData(ByVal Catalogname As String, ByVal Propertyname As String, Optional ByVal LoadWholeData As Boolean = True) As clsSQLiteFluoresData
        Dim objFluoresData As New clsSQLiteFluoresData(mDBPath, Catalogname, Propertyname, LoadWholeData)
        Return objFluoresData
    End Function

    ''' <summary>
    ''' Both the catalog test and the name test are exact, case-sensitive string comparisons. The
    ''' catalog is checked first, so GetFluorescenceProperties is never called with an unknown
    ''' catalog.
    ''' </summary>
    Public Function FluoPropertyExist(ByVal Catalog As String, ByVal Name As String) As Boolean
        Dim booFound As Boolean = False
        Dim strCatalogs() As String = GetFluorescenceCatalogs()
        Dim strProperties() As String
        Dim i As Integer, j As Integer

        For i = 0 To UBound(strCatalogs)
            If strCatalogs(i) = Catalog Then
                booFound = True
            End If
        Next
        If Not booFound Then Return False

        strProperties = GetFluorescenceProperties(Catalog)
        For j = 0 To UBound(strProperties)
            If strProperties(j) = Name Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Lists the names from SurfaceSourceCatalogs with no placeholder entry. With no rows, it
    ''' returns one element holding Nothing.
    ''' </summary>
    Public Function GetSrcCatalogs() As String()
        If mDBPath = "" OrElse (Not My.Computer.FileSystem.FileExists(mDBPath)) Then
            Throw New Exception("DB file not existing")
        End If

        Dim strList() As String
        Dim Cnt As Integer
        Dim cmd As SQLiteCommand
        Dim cnbuf As New SQLiteConnection() 'database conection variable 
        cnbuf.ConnectionString = "Data Source=" & mDBPath & ";"
        cnbuf.Open()

        cmd = cnbuf.CreateCommand
        cmd.CommandText = "SELECT * FROM [SurfaceSourceCatalogs]"
        Dim Rdr As SQLiteDataReader = cmd.ExecuteReader()
        ReDim strList(0)
        Cnt = 0
        While Rdr.Read
            ReDim Preserve strList(0 To Cnt)
            strList(Cnt) = Rdr.Item(1)
            Cnt = Cnt + 1
        End While
        cmd.Dispose()
        cnbuf.Close()
        Return strList
    End Function

    ''' <summary>
    ''' Maps the catalog's display name through column 2 to table "SURFSRC-&lt;suffix&gt;" and lists
    ''' the source names in it.
    ''' </summary>
    Public Function GetSrcProperties(ByVal Catalogname As String) As String()
        If mDBPath = "" OrElse (Not My.Computer.FileSystem.FileExists(mDBPath)) Then
            Throw New Exception("DB file not existing")
        End If

        Dim Cnt As Integer
        Dim booFound As Boolean
        Dim strList() As String
        Dim cmd As SQLiteCommand
        Dim cnbuf As New SQLiteConnection() 'database conection variable 
        cnbuf.ConnectionString = "Data Source=" & mDBPath & ";"
        cnbuf.Open()

        Dim Rdr As SQLiteDataReader
        Dim strTable As String = ""
        cmd = cnbuf.CreateCommand
        cmd.CommandText = "SELECT * FROM [SurfaceSourceCatalogs]"
        booFound = False
        Rdr = cmd.ExecuteReader()
        While Rdr.Read
            If Catalogname = Rdr.Item(1).ToString Then
                booFound = True
                Exit While
            End If
        End While
        If Not booFound Then Return Nothing

        strTable = Rdr.Item(2).ToString
        strTable = "SURFSRC-" & strTable
        Rdr.Close()
        cmd.Dispose()

        cmd = cnbuf.CreateCommand
        cmd.CommandText = "SELECT * FROM [" & Replace(strTable, "]", "") & "]"
        Rdr = cmd.ExecuteReader()
        ReDim strList(0)
        Cnt = 0
        While Rdr.Read
            ReDim Preserve strList(0 To Cnt)
            strList(Cnt) = Rdr.Item(1)
            Cnt = Cnt + 1
        End While
        Return strList
    End Function

    ''' <summary>
    ''' clsSQLiteSrcProperty builds its table name directly from the catalog string it receives,
    ''' with no lookup in SurfaceSourceCatalogs.
    ''' </summary>
    Public Function GetSrcData(ByVal Catalogname As String, ByVal Propertyname As String, Optional ByVal LoadWholeData As Boolean = True) As clsSQLiteSrcProperty
        Dim objSrcProperty As New clsSQLiteSrcProperty(mDBPath, Catalogname, Propertyname, LoadWholeData)
        Return objSrcProperty
    End Function

    ''' <summary>
    ''' Returns True only if the catalog appears in GetSrcCatalogs and the name appears in
    ''' GetSrcProperties, both compared exactly.
    ''' </summary>
    Public Function SrcPropertyExist(ByVal Catalog As String, ByVal Name As String) As Boolean
        Dim booFound As Boolean = False
        Dim strProperties() As String
        Dim strCatalogs() As String = GetSrcCatalogs()
        Dim i As Integer, j As Integer

        For i = 0 To UBound(strCatalogs)
            If strCatalogs(i) = Catalog Then
                booFound = True
            End If
        Next
        If Not booFound Then Return False

        strProperties = GetSrcProperties(Catalog)
        For j = 0 To UBound(strProperties)
            If strProperties(j) = Name Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Sorts AryObj in step with AryX by ascending X. It returns False and leaves both arrays
    ''' untouched when they are empty or differ in length. For example, X {3,1,2} gives the index
    ''' order {1,2,0}, so X becomes {1,2,3} and the objects follow.
    ''' </summary>
    Public Shared Function SortDataByX(ByRef AryX() As Double, ByRef AryObj() As Object) As Boolean
        'Sort AryObj together with AryX from least X
        If AryX.Length = 0 Then Return False
        If AryX.Length <> AryObj.Length Then Return False

        Dim dblIndex() As Double
        Dim objBuff() As Object, objSorted() As Object
        Dim dblSorted() As Double
        Dim dblBuff(AryX.Length - 1) As Double
        ReDim objBuff(AryX.Length - 1)
        Dim dblKeys() As Double
        Dim i As Integer, j As Integer, k As Integer, l As Integer

        For i = 0 To AryX.Length - 1
            ' Copies are taken before sorting so the permuted values can be written back into the
            ' caller's arrays.
            dblBuff(i) = AryX(i)
            objBuff(i) = AryObj(i)
        Next

        ReDim dblKeys(AryX.Length - 1)
        ReDim dblIndex(AryX.Length - 1)
        ReDim dblSorted(AryX.Length - 1)
        ReDim objSorted(AryX.Length - 1)
        For j = 0 To AryX.Length - 1
            dblIndex(j) = j
            dblKeys(j) = dblBuff(j)
        Next

        ' Array.Sort reorders dblIndex together with dblKeys. Indices are stored as Double and
        ' turned back with CInt, and because this sort is not stable, equal X values may swap
        ' order.
        Array.Sort(dblKeys, dblIndex)

        For k = 0 To AryX.Length - 1
            dblSorted(k) = dblBuff(CInt(dblIndex(k)))
            objSorted(k) = objBuff(CInt(dblIndex(k)))
        Next

        For l = 0 To AryX.Length - 1
            AryX(l) = dblSorted(l)
            AryObj(l) = objSorted(l)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Same algorithm for a Double partner array. The values pass through an Object buffer and are
    ''' converted back with CDbl.
    ''' </summary>
    Public Shared Function SortDataByX(ByRef AryX() As Double, ByRef AryObj() As Double) As Boolean
        'Sort AryObj together with AryX from least X
        If AryX.Length = 0 Then Return False
        If AryX.Length <> AryObj.Length Then Return False

        Dim dblIndex() As Double
        Dim objBuff() As Object, objSorted() As Object
        Dim dblSorted() As Double
        Dim dblBuff(AryX.Length - 1) As Double
        ReDim objBuff(AryX.Length - 1)
        Dim dblKeys() As Double
        Dim i As Integer, j As Integer, k As Integer, l As Integer

        For i = 0 To AryX.Length - 1
            dblBuff(i) = AryX(i)
            objBuff(i) = AryObj(i)
        Next

        ReDim dblKeys(AryX.Length - 1)
        ReDim dblIndex(AryX.Length - 1)
        ReDim dblSorted(AryX.Length - 1)
        ReDim objSorted(AryX.Length - 1)
        For j = 0 To AryX.Length - 1
            dblIndex(j) = j
            dblKeys(j) = dblBuff(j)
        Next

        Array.Sort(dblKeys, dblIndex)

        For k = 0 To AryX.Length - 1
            dblSorted(k) = dblBuff(CInt(dblIndex(k)))
            objSorted(k) = objBuff(CInt(dblIndex(k)))
        Next

        For l = 0 To AryX.Length - 1
            AryX(l) = dblSorted(l)
            AryObj(l) = CDbl(objSorted(l))
        Next
        Return True
    End Function

End Class
