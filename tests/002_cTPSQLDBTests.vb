Imports System.Data.SQLite
Imports System.IO
Imports Xunit
Imports cTPSQLDB

' Builds a small property database from 002's shipped schema (PropertyDatabase.sql) with own rows.
Public Class cTPSQLDBTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets a fresh SQLite file in its own temp directory. The file is built by running
    ''' the shipped PropertyDatabase.sql and then inserting a fixed set of catalogs, a glass, two
    ''' surface properties, a dye with its spectra and four LED sources. The constructor does all
    ''' seeding through Exec and only then creates the cTPSQLDB under test on the finished file. The
    ''' facts read the rows back through the catalog, property, dye and source queries and compare
    ''' them with the seeded numbers. Dispose clears the connection pools before it deletes the
    ''' directory.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "db002_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly DbFile As String = Path.Combine(Dir, "prop.db")
    Private ReadOnly Db As cTPSQLDB.cTPSQLDB

    Public Sub New()
        Directory.CreateDirectory(Dir)
        ' The schema is read from the directory of the assembly that holds cTPSQLDB, so
        ' PropertyDatabase.sql must be copied next to it.
        Dim schema As String = Path.Combine(Path.GetDirectoryName(GetType(cTPSQLDB.cTPSQLDB).Assembly.Location), "PropertyDatabase.sql")
        ' This first Exec creates prop.db, because SQLite creates a missing file when the
        ' connection opens.
        Exec(File.ReadAllText(schema))
        For Each t As String In {"MaterialCatalogs", "SurfaceCatalogs", "FluoresCatalogs", "SurfaceSourceCatalogs"}
            ' Name and TableName take the same value, picked by position from the parallel array;
            ' for example "FluoresCatalogs" at index 2 gets "Dyes".
            Exec("INSERT INTO [" & t & "] (Name, TableName) VALUES (@p0, @p1)", {"Glass", "Paints", "Dyes", "LEDs"}(Array.IndexOf({"MaterialCatalogs", "SurfaceCatalogs", "FluoresCatalogs", "SurfaceSourceCatalogs"}, t)),
                 {"Glass", "Paints", "Dyes", "LEDs"}(Array.IndexOf({"MaterialCatalogs", "SurfaceCatalogs", "FluoresCatalogs", "SurfaceSourceCatalogs"}, t)))
        Next
        ' The per-catalog tables such as MATL-Glass and SURF-Paints must already exist from the
        ' schema.
        Exec("INSERT INTO [MATL-Glass] (Name) VALUES (@p0)", "BK7")
        ' SurfaceProperties holds the surfaces that the first test reads back under the catalog
        ' name "DEFAULT".
        Exec("INSERT INTO [SurfaceProperties] (Name) VALUES (@p0)", "Black")
        Exec("INSERT INTO [SURF-Paints] (Name) VALUES (@p0)", "White")
        Exec("INSERT INTO [FLUORES-Dyes] (Name, Description, PeakExtinction, QuantumEfficiency) VALUES (@p0, @p1, @p2, @p3)", "Red", "red dye", 2.0, 0.9)
        ' Each array is (Wavelength, RelativeAbsorption, RelativeExcitation), and the rows are
        ' inserted out of wavelength order so the sort calls have work to do.
        For Each r As Double() In {New Double() {0.5, 0.8, 0.6}, New Double() {0.4, 0.2, 0.1}}
            Exec("INSERT INTO [FLUORES-Dyes-ExcitationData] (Name, Temperature, Wavelength, RelativeAbsorption, RelativeExcitation) VALUES ('Red', 300, @p0, @p1, @p2)", r(0), r(1), r(2))
        Next
        Exec("INSERT INTO [FLUORES-Dyes-EmissionData] (Name, Temperature, Wavelength, RelativeEmission) VALUES ('Red', 300, @p0, @p1)", 0.7, 0.3)
        Exec("INSERT INTO [FLUORES-Dyes-EmissionData] (Name, Temperature, Wavelength, RelativeEmission) VALUES ('Red', 300, @p0, @p1)", 0.6, 1.0)
        ' Sources: (name, spectral type, wavelength1, wavelength2); each gets uniform angular data.
        For Each s As Object() In {New Object() {"Tab", 3, 0, 0}, New Object() {"Rect", 0, 0.5, 0.6}, New Object() {"Gauss", 1, 0.55, 0.02}, New Object() {"One", 3, 0, 0}}
            ' The first test reads spectral type 3 back as "Table", and the other tests treat 0 as
            ' rectangular and 1 as Gaussian; every source has AngularType 4.
            Exec("INSERT INTO [SURFSRC-LEDs] (Name, Description, SpectralType, AngularType, Wavelength1, Wavelength2) VALUES (@p0, 'led', @p1, 4, @p2, @p3)", s(0), s(1), s(2), s(3))
        Next
        ' "Tab" gets a full grid of 4 azimuths by 3 polar angles, 12 rows with emissivity 1 at
        ' 0.55, while the other sources get one row at polar 0 and azimuth 0.
        For Each azi As Double In {0, 90, 180, 270}
            For Each polar As Double In {0, 45, 90}
                Exec("INSERT INTO [SURFSRC-LEDs-Data] (Name, Temperature, Wavelength, PolarAngle, AziAngle, Emissivity) VALUES ('Tab', 300, 0.55, @p0, @p1, 1)", polar, azi)
            Next
        Next
        For Each n As String In {"Rect", "Gauss", "One"}
            Exec("INSERT INTO [SURFSRC-LEDs-Data] (Name, Temperature, Wavelength, PolarAngle, AziAngle, Emissivity) VALUES (@p0, 300, 0.55, 0, 0, 1)", n)
        Next
        ' The database object is created last, so its file already holds every seeded row.
        Db = New cTPSQLDB.cTPSQLDB(DbFile)
    End Sub

    Private Sub Exec(ByVal sql As String, ByVal ParamArray values() As Object)
        Using cn As New SQLiteConnection("Data Source=" & DbFile & ";")
            cn.Open()
            Using cmd As SQLiteCommand = cn.CreateCommand()
                cmd.CommandText = sql
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Pooled connections can keep prop.db open, and the recursive delete would then fail.
        SQLiteConnection.ClearAllPools()
        Directory.Delete(Dir, True)
    End Sub

    <Fact>
    Public Sub ListsCatalogsAndProperties_AndReportsUnknownNames()
        ' The material and surface catalog lists start with a fixed entry ("None" or "Default")
        ' before the seeded names, and an unknown catalog gives Nothing rather than an empty
        ' array.
        Assert.Equal({"None", "Glass"}, Db.GetMaterialCatalogs())
        Assert.Equal({"BK7"}, Db.GetMaterialProperties("Glass"))
        Assert.Null(Db.GetMaterialProperties("Metals"))
        Assert.Equal({"Default", "Paints"}, Db.GetSurfacePropertyCatalogs())
        ' "DEFAULT" differs in case from "Default" and still reaches SurfaceProperties; the
        ' surface property lists start with "<None>".
        Assert.Equal({"<None>", "Black"}, Db.GetSurfaceProperties("DEFAULT"))
        Assert.Equal({"<None>", "White"}, Db.GetSurfaceProperties("Paints"))
        Assert.Equal({"Red"}, Db.GetFluorescenceProperties(Db.GetFluorescenceCatalogs()(0)))
        Assert.Equal({"Tab", "Rect", "Gauss", "One"}, Db.GetSrcProperties(Db.GetSrcCatalogs()(0)))
        Assert.True(Db.FluoPropertyExist("Dyes", "Red"))
        Assert.False(Db.FluoPropertyExist("Dyes", "Blue"))
        Assert.False(Db.SrcPropertyExist("Lamps", "Tab"))
    End Sub

    <Fact>
    Public Sub MissingDatabaseFile_Throws()
        ' Constructing the object does not fail; the first query raises a plain Exception, and the
        ' file must not be created as a side effect.
        Dim ex As Exception = Assert.Throws(Of Exception)(Function() New cTPSQLDB.cTPSQLDB(Path.Combine(Dir, "none.db")).GetSrcCatalogs())
        Assert.Equal("DB file not existing", ex.Message)
        Assert.False(File.Exists(Path.Combine(Dir, "none.db")))
    End Sub

    <Fact>
    Public Sub LoadsDye_WithSortedTables()
        Dim dye As clsSQLiteFluoresData = Db.GetFluoresData("Dyes", "Red")
        Assert.Equal("red dye", dye.Description)
        Assert.Equal(2.0, dye.PeakExtinction)
        Assert.Equal(0.9, dye.QunatumEfficiency)
        ' Wavelength 0.5 was inserted before 0.4, and 0.7 before 0.6, so both sorts reorder their
        ' tables.
        dye.SortExcitationTableByWavelength()
        dye.SortEmissionTableByWavelength()
        Assert.Equal({0.4, 0.5}, dye.ExciationTableWavelength)
        ' The expected values are RelativeExcitation scaled by the PeakExtinction of 2.0: 0.1 × 2
        ' = 0.2 and 0.6 × 2 = 1.2.
        Assert.Equal({0.2, 1.2}, dye.ExciationTableRealEx)
        Assert.Equal({0.6, 0.7}, dye.EmissionTableWavelength)
        Assert.Equal({1.0, 0.3}, dye.EmissionTableRelEm)
    End Sub

    <Fact>
    Public Sub TableSource_IntegratesEveryAzimuthProfile()
        Dim src As clsSQLiteSrcProperty = Db.GetSrcData("LEDs", "Tab")
        Assert.Equal("Table", src.SpectralType)
        Dim wl() As Double = Nothing, e() As Double = Nothing
        src.GetSourceSpectrum(wl, e)
        Assert.Equal({0.55}, wl)
        ' A uniform emissivity of 1 integrated over the hemisphere gives 2π, checked to one
        ' decimal.
        Assert.Equal(2 * Math.PI, e(0), 1)
        ' A single data row is closed at 90 degrees polar and 360 azimuth.
        Db.GetSrcData("LEDs", "One").GetSourceSpectrum(wl, e)
        Assert.Equal(2 * Math.PI, e(0), 1)
    End Sub

    <Fact>
    Public Sub RectangularAndGaussianSpectra()
        Dim wl() As Double = Nothing, e() As Double = Nothing
        Db.GetSrcData("LEDs", "Rect").GetSourceSpectrum(wl, e)
        ' Rounding removes floating error; the 0.5 to 0.6 rectangle becomes a step with two points
        ' at each edge and 0.05 of zero padding on each side.
        Assert.Equal({0.45, 0.5, 0.5, 0.6, 0.6, 0.65}, wl.Select(Function(v) Math.Round(v, 6)).ToArray())
        Assert.Equal({0.0, 0, 1, 1, 0, 0}, e)
        Db.GetSrcData("LEDs", "Gauss").GetSourceSpectrum(wl, e)
        ' There are 51 samples, with the peak of 1 at index 25 (0.55) and 0 at the last sample.
        Assert.Equal(51, wl.Length)
        Assert.Equal(0.55, wl(25), 6)
        Assert.Equal(1.0, e(25), 6)
        Assert.Equal(0.0, e(50))
        ' BW is the full width at half maximum: half the peak at 0.55 -/+ 0.01, read between the points.
        For Each x As Double In {0.54, 0.56}
            ' i is the last sample at or below x, so samples i and i + 1 bracket x for the linear
            ' interpolation.
            Dim i As Integer = Array.FindLastIndex(wl, Function(v) v <= x)
            Assert.Equal(0.5, e(i) + (e(i + 1) - e(i)) * (x - wl(i)) / (wl(i + 1) - wl(i)), 2)
        Next
    End Sub

End Class
