''' <summary>
''' Lets the user pick a light-source record from a SQLite database and turns its spectrum into a
''' background picture on the main form. The database path comes either from a running simulator
''' through GetDatabaseFilePath or from a file dialog, and either route calls LoadPropertyCatalog to
''' open TPDB. Choosing a catalog fills the name list, and choosing a name fills the description
''' fields. The generate button checks that the catalog and name pair exists, plots the spectrum on
''' frmMain's chart, passes the bitmap to frmMain.wbS and calls frmMain.AutoGenerateSrcBG.
''' </summary>
Public Class frmMakeSrcBG
    Dim DBPath As String
    ''' <summary>
    ''' Created again by each LoadPropertyCatalog call, and the selection and generate handlers use
    ''' whichever instance was created last.
    ''' </summary>
    Dim TPDB As cTPSQLDB.cTPSQLDB
    Dim SrcProperty As cTPSQLDB.clsSQLiteSrcProperty

    Private Sub SQLiteViewer_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Cancelling the close and hiding the form keeps this instance alive, so the loaded lists
        ' and selections are still there when it is shown again.
        Me.Visible = False
        e.Cancel = True
    End Sub

    Private Sub SQLiteViewer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' An empty result means the simulator path could not be obtained, and DBPath then keeps
        ' its earlier value.
        TextBoxSQLitePath.Text = GetDatabaseFilePath()
        If TextBoxSQLitePath.Text = "" Then
            MsgBox("Can't Find your SollaTor. Please check your SollaTor installation again.")
        Else
            DBPath = TextBoxSQLitePath.Text
        End If
    End Sub

    Private Sub LoadPropertyCatalog()
        Dim Catalog() As String
        TPDB = New cTPSQLDB.cTPSQLDB(DBPath)
        Catalog = TPDB.GetSrcCatalogs
        cbCatalog.Items.Clear()
        For i = 0 To Catalog.Length - 1
            cbCatalog.Items.Add(Catalog(i))
        Next
    End Sub

    Private Sub LoadPropertyName(ByVal CatalogName As String)
        Dim SrcProperties() As String
        SrcProperties = TPDB.GetSrcProperties(CatalogName)
        ' The placeholder stays in the box until a name is picked, because clearing the items does
        ' not reset the text.
        cbName.Text = "<Select Source>"
        cbName.Items.Clear()
        For i = 0 To SrcProperties.Length - 1
            cbName.Items.Add(SrcProperties(i))
        Next
    End Sub

    ''' <summary>
    ''' The handler passes TextBox.Text properties here, and VB writes the ByRef values back into
    ''' those properties when the call returns.
    ''' </summary>
    Private Sub LoadPropertyInfo(ByVal CatalogName As String, ByVal PropertyName As String, ByRef Description As String, ByRef SpectralType As String, ByRef AngularType As String)
        SrcProperty = TPDB.GetSrcData(CatalogName, PropertyName, False)
        Description = SrcProperty.Description
        SpectralType = SrcProperty.SpectralType
        AngularType = SrcProperty.AngularType
    End Sub
    Private Sub GenerateDataBitmap(ByVal CatalogName As String, ByVal PropertyName As String)
        Dim yValues() As Double
        Dim xValues() As Double
        ' This call passes True where LoadPropertyInfo passes False, and this is the path that
        ' then reads the spectrum arrays.
        SrcProperty = TPDB.GetSrcData(CatalogName, PropertyName, True)
        SrcProperty.GetSourceSpectrum(xValues, yValues)

        frmMain.Chart2DBG.Visible = True
        ' Removing the previous TempCurve first keeps exactly one curve on the chart when a source
        ' is generated more than once.
        frmMain.Chart2DBG._DeleteCurve("TempCurve")
        frmMain.Chart2DBG._AddCurve(xValues, yValues, "TempCurve")
        frmMain.Chart2DBG._EditCurveColor("TempCurve", Color.SteelBlue)
        frmMain.Chart2DBG._EditCurveWidth("TempCurve", 2)
        frmMain.Chart2DBG._EditMarkSize("TempCurve", 0)
        frmMain.Chart2DBG._AxisLabel_x = "Wavelength(um)"
        frmMain.Chart2DBG._AxisLabel_y = "Relative Intensity"
        frmMain.Chart2DBG._AT_Scale_y = True
        frmMain.Chart2DBG._AT_Scale_y = False
        frmMain.Chart2DBG.Ymin = 0

        ' The chart is redrawn before GetWholeBMP so the captured bitmap contains the new curve
        ' and axis settings, and it is hidden again once the bitmap has been taken.
        frmMain.Chart2DBG.Refresh()
        frmMain.wbS.SetOriginPicture(frmMain.Chart2DBG.GetWholeBMP)
        frmMain.Chart2DBG.Visible = False
    End Sub

    Private Sub cbCatalog_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbCatalog.SelectedIndexChanged
        LoadPropertyName(cbCatalog.SelectedItem)
    End Sub

    Private Sub cbName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbName.SelectedIndexChanged
        LoadPropertyInfo(cbCatalog.SelectedItem, cbName.SelectedItem, TextBoxDescription.Text, TextBoxSpectralType.Text, TextBoxAngularType.Text)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonG.Click
        ' The check uses the combo boxes' Text, so typed text is validated against the database
        ' and the placeholder name fails.
        If TPDB.SrcPropertyExist(cbCatalog.Text, cbName.Text) Then
            GenerateDataBitmap(cbCatalog.Text, cbName.Text)
            ' The picture must be set on wbS before AutoGenerateSrcBG runs.
            frmMain.AutoGenerateSrcBG()
            Me.Visible = False
        Else
            MsgBox("Selected Source Property is invalid. Please select again.")
        End If

    End Sub

    Private Sub cbAutoGetPath_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbAutoGetPath.CheckedChanged
        If cbAutoGetPath.Checked Then
            TextBoxSQLitePath.Text = GetDatabaseFilePath()
            DBPath = TextBoxSQLitePath.Text
            TextBoxSQLitePath.Enabled = False
            LoadPropertyCatalog()
        End If
    End Sub

    Private Function GetDatabaseFilePath() As String
        Dim TP As clsTPBasicClass.clsTPBasicClass

        Try
            TP = New clsTPBasicClass.clsTPBasicClass(True, True)
        Catch ex As Exception
            ' Known failures are matched by substring in the exception text; they and any other
            ' exception all return an empty path.
            If InStr(ex.ToString, "Unable to initialize DDE") > 0 Then
                MsgBox("Unable to establish DDE connection to SollaTor, exporting terminated!", , "Error")
                TP = Nothing
                Return ""
            ElseIf InStr(ex.ToString, "Unable to Launch SollaTor") > 0 Then
                MsgBox("Unable to launch SollaTor, please check the installation of the specified SollaTor", , "Error")
                TP = Nothing
                Return ""
            End If
            TP = Nothing
            Return ""
        End Try

        Dim st As Long = My.Computer.Clock.TickCount
        Dim ret As Boolean = False
        ' Polls for up to 5000 ms, and DoEvents keeps the form responsive while it waits.
        Do Until ret Or (My.Computer.Clock.TickCount - st > 5000)
            ret = clsTPBasicClass.clsTPBasicClass.IsSimulatorExist()
            My.Application.DoEvents()
        Loop
        Dim DbPath As String
        ' The path is read only if the simulator was detected within the wait.
        If ret Then DbPath = TP.GetCurrentUsedSQLiteDatabasePath()
        TP = Nothing
        Return DbPath
    End Function

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
        DBPath = OpenFileDialog1.FileName
        TextBoxSQLitePath.Text = DBPath
        ' Unchecking is harmless because the CheckedChanged handler only acts when the box is
        ' checked, so the chosen file path is not overwritten.
        cbAutoGetPath.Checked = False
        LoadPropertyCatalog()
    End Sub

    Private Sub ButtonC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonC.Click
        Me.Visible = False
    End Sub

    Private Sub TextBoxSpectralType_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxSpectralType.TextChanged
        ' A spectral type of "Solar" disables generation, and any other text enables it.
        If TextBoxSpectralType.Text = "Solar" Then
            ButtonG.Enabled = False
        Else
            ButtonG.Enabled = True
        End If
    End Sub
End Class
