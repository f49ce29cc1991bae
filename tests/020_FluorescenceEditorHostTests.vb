Imports System.IO
Imports System.Data.SQLite
Imports System.Windows.Forms
Imports Xunit
Imports FluorescenceEditor

' A property database with one dye and one source, and the SollaTor host stand-in
' (stubs/SollaTor) answering its path, for 020's Tools plots and its export.
Public Class FluorescenceEditorHostFixture
    Implements IDisposable

    ''' <summary>
    ''' A port of its own, so this fixture's host does not collide with the hosts of the other
    ''' fixtures.
    ''' </summary>
    Public Const Port As String = "47120"
    Public Host As Process
    ''' <summary>
    ''' GUID-named, so each fixture run writes a new database file; Dispose deletes it.
    ''' </summary>
    Public ReadOnly Db As String = Path.Combine(Path.GetTempPath(), "fluo020_" & Guid.NewGuid().ToString("N") & ".db")

    Public Sub New()
        Using cn As New SQLiteConnection("Data Source=" & Db & ";")
            cn.Open()
            ' Each catalog row's TableName names its data tables by suffix. 'Dyes' goes with
            ' FLUORES-Dyes and its EmissionData and ExcitationData tables, and 'LEDs' goes with
            ' SURFSRC-LEDs and SURFSRC-LEDs-Data.
            Dim sql As New List(Of String) From {
                "CREATE TABLE [FluoresCatalogs] (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL, TableName TEXT NOT NULL)",
                "CREATE TABLE [FLUORES-Dyes] (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL, Description TEXT NOT NULL, U3 REAL, U4 REAL, PeakExtinction REAL NOT NULL, QuantumEfficiency REAL NOT NULL)",
                "CREATE TABLE [FLUORES-Dyes-EmissionData] (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL, Temperature REAL NOT NULL, Wavelength REAL NOT NULL, RelativeEmission REAL NOT NULL)",
                "CREATE TABLE [FLUORES-Dyes-ExcitationData] (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL, Temperature REAL NOT NULL, Wavelength REAL NOT NULL, RelativeAbsorption REAL NOT NULL, RelativeExcitation REAL NOT NULL)",
                "CREATE TABLE [SurfaceSourceCatalogs] (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL, TableName TEXT NOT NULL)",
                "CREATE TABLE [SURFSRC-LEDs] (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL, Description TEXT NOT NULL, SpectralType INTEGER NOT NULL, AngularType INTEGER NOT NULL, Photometric INTEGER NOT NULL, PerArea INTEGER NOT NULL, TotalEmission REAL NOT NULL, Wavelength1 REAL NOT NULL, Wavelength2 REAL NOT NULL, Angle1 REAL NOT NULL, Angle2 REAL NOT NULL)",
                "CREATE TABLE [SURFSRC-LEDs-Data] (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL, Temperature REAL NOT NULL, Wavelength REAL NOT NULL, PolarAngle REAL NOT NULL, AziAngle REAL NOT NULL, Emissivity REAL NOT NULL)",
                "INSERT INTO [FluoresCatalogs] (Name, TableName) VALUES ('Dyes', 'Dyes')",
                "INSERT INTO [FLUORES-Dyes] (Name, Description, U3, U4, PeakExtinction, QuantumEfficiency) VALUES ('Dye1', 'Red dye', 0, 0, 80000, 0.8)",
                "INSERT INTO [SurfaceSourceCatalogs] (Name, TableName) VALUES ('LEDs', 'LEDs')",
                "INSERT INTO [SURFSRC-LEDs] (Name, Description, SpectralType, AngularType, Photometric, PerArea, TotalEmission, Wavelength1, Wavelength2, Angle1, Angle2) VALUES ('LED1', 'White LED', 3, 4, 0, 0, 1, 0, 0, 0, 0)"}
            ' Seven wavelengths from 0.4 to 0.7 in steps of 0.05. At i = 0 (0.4) absorption is 1 -
            ' 0.1*5 = 0.5 and excitation 0.8 - 0.1*4 = 0.4; at i = 2 (0.5) both peak, at 1 and
            ' 0.8.
            For i As Integer = 0 To 6
                Dim wl As Double = 0.4 + 0.05 * i
                ' InvariantCulture keeps "." as the decimal point in the SQL text whatever the
                ' machine's culture is.
                sql.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "INSERT INTO [FLUORES-Dyes-ExcitationData] (Name, Temperature, Wavelength, RelativeAbsorption, RelativeExcitation) VALUES ('Dye1', 25, {0}, {1}, {2})", wl, 1 - Math.Abs(wl - 0.5) * 5, 0.8 - Math.Abs(wl - 0.5) * 4))
                ' Emission is the absorption shape moved 0.1 up in wavelength, so it peaks at 1 at
                ' 0.6.
                sql.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "INSERT INTO [FLUORES-Dyes-EmissionData] (Name, Temperature, Wavelength, RelativeEmission) VALUES ('Dye1', 25, {0}, {1})", wl + 0.1, 1 - Math.Abs(wl - 0.5) * 5))
                ' Two polar by five azimuth angles give ten rows per wavelength, all with
                ' emissivity 1 + i. The source therefore has no angular variation, with 70 rows in
                ' all.
                For Each polar As Integer In {0, 90}
                    For Each azi As Integer In {0, 90, 180, 270, 360}
                        sql.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "INSERT INTO [SURFSRC-LEDs-Data] (Name, Temperature, Wavelength, PolarAngle, AziAngle, Emissivity) VALUES ('LED1', 25, {0}, {1}, {2}, {3})", wl, polar, azi, 1 + i))
                    Next
                Next
            Next
            ' Statements run one at a time in list order, so each table exists before its inserts.
            For Each s As String In sql
                Using cmd As New SQLiteCommand(s, cn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        ' Set after the database is complete and before the host starts, so the host inherits both
        ' values.
        Environment.SetEnvironmentVariable("DDE_PORT", Port)
        Environment.SetEnvironmentVariable("SOLLATOR_PROPERTY_DB", Db)
        ' Unlike the 019 fixture, this one takes SollaTor.exe from the test assembly's own folder.
        Host = Process.Start(New ProcessStartInfo(Path.Combine(Path.GetDirectoryName(GetType(FluorescenceEditorHostFixture).Assembly.Location), "SollaTor.exe")) With {.UseShellExecute = False})
        HostStandIn.WaitUntilListening(Host, Port)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Host.Kill()
        Host.WaitForExit()
        ' ClearAllPools releases pooled SQLite connections, which would keep the file open, so the
        ' File.Delete after it can remove the database.
        SQLiteConnection.ClearAllPools()
        File.Delete(Db)
    End Sub
End Class

Public Class FluorescenceEditorHostTests
    Implements IClassFixture(Of FluorescenceEditorHostFixture), IDisposable

    Private F As frmMain

    ''' <summary>
    ''' DDE_PORT is reset for every test, since the variable is process-wide and the other fixtures
    ''' set their own ports; FluoMain gives each test a new main window.
    ''' </summary>
    Public Sub New(ByVal fixture As FluorescenceEditorHostFixture)
        Environment.SetEnvironmentVariable("DDE_PORT", FluorescenceEditorHostFixture.Port)
        F = FluoMain()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Setting a My.Forms default instance to Nothing disposes it, so no main window carries
        ' over into the next test.
        FluorescenceEditor.My.MyProject.Forms.frmMain = Nothing
    End Sub

    <Fact>
    Public Sub FluorescencePropertyPlot_FromTheHostsDatabase_GivesTheExEmAPictures()
        ' Reading the default instance creates the dialog on first use.
        Dim bg As frmMakeFluBG = FluorescenceEditor.My.MyProject.Forms.frmMakeFluBG
        bg.Show()
        ' The catalog list comes from FluoresCatalogs, which holds the single row 'Dyes'.
        Assert.Equal({"Dyes"}, bg.cbCatalog.Items.Cast(Of String).ToArray())
        bg.cbCatalog.SelectedIndex = 0
        ' Choosing the dye fills the boxes from its FLUORES-Dyes row: description, quantum
        ' efficiency 0.8 and peak extinction 80000.
        bg.cbName.SelectedIndex = 0
        Assert.Equal("Red dye", bg.TextBoxDescription.Text)
        Assert.Equal(0.8, CDbl(bg.TextBoxQuantumEff.Text))
        Assert.Equal(80000, CDbl(bg.TextBoxPeakMolarExt.Text))
        ' Button1 hides the dialog and gives the Em and A editors pictures the size of Chart2DBG,
        ' which itself stays hidden.
        bg.Button1.PerformClick()
        Assert.False(bg.Visible)
        Assert.False(F.Chart2DBG.Visible)
        Assert.Equal(F.Chart2DBG.Size, F.wbEm.GetOriginPicture().Size)
        Assert.Equal(F.Chart2DBG.Size, F.wbA.GetOriginPicture().Size)
        ' With the pictures in place, the reference-point button becomes enabled.
        Assert.True(F.cbSetRef1.Enabled)
        ' Dropped so that a later test builds a fresh dialog.
        FluorescenceEditor.My.MyProject.Forms.frmMakeFluBG = Nothing
    End Sub

    <Fact>
    Public Sub SourcePropertyPlot_FromTheHostsDatabase_GivesTheSPicture()
        Dim bg As frmMakeSrcBG = FluorescenceEditor.My.MyProject.Forms.frmMakeSrcBG
        bg.Show()
        bg.cbCatalog.SelectedIndex = 0
        bg.cbName.SelectedIndex = 0
        Assert.Equal("White LED", bg.TextBoxDescription.Text)
        ' Enabled for the LED row the fixture stored, with spectral type 3 and angular type 4.
        Assert.True(bg.ButtonG.Enabled)
        bg.ButtonG.PerformClick()
        Assert.False(bg.Visible)
        Assert.Equal(F.Chart2DBG.Size, F.wbS.GetOriginPicture().Size)
        FluorescenceEditor.My.MyProject.Forms.frmMakeSrcBG = Nothing
    End Sub

    <Fact>
    Public Sub ExportToSollaTor_WritesTheDyeTables_AndTheHostImportsThem()
        ' FluoDye makes A flat at 0.01, and the export dialog shows that as the peak extinction.
        FluoDye(F)
        Dim ex As frmFluExport = FluorescenceEditor.My.MyProject.Forms.frmFluExport
        ex.Show()
        Assert.Equal(0.01, CDbl(ex.txtPeakExt.Text), 6)
        ex.txtName.Text = "Dye2"
        Dim fn As String = Path.GetTempFileName()
        ex.WritePropertyFile(fn)
        Dim lines() As String = File.ReadAllLines(fn)
        ' The fourth line carries the name typed into the dialog.
        Assert.Equal("Name" & vbTab & "Dye2", lines(3))
        ' The first data row is two lines below its title. It holds temperature 25 and wavelength
        ' 0.4, then A and Ex divided by the 0.01 peak: 0.01/0.01 = 1 and 0.005/0.01 = 0.5.
        Dim i As Integer = Array.IndexOf(lines, "Table_Excitation_Data")
        Dim row() As Double = lines(i + 2).Split(vbTab).Select(Function(v) CDbl(v)).ToArray()
        Assert.Equal({25, 0.4, 1, 0.5}, row.Select(Function(v) Math.Round(v, 6)))
        Dim j As Integer = Array.IndexOf(lines, "Table_Emission_Data")
        ' Emission values in the third column reach 1 at most, the height of FluoDye's Em peak.
        Assert.Equal(1.0, lines.Skip(j + 2).Max(Function(l) CDbl(l.Split(vbTab)(2))), 6)
        ' The written file is then handed to the host, and the import must report success.
        Assert.True(ex.ImportToSollaTor(fn))
        File.Delete(fn)
        FluorescenceEditor.My.MyProject.Forms.frmFluExport = Nothing
    End Sub
End Class
