' Loads one named fluorophore from a SQLite file. Basic values come from a table named FLUORES-
' plus the catalog. Excitation and emission rows come from the matching -ExcitationData and
' -EmissionData tables, ordered by temperature. The constructor checks that the file exists,
' always loads the basic info and, unless told not to, both tables; LoadData loads the tables
' later. The table properties rebuild arrays from the loaded records on every read, and the Real
' variants scale relative values by the peak extinction.
Imports System.Data.SQLite

Public Class clsSQLiteFluoresData
    Private mDbPath As String       'DB file path
    Private mCatalog As String
    Private mName As String         'Key: Name

    Private mDescription As String
    Private mPeakExtinction As Double
    Private mQuantumEfficiency As Double

    Private mEmissionData() As FluoresEmissionData
    Private mExcitationData() As FluoresExcitationData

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

    Public ReadOnly Property PeakExtinction() As Double
        Get
            Return mPeakExtinction
        End Get
    End Property

    Public ReadOnly Property QunatumEfficiency() As Double
        Get
            Return mQuantumEfficiency
        End Get
    End Property

    ''' <summary>
    ''' Each read builds a new array, so editing a returned array leaves the stored records
    ''' unchanged.
    ''' </summary>
    Public ReadOnly Property ExciationTableWavelength() As Double()
        Get
            Return GetExciationTableWavelength()
        End Get
    End Property

    Public ReadOnly Property ExciationTableRelativeAb() As Double()
        Get
            Return GetExciationTableRelativeAb()
        End Get
    End Property

    Public ReadOnly Property ExciationTableRelativeEx() As Double()
        Get
            Return GetExciationTableRelativeEx()
        End Get
    End Property

    Public ReadOnly Property ExciationTableRealAb() As Double()
        Get
            Return GetExciationTableRealAb()
        End Get
    End Property

    Public ReadOnly Property ExciationTableRealEx() As Double()
        Get
            Return GetExciationTableRealEx()
        End Get
    End Property

    Public ReadOnly Property EmissionTableWavelength() As Double()
        Get
            Return GetEmissionTableWavelength()
        End Get
    End Property

    Public ReadOnly Property EmissionTableRelEm() As Double()
        Get
            Return GetEmissionTableRelEm()
        End Get
    End Property


    Public Sub New()

    End Sub

    Public Sub New(SQLiteDBPath As String, Catalog As String, Name As String, Optional LoadWholeData As Boolean = True)
        mDbPath = SQLiteDBPath
        mCatalog = Catalog
        mName = Name
        ' An empty path or a missing file throws before any connection is opened.
        If mDbPath = "" OrElse Not My.Computer.FileSystem.FileExists(mDbPath) Then
            Throw New Exception("DB file not existing")
        End If

        ' Basic info is always loaded; it assumes at least one row matches Name and takes the
        ' first one.
        LoadBasicInfo()

        ' With LoadWholeData set to False, both record arrays stay Nothing until LoadData is
        ' called, so the table properties must not be read before then.
        If LoadWholeData = True Then
            LoadExcitationData()
            LoadEmissionData()
        End If


    End Sub

    Public Sub LoadData()
        LoadExcitationData()
        LoadEmissionData()
    End Sub

    Private Function LoadEmissionData() As Boolean
        Dim mConn As New SQLiteConnection
        mConn.ConnectionString = "Data Source=" & mDbPath & ";"
        mConn.Open()
        Dim mCmd As SQLiteCommand
        Dim mReader As SQLiteDataReader
        Dim mExcutinCmd As String = ""
        mCmd = mConn.CreateCommand
        ' The catalog goes into the bracketed table name after Replace doubles any "]", while Name
        ' is bound as a parameter. For example, catalog "Dyes" reads from
        ' [FLUORES-Dyes-EmissionData].
        mCmd.CommandText = "SELECT * FROM [FLUORES-" & Replace(mCatalog, "]", "]]") & "-EmissionData] WHERE Name = @Name ORDER BY Temperature"
        mCmd.Parameters.AddWithValue("@Name", mName)
        mReader = mCmd.ExecuteReader
        ' The array starts with one slot and grows by one per row. If no rows match, it keeps a
        ' single Nothing entry, so its length is 1 rather than 0.
        ReDim mEmissionData(0)
        Dim mCounter As Integer = 0
        Do While mReader.Read

            ReDim Preserve mEmissionData(mCounter)
            ' Columns are read by position: 2, 3 and 4 feed temperature, wavelength and relative
            ' emission. The table layout must keep that order.
            mEmissionData(mCounter) = New FluoresEmissionData(mReader(2), mReader(3), mReader(4))
            mCounter += 1
        Loop

        mCmd.Dispose()
        mConn.Close()

    End Function

    Private Function LoadExcitationData() As Boolean
        Dim mConn As New SQLiteConnection
        mConn.ConnectionString = "Data Source=" & mDbPath & ";"
        mConn.Open()
        Dim mCmd As SQLiteCommand
        Dim mReader As SQLiteDataReader
        Dim mExcutinCmd As String = ""
        mCmd = mConn.CreateCommand
        mCmd.CommandText = "SELECT * FROM [FLUORES-" & Replace(mCatalog, "]", "]]") & "-ExcitationData] WHERE Name = @Name ORDER BY Temperature"
        mCmd.Parameters.AddWithValue("@Name", mName)
        mReader = mCmd.ExecuteReader
        ReDim mExcitationData(0)
        Dim mCounter As Integer = 0
        Do While mReader.Read

            ReDim Preserve mExcitationData(mCounter)
            ' Columns 2 to 5 go positionally into FluoresExcitationData's four constructor
            ' arguments.
            mExcitationData(mCounter) = New FluoresExcitationData(mReader(2), mReader(3), mReader(4), mReader(5))
            mCounter += 1
        Loop

        mCmd.Dispose()
        mConn.Close()

    End Function

    Private Function LoadBasicInfo() As Boolean
        Dim mConn As New SQLiteConnection
        mConn.ConnectionString = "Data Source=" & mDbPath & ";"
        mConn.Open()
        Dim mCmd As SQLiteCommand
        Dim mReader As SQLiteDataReader
        Dim mExcutinCmd As String = ""
        mCmd = mConn.CreateCommand
        mCmd.CommandText = "SELECT * FROM [FLUORES-" & Replace(mCatalog, "]", "]]") & "] WHERE Name = @Name"
        mCmd.Parameters.AddWithValue("@Name", mName)
        mReader = mCmd.ExecuteReader
        mReader.Read()

        ' The columns are read by position: 2 is the description, 6 the quantum efficiency and 5
        ' the peak extinction.
        mDescription = mReader(2)
        mQuantumEfficiency = mReader(6)
        mPeakExtinction = mReader(5)

        mCmd.Dispose()
        mConn.Close()

    End Function


    Private Function GetExciationTableWavelength() As Double()
        ' The array starts at one element and ReDim Preserve grows it to i+1 on each pass, so 3
        ' records give a 3-element result. The result always holds at least one element.
        Dim mTable() As Double = New Double(0) {}

        For i As Integer = 0 To mExcitationData.Length - 1
            ReDim Preserve mTable(i)
            mTable(i) = mExcitationData(i).ExcitationWavelength
        Next

        Return mTable
    End Function

    Private Function GetExciationTableRelativeEx() As Double()
        Dim mTable() As Double = New Double(0) {}

        For i As Integer = 0 To mExcitationData.Length - 1
            ReDim Preserve mTable(i)
            mTable(i) = mExcitationData(i).RelativeExcitation
        Next

        Return mTable
    End Function

    Private Function GetExciationTableRelativeAb() As Double()
        Dim mTable() As Double = New Double(0) {}

        For i As Integer = 0 To mExcitationData.Length - 1
            ReDim Preserve mTable(i)
            mTable(i) = mExcitationData(i).RelativeAbsorption
        Next

        Return mTable
    End Function

    Private Function GetEmissionTableWavelength() As Double()
        Dim mTable() As Double = New Double(0) {}

        For i As Integer = 0 To mEmissionData.Length - 1
            ReDim Preserve mTable(i)
            mTable(i) = mEmissionData(i).EmissionWavelength
        Next

        Return mTable
    End Function

    Private Function GetEmissionTableRelEm() As Double()
        Dim mTable() As Double = New Double(0) {}

        For i As Integer = 0 To mEmissionData.Length - 1
            ReDim Preserve mTable(i)
            mTable(i) = mEmissionData(i).RelativeEmission
        Next

        Return mTable
    End Function

    Public Sub SortEmissionTableByWavelength()
        ' The key array is rebuilt from the current records at call time and passed with the
        ' record array.
        SortDataByX(GetEmissionTableWavelength, mEmissionData)
    End Sub

    Public Sub SortExcitationTableByWavelength()
        SortDataByX(GetExciationTableWavelength, mExcitationData)
    End Sub

    Private Function GetExciationTableRealEx() As Double()
        Dim mTable() As Double = New Double(0) {}

        For i As Integer = 0 To mExcitationData.Length - 1
            ReDim Preserve mTable(i)
            ' This is relative excitation times peak extinction; for example, 0.5 with a peak of
            ' 80000 gives 40000.
            mTable(i) = mExcitationData(i).RelativeExcitation * mPeakExtinction
        Next

        Return mTable
    End Function

    Private Function GetExciationTableRealAb() As Double()
        Dim mTable() As Double = New Double(0) {}

        For i As Integer = 0 To mExcitationData.Length - 1
            ReDim Preserve mTable(i)
            mTable(i) = mExcitationData(i).RelativeAbsorption * mPeakExtinction
        Next

        Return mTable
    End Function

End Class
