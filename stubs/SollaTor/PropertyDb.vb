' Part of the SollaTor host stand-in (see Host.vb): the host's property database. When the file its
' setting names does not exist, it is made from 002's schema (PropertyDatabase.sql, embedded) with one
' catalog of each kind and one plain entry in each.
Imports System.Data.SQLite

''' <summary>
''' Returns the property database path, taken from the SOLLATOR_PROPERTY_DB environment variable or
''' else the home folder, and first builds that SQLite file from the embedded schema script with one
''' sample catalog and entry of each kind.
''' </summary>
Module PropertyDb

    Public Function DbPath() As String
        Dim db As String = Environment.GetEnvironmentVariable("SOLLATOR_PROPERTY_DB")
        If String.IsNullOrEmpty(db) Then db = IO.Path.Combine(Host.Home, "SollaTor.db")
        If Not File.Exists(db) Then Create(db)
        Return db
    End Function

    Private Sub Create(ByVal db As String)
        Using cn As New SQLiteConnection("Data Source=" & db & ";")
            cn.Open()
            Exec(cn, New StreamReader(GetType(PropertyDb).Assembly.GetManifestResourceStream("PropertyDatabase.sql")).ReadToEnd())
            Exec(cn, "INSERT INTO [MaterialCatalogs] (Name, TableName) VALUES (@p0, @p0)", "Glass")
            Exec(cn, "INSERT INTO [SurfaceCatalogs] (Name, TableName) VALUES (@p0, @p0)", "Paints")
            Exec(cn, "INSERT INTO [FluoresCatalogs] (Name, TableName) VALUES (@p0, @p0)", "Dyes")
            Exec(cn, "INSERT INTO [SurfaceSourceCatalogs] (Name, TableName) VALUES (@p0, @p0)", "LEDs")
            Exec(cn, "INSERT INTO [MATL-Glass] (Name) VALUES (@p0)", "Glass 1.5")
            Exec(cn, "INSERT INTO [SurfaceProperties] (Name) VALUES (@p0)", "Perfect Absorber")
            Exec(cn, "INSERT INTO [SURF-Paints] (Name) VALUES (@p0)", "White Paint")
            Exec(cn, "INSERT INTO [FLUORES-Dyes] (Name, Description, PeakExtinction, QuantumEfficiency) VALUES (@p0, @p1, @p2, @p3)", "Dye 1", "plain dye", 1.0, 0.9)
            Exec(cn, "INSERT INTO [FLUORES-Dyes-ExcitationData] (Name, Temperature, Wavelength, RelativeAbsorption, RelativeExcitation) VALUES (@p0, 300, @p1, 1, 1)", "Dye 1", 0.45)
            Exec(cn, "INSERT INTO [FLUORES-Dyes-EmissionData] (Name, Temperature, Wavelength, RelativeEmission) VALUES (@p0, 300, @p1, 1)", "Dye 1", 0.55)
            Exec(cn, "INSERT INTO [SURFSRC-LEDs] (Name, Description, SpectralType, AngularType, Wavelength1, Wavelength2) VALUES (@p0, @p1, 1, 0, @p2, @p3)", "LED 1", "plain source", 0.55, 0.02)
            Exec(cn, "INSERT INTO [SURFSRC-LEDs-Data] (Name, Temperature, Wavelength, PolarAngle, AziAngle, Emissivity) VALUES (@p0, 300, @p1, 0, 0, 1)", "LED 1", 0.55)
        End Using
    End Sub

    Private Sub Exec(ByVal cn As SQLiteConnection, ByVal sql As String, ByVal ParamArray values() As Object)
        Using cmd As SQLiteCommand = cn.CreateCommand()
            cmd.CommandText = sql
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

End Module
