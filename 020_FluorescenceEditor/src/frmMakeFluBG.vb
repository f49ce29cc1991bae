''' <summary>
''' Lets the user pick a fluorescence property from a SQLite database and turns its excitation,
''' emission and absorption tables into chart bitmaps for frmMain. DBPath comes from the running
''' simulator or from a browsed file, and LoadPropertyCatalog then creates TPDB. That must happen
''' before the combo handlers or Button1 run, because they all use TPDB. Picking a catalog fills the
''' property list, and picking a property fills the text boxes. Button1 checks that the property
''' exists, then renders the three pictures and calls frmMain.AutoGenerateFluoBG. Closing only hides
''' the form, so the path, connection and selections are kept for the next showing.
''' </summary>
Public Class frmMakeFluBG
    Private DBPath As String

    Private TPDB As cTPSQLDB.cTPSQLDB
    Private FluProperty As cTPSQLDB.clsSQLiteFluoresData

    '====================================================================================

    Private Sub SQLiteViewer_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Hiding and cancelling the close keeps this instance alive, so DBPath, TPDB and the combo
        ' contents are still there when the form is shown again.
        Me.Visible = False
        e.Cancel = True
    End Sub

    Private Sub SQLiteViewer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' GetDatabaseFilePath returns "" on a connection failure and Nothing on a timeout; the
        ' TextBox shows both as "", so the test below catches either.
        TextBoxSQLitePath.Text = GetDatabaseFilePath()
        If TextBoxSQLitePath.Text = "" Then
            MsgBox("Can't Find your SollaTor. Please check your SollaTor installation again.")
            Exit Sub
        Else
            ' Only the path is stored here; the catalog list is filled later, by the auto-path
            ' checkbox or by browsing.
            DBPath = TextBoxSQLitePath.Text
        End If

    End Sub

    '=========================================================================================================
    '---------------------------------------Database Information--------------------------------------
    '================================================================================================

    Private Sub LoadPropertyCatalog()
        ' A new database object is built on every call, so browsing to another file switches every
        ' later query to that file.
        TPDB = New cTPSQLDB.cTPSQLDB(DBPath)

        Dim CatalogArray() = TPDB.GetFluorescenceCatalogs()

        ' The list is cleared first so repeated loads do not pile up duplicate catalogs; an empty
        ' result leaves the list empty.
        cbCatalog.Items.Clear()
        For Jcnt As Integer = 0 To CatalogArray.Length - 1
            cbCatalog.Items.Add(CatalogArray(Jcnt))
        Next


    End Sub

    Private Sub LoadPropertyName(ByVal CatalogName As String)
        Dim PropertyArray() = TPDB.GetFluorescenceProperties(CatalogName)

        ' The placeholder stays in Text until a property is picked, and Button1 reads Text rather
        ' than SelectedItem, so the placeholder is what gets checked if nothing is chosen.
        cbName.Text = "<Select Property>"

        cbName.Items.Clear()
        For Jcnt As Integer = 0 To PropertyArray.Length - 1
            cbName.Items.Add(PropertyArray(Jcnt))
        Next

    End Sub

    ''' <summary>
    ''' The ByRef outputs are bound to TextBox.Text properties by the caller; VB copies a property
    ''' argument in and writes it back on return, which is how the boxes get updated.
    ''' </summary>
    Private Sub LoadPropertyInfo(ByVal CatalogName As String, ByVal PropertyName As String, ByRef Description As String, ByRef QuantumEff As String, ByRef PME As String)

        ' Passes False, unlike GenerateDataBitmap which passes True before reading the tables;
        ' only the scalar fields are read here.
        FluProperty = TPDB.GetFluoresData(CatalogName, PropertyName, False)

        Description = FluProperty.Description

        QuantumEff = FluProperty.QunatumEfficiency

        PME = FluProperty.PeakExtinction

    End Sub

    Private Sub GenerateDataBitmap(ByVal CatalogName As String, ByVal PropertyName As String)

        FluProperty = TPDB.GetFluoresData(CatalogName, PropertyName, True)

        ' Both tables are sorted by wavelength so each curve is drawn from left to right, not
        ' zigzagging in stored order.
        FluProperty.SortEmissionTableByWavelength()
        FluProperty.SortExcitationTableByWavelength()
        '---------------------------Chart----------------------------------

        '1. Plot in chart, Get plot BMP pic

        frmMain.Chart2DBG.Visible = True

        '==generate original data pic

        frmMain.Chart2DBG._DeleteCurve("TempCurve")
        ' All three passes reuse the single curve name TempCurve, and deleting it first keeps
        ' exactly one curve on the chart for each snapshot.
        frmMain.Chart2DBG._AddCurve(FluProperty.ExciationTableWavelength, FluProperty.ExciationTableRealEx, "TempCurve")
        frmMain.Chart2DBG._EditCurveColor("TempCurve", Color.SteelBlue)
        frmMain.Chart2DBG._EditCurveWidth("TempCurve", 2)
        frmMain.Chart2DBG._EditMarkSize("TempCurve", 0)

        frmMain.Chart2DBG._AxisLabel_x = "Wavelength(um)"
        frmMain.Chart2DBG._AxisLabel_y = "Relative Excitation"
        frmMain.Chart2DBG._AT_Scale_y = True

        ' Y auto-scale is switched on and then off again before Ymin is pinned to 0.
        frmMain.Chart2DBG._AT_Scale_y = False
        frmMain.Chart2DBG.Ymin = 0
        ' Refresh must come before GetWholeBMP so the captured bitmap shows the curve just added,
        ' not the previous one.
        frmMain.Chart2DBG.Refresh()


        frmMain.wbEx.SetOriginPicture(frmMain.Chart2DBG.GetWholeBMP())

        '==generate original data pic
        frmMain.Chart2DBG._DeleteCurve("TempCurve")
        ' The emission curve uses its own wavelength column, which can differ in range and length
        ' from the excitation table.
        frmMain.Chart2DBG._AddCurve(FluProperty.EmissionTableWavelength, FluProperty.EmissionTableRelEm, "TempCurve")
        frmMain.Chart2DBG._EditCurveColor("TempCurve", Color.SteelBlue)
        frmMain.Chart2DBG._EditCurveWidth("TempCurve", 2)
        frmMain.Chart2DBG._EditMarkSize("TempCurve", 0)

        frmMain.Chart2DBG._AxisLabel_x = "Wavelength(um)"
        frmMain.Chart2DBG._AxisLabel_y = "Relative Emission"
        frmMain.Chart2DBG._AT_Scale_y = True

        frmMain.Chart2DBG._AT_Scale_y = False
        frmMain.Chart2DBG.Ymin = 0
        frmMain.Chart2DBG.Refresh()


        frmMain.wbEm.SetOriginPicture(frmMain.Chart2DBG.GetWholeBMP())


        '==generate original data pic
        frmMain.Chart2DBG._DeleteCurve("TempCurve")
        ' Absorption is plotted against the excitation wavelengths, using the RealAb column of the
        ' same table.
        frmMain.Chart2DBG._AddCurve(FluProperty.ExciationTableWavelength, FluProperty.ExciationTableRealAb, "TempCurve")
        frmMain.Chart2DBG._EditCurveColor("TempCurve", Color.SteelBlue)
        frmMain.Chart2DBG._EditCurveWidth("TempCurve", 2)
        frmMain.Chart2DBG._EditMarkSize("TempCurve", 0)

        frmMain.Chart2DBG._AxisLabel_x = "Wavelength(um)"
        frmMain.Chart2DBG._AxisLabel_y = "Relative Absorption"
        frmMain.Chart2DBG._AT_Scale_y = True

        frmMain.Chart2DBG._AT_Scale_y = False
        frmMain.Chart2DBG.Ymin = 0
        frmMain.Chart2DBG.Refresh()


        frmMain.wbA.SetOriginPicture(frmMain.Chart2DBG.GetWholeBMP())

        ' The chart is visible only while the three pictures are captured.
        frmMain.Chart2DBG.Visible = False

    End Sub

    '=========================================================================================================
    '---------------------------------------Catalog Selection--------------------------------------
    '================================================================================================


    Private Sub cbCatalog_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbCatalog.SelectedIndexChanged

        ' SelectedItem is an Object and is converted to String implicitly when passed.
        LoadPropertyName(cbCatalog.SelectedItem)

    End Sub

    Private Sub cbName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbName.SelectedIndexChanged
        LoadPropertyInfo(cbCatalog.SelectedItem, cbName.SelectedItem, TextBoxDescription.Text, TextBoxQuantumEff.Text, TextBoxPeakMolarExt.Text)
    End Sub

    '=========================================================================================================
    '---------------------------------------Load Property Data--------------------------------------
    '================================================================================================

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' Uses the combo Text, so a typed name is accepted if it exists in the database. The
        ' bitmaps are generated first so wbEx, wbEm and wbA hold this property's pictures when
        ' AutoGenerateFluoBG runs.
        If TPDB.FluoPropertyExist(cbCatalog.Text, cbName.Text) = True Then
            GenerateDataBitmap(cbCatalog.Text, cbName.Text)
            frmMain.AutoGenerateFluoBG()
            Me.Visible = False
        Else
            MsgBox("Selected Fluorescence Property is invalid. Please select again.")
        End If

    End Sub


    '=========================================================================================================
    '---------------------------------------Create DB Path Control--------------------------------------
    '================================================================================================

    Private Sub cbAutoGetPath_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbAutoGetPath.CheckedChanged
        ' Only checking the box has an effect; unchecking it, including from Button3, leaves the
        ' path untouched.
        If cbAutoGetPath.Checked = True Then
            TextBoxSQLitePath.Text = GetDatabaseFilePath()
            DBPath = TextBoxSQLitePath.Text
            TextBoxSQLitePath.Enabled = False
            LoadPropertyCatalog()
        End If

    End Sub


    ''' <summary>
    ''' Returns "" when the DDE link or launch fails, and Nothing
    ''' when the simulator is not found within the wait.
    ''' </summary>
    Private Function GetDatabaseFilePath() As String
        Dim SollaTor As clsTPBasicClass.clsTPBasicClass
        Try
            ' Any failure to create the connection ends in a message box and a "" result.
            SollaTor = New clsTPBasicClass.clsTPBasicClass(True, True)
        Catch ex As Exception
            '---------------------------------
            If InStr(ex.ToString, "Unable to initialize DDE") > 0 Then
                ' The exception is matched by a substring of ex.ToString; the first matching
                ' branch wins, and unmatched errors fall through to the generic message.
                MsgBox("Unable to establish DDE connection to SollaTor, exporting terminated!", 0, "Error")
                SollaTor = Nothing
                Return ""
            End If
            '---------------------------------
            If InStr(ex.ToString, "Unable to Launch SollaTor") > 0 Then
                MsgBox("Unable to launch SollaTor, please check the installation of the specified SollaTor", 0, "Error")
                SollaTor = Nothing
                Return ""
            End If
            '---------------------------------
            MsgBox("Unable to connect to SollaTor: " & ex.Message, 0, "Error")
            SollaTor = Nothing
            Return ""

        End Try

        '-------------------------------------
        Dim Time1 As Long = My.Computer.Clock.TickCount
        Dim Flag As Boolean = False

        ' Polls for up to 5000 ms of TickCount and exits as soon as the simulator is found; for
        ' example, if it appears at 1200 ms the loop stops there. DoEvents keeps the form
        ' responsive while it waits.
        Do Until (Flag Or ((My.Computer.Clock.TickCount - Time1) > 5000))
            Flag = clsTPBasicClass.clsTPBasicClass.IsSimulatorExist()

            My.Application.DoEvents()
        Loop
        '----------------------------
        If Flag = True Then
            ' If the wait times out the function name is never assigned, so the result is Nothing
            ' rather than "".
            GetDatabaseFilePath = SollaTor.GetCurrentUsedSQLiteDatabasePath
        End If

        SollaTor = Nothing
    End Function


    '=========================================================================================================
    '---------------------------------------Browse Path--------------------------------------
    '================================================================================================

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Cancelling leaves DBPath, TPDB and the current catalog list unchanged.
        If OpenFileDialog1.ShowDialog() = DialogResult.Cancel Then
            Exit Sub
        Else
            DBPath = OpenFileDialog1.FileName
            TextBoxSQLitePath.Text = DBPath
            ' DBPath is set before Checked is cleared, and the CheckedChanged handler ignores the
            ' unchecked state, so the browsed path is not overwritten.
            cbAutoGetPath.Checked = False

            LoadPropertyCatalog()

        End If
    End Sub

    ''' <summary>
    ''' Hides the form just as closing does, keeping its state.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Visible = False
    End Sub
End Class
