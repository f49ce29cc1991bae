' Runs the main MDI window of a scatter-data converter. Load checks the launch argument, parents
' and arranges the child forms, and sets up the file dialog and the working folder. File > Load
' and Add pick a format, import the file into the shared gData_* sets and optimize the ABg fit.
' They then pick the table or anisotropic export menus. The Origin, Subtract and Signature items
' rebuild gData_Drawn from gData_Origin or gData_Subtract and redraw the editor, chart and 3D
' view. Close resets the shared data and the menus.
Imports System.Math

Public Class frmMain

    ''' <summary>
    ''' Held so its Paint event can draw the background bitmap; Load finds it among the form's
    ''' controls.
    ''' </summary>
    Private WithEvents mMdiClient As MdiClient
    Private mTPLogo As Bitmap
    Private WithEvents mFileDialogEx As New ctrlFileDialogEx

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' LoadToolStripMenuItem_Click has no Handles clause, so this is its only wiring; adding
        ' one as well would run Load twice per click.
        AddHandler LoadToolStripMenuItem.Click, AddressOf LoadToolStripMenuItem_Click
    End Sub

    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Opens the help file whose path Load puts in HelpProvider1.HelpNamespace.
        If e.KeyCode = Keys.F1 Then
            Help.ShowHelp(Me, HelpProvider1.HelpNamespace)
        End If
    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


        'Check launch code
        Dim cmd() As String = Environment.GetCommandLineArgs
        If cmd Is Nothing Then
            MsgBox("BSDF Converter can only be launched from SollaTor Utilities menu", vbOKOnly, "BSDF Converter")
            End
        End If

        If cmd.Length = 1 Then
            MsgBox("BSDF Converter can only be launched from SollaTor Utilities menu", vbOKOnly, "BSDF Converter")
            End
        End If


        If Not subroutine.CheckLaunchCode(cmd(1)) Then
            MsgBox("BSDF Converter can only be launched from SollaTor Utilities menu", vbOKOnly, "BSDF Converter")
            End
        End If

        ' The MDI client area is a control the framework adds to the form, so it is found by type
        ' rather than by name.
        For Each ctl As Control In Controls
            If (TypeOf ctl Is MdiClient) Then
                mMdiClient = CType(ctl, MdiClient)
                Exit For
            End If
        Next

        mTPLogo = My.Resources.Resources.BG

        subroutine.FormatChk()

        ' MdiParent is set before any child is shown, so each child opens inside this window.
        frmAngManagerII.MdiParent = Me
        frmImportDataInfo.MdiParent = Me
        frmIncRaySelector.MdiParent = Me
        frm3DViewer.MdiParent = Me
        frmBetaChart.MdiParent = Me

        frmImportDataInfo.Hide()
        frmAngManagerII.Show()
        frm3DViewer.Show()
        frm3DViewer.Visible = True
        frm3DViewer.Width = 350
        frm3DViewer.Height = 350

        ' Called with Nothing right after the 3D viewer is shown, before any file is loaded.
        frmAngManagerII.UpdateCandelaPreview(Nothing)

        frmIncRaySelector.Show()
        frmBetaChart.Show()

        frmProgressBar.Hide()

        ' Called after the children are shown, because the layout reads their current sizes.
        FormsStartupPosition()


        mFileDialogEx.FileDlgFileName = ""
        mFileDialogEx.FileDlgFilter = "Scattermaster files (*.csv)|*.csv|OxyTech file (*.CSV)|*.CSV|LTW file (*.ltw)|*.ltw|SollaTor Candela file (*.txt)|*.txt|CASI file (*.*)|*.*|ALANOD file (*.txt; *.ind)|*.txt;*.ind|SPEOS file (*.bsdf)|*.bsdf|All files (*.*)|*.*"
        mFileDialogEx.FileDlgDefaultExt = "*.CSV"
        mFileDialogEx.FileDlgStartLocation = FileDialogExtenders.AddonWindowLocation.Bottom
        mFileDialogEx.FileDlgAddExtension = True
        mFileDialogEx.FileDlgFilter = "Scattermaster files (*.csv)|*.csv|OxyTech file (*.CSV)|*.CSV|LTW file (*.ltw)|*.ltw|SollaTor Candela file (*.txt)|*.txt|CASI file (*.*)|*.*|ALANOD file (*.txt; *.ind)|*.txt;*.ind|SPEOS file (*.bsdf)|*.bsdf|All files (*.*)|*.*"
        mFileDialogEx.FileDlgDefaultExt = "*.CSV"
        mFileDialogEx.FileDlgFileName = ""

        ' The help file is looked up in an "hlp" folder next to the executable.
        HelpProvider1.HelpNamespace = My.Application.Info.DirectoryPath + "\hlp\bsdfc.chm"


        'Initialize work directory
        gWorkingPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        gWorkingPath = gWorkingPath + "\DradaRex\BSDF Converter"
        If Not My.Computer.FileSystem.DirectoryExists(gWorkingPath) Then
            My.Computer.FileSystem.CreateDirectory(gWorkingPath)
        End If

    End Sub

    Private Sub ToolStripSplitButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Opens the table export dialog modelessly, and only once the 3D preview has been
        ' initialized.
        If frm3DViewer.D3DCandelaPreview.isInitialized Then
            Dialog_SaveFile_Table.Show()
            Dialog_SaveFile_Table.BringToFront()
        End If

    End Sub

    Private Sub mMdiClient_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles mMdiClient.Paint
        Dim logoOffX As Integer = Max(0, mTPLogo.Width - mMdiClient.Width)
        Dim logoOffY As Integer = Max(0, mTPLogo.Height - mMdiClient.Height)
        ' Stretches the bitmap over the whole client area, so it fills the MDI background at any
        ' window size.
        e.Graphics.DrawImage(mTPLogo, 0, 0, mMdiClient.Width, mMdiClient.Height)
    End Sub

    Private Sub FormsStartupPosition()

        frmAngManagerII.Location = New Point(0, 0)
        ' The angle manager sits at x = 0, so the 3D viewer's top is the manager's height. A
        ' 300-pixel-high manager puts the viewer at (0, 300).
        frm3DViewer.Location = New Point(0, frmAngManagerII.Location.X + frmAngManagerII.Height)
        frmIncRaySelector.Left = frmAngManagerII.Left + frmAngManagerII.Width
        frmIncRaySelector.Top = 0
        ' The beta chart goes right of the angle manager with a 5-pixel gap, starting just below
        ' the incident-ray selector.
        frmBetaChart.Location = New Point(frmAngManagerII.Left + frmAngManagerII.Width + 5, frmIncRaySelector.Top + frmIncRaySelector.Height)


    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        ' End skips the normal closing of forms, so the file dialog and the 3D viewer are disposed
        ' first.
        mFileDialogEx.Dispose()
        frm3DViewer.Dispose()
        End
    End Sub

    Private Sub TableToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TableToolStripMenuItem.Click

        ' mAniso_Flag is set before ShowDialog, so the dialog knows its mode when it opens; the
        ' Table menus export isotropic data and the Anisotropic menus export anisotropic data.
        Dialog_SaveFile_ABg.mAniso_Flag = False
        Dialog_SaveFile_ABg.ShowDialog()

    End Sub

    Private Sub AnisotropicToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AnisotropicToolStripMenuItem.Click

        Dialog_SaveFile_ABg.mAniso_Flag = True
        Dialog_SaveFile_ABg.ShowDialog()

    End Sub

    Private Sub TableToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TableToolStripMenuItem1.Click

        Dialog_SaveFile_Table.mAniso_Flag = False
        Dialog_SaveFile_Table.ShowDialog()

    End Sub

    Private Sub AnisotropicToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AnisotropicToolStripMenuItem1.Click

        Dialog_SaveFile_Table.mAniso_Flag = True
        Dialog_SaveFile_Table.ShowDialog()

    End Sub

    Private Sub CloseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseToolStripMenuItem.Click

        'Reset Data
        gDialogSave_ABg_Chk = False
        gDialogSave_Table_Chk = False
        ' gWvList is set to Nothing here and refilled by Load, so the wavelength editor shows an
        ' empty list while no data is open.
        gWvList = Nothing
        frmWvLEditor.Update_dgvWVs(gWvList)
        ' New empty instances replace the four data sets, instead of clearing them in place.
        gData_Origin = New clsSurfaceScatterData
        gData_Drawn = New clsSurfaceScatterData
        gData_Subtract = New clsSurfaceScatterData
        gData_Signature = New clsSurfaceScatterData
        ' gData_LoadChk is what Load tests to decide whether to switch the menu into its loaded
        ' state.
        gData_LoadChk = False

        frmIncRaySelector.DGV_IncRay.Rows.Clear()

        'Update toolstrip menu
        LoadToolStripMenuItem.Visible = True
        AddToolStripMenuItem.Visible = False
        CloseToolStripMenuItem.Visible = False
        ToolStripDropDownButton3.Visible = False

        mFileDialogEx.FileDlgFilter = "Scattermaster files (*.csv)|*.csv|OxyTech file (*.CSV)|*.CSV|LTW file (*.ltw)|*.ltw|SollaTor Candela file (*.txt)|*.txt|CASI file (*.*)|*.*|ALANOD file (*.txt; *.ind)|*.txt;*.ind|SPEOS file (*.bsdf)|*.bsdf|All files (*.*)|*.*"
        mFileDialogEx.FileDlgDefaultExt = "*.CSV"
        gFileFormat = FileFormat.CSV_SM

        'Update frmImportDatafile
        frmImportDataInfo.txtDataInfo.Text = ""

        'Update frmAngularEditor
        frmAngManagerII.AngEditor_Chart2D._DeleteCurve("curve0")
        frmAngManagerII.AngEditor_Chart2D.DeleteDrawObject("object0")
        frmAngManagerII.AngEditor_Chart2D.DeleteDrawObject("object1")
        frmAngManagerII.AngEditor_Chart2D.Refresh()
        frmAngManagerII.Text = "Beam shape profile editor"
        frmAngManagerII.CtrlAngSelector.ClearAngles()
        frmAngManagerII.CBox_AziAngle.Text = ""
        frmAngManagerII.CBox_AziAngle.Items.Clear()
        frmAngManagerII.TxtFbdAng_Fwd.Text = "0"
        frmAngManagerII.TxtFbdAng_Bck.Text = "0"
        frmAngManagerII.Refresh()

        'Update frm3DViewer
        frm3DViewer.D3DCandelaPreview.SetData(CType(Nothing, Double(,)))
        frm3DViewer.D3DCandelaPreview.DrawArrowOrNot = False
        frm3DViewer.D3DCandelaPreview.Draw3DMap()
        frm3DViewer.Label_Integral.Text = ""

        'Update frmBetaChart
        frmBetaChart.BSDFChart._DeleteCurve("data")
        frmBetaChart.BSDFChart._DeleteCurve("data-sig")
        frmBetaChart.BSDFChart._DeleteCurve("ABg")
        frmBetaChart.BSDFChart._DeleteCurve("Ctrl")
        frmBetaChart.BSDFChart.Refresh()


        'Update Dialog_SaveFile_ABg
        Dialog_SaveFile_ABg.UpdateDataGridView_ABg(False, True)

        'Update Dialog_SaveFile_Table
        Dialog_SaveFile_Table.UpdateDataGridView_Table(False, True)

        'Update Rel/Abs Incident angle
        frmAngManagerII.TxtFbdAng_Bck.Enabled = True
        gIncRelative_CHK = False

        'Update frmIncRaySelector
        frmIncRaySelector.DGV_IncRay.ReadOnly = False


    End Sub


    ''' <summary>
    ''' Imports one file into the shared data sets, in the format picked by the dialog filter. After
    ''' a successful import it runs the ABg pre-optimization and enables the export menus that fit
    ''' the data.
    ''' </summary>
    Private Sub AddToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddToolStripMenuItem.Click
        'add data to current selected incident ray titled by current title

        Dim tAng_Inc(), vReturnAng() As Double
        Dim Flag As Boolean = True

        gDialogSave_ABg_Chk = False
        gDialogSave_Table_Chk = False


        ' A cancelled file dialog leaves all data and the forbidden-angle boxes unchanged.
        If mFileDialogEx.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        'Default 
        frmAngManagerII.TxtFbdAng_Fwd.Text = "0"
        frmAngManagerII.TxtFbdAng_Bck.Text = "0"

        ' An empty or missing path brings the window forward and stops before any import.
        If mFileDialogEx.FileDlgFileName.Length = 0 Then
            Me.BringToFront()
            Exit Sub
        End If

        If Not My.Computer.FileSystem.FileExists(mFileDialogEx.FileDlgFileName) Then
            Me.BringToFront()
            Exit Sub
        End If

        ' The chosen filter gives the format (the filters in the order set in frmMain_Load); under
        ' "All files" an Excel workbook is read as PIDC, anything else in the last format.
        Dim FilterFormats() As FileFormat = {FileFormat.CSV_SM, FileFormat.CSV_OT, FileFormat.LTW, FileFormat.Candela, FileFormat.CASI, FileFormat.ALANOD, FileFormat.bsdf}
        If mFileDialogEx.FileDlgFilterIndex <= FilterFormats.Length Then
            ' FileDlgFilterIndex is 1-based, so index 3 picks FilterFormats(2), LTW. Index 8 ("All
            ' files") is past the seven entries and falls to the workbook test.
            gFileFormat = FilterFormats(mFileDialogEx.FileDlgFilterIndex - 1)
        ElseIf LCase(mFileDialogEx.FileDlgFileName) Like "*.xls*" Then
            gFileFormat = FileFormat.PIDC
        End If
        ' The European-decimal setting is read from the dialog at the time the file is picked.
        LoadedFileInEuropeanDecimalFormat = mFileDialogEx.SavedinEuropeanDecimal

        ' These locals start at 0, so if the angle dialog closes with neither OK nor Cancel, the
        ' import gets 0 for both the incident and the azimuth angle.
        Dim gInc, gAzi, gIncAngle, gAziAngle As Double


        Select Case gFileFormat
            Case FileFormat.CSV_SM

                'Get ready the incident angle
                Dialog_ImportFile.ShowDialog()
                If (Dialog_ImportFile.DialogResult = Windows.Forms.DialogResult.Cancel) Then
                    Exit Sub
                Else
                    If Dialog_ImportFile.DialogResult = Windows.Forms.DialogResult.OK Then
                        ' CDbl converts the typed text using the current culture's number format.
                        gIncAngle = CDbl(Dialog_ImportFile.TB_IncAngle.Text)
                        gAziAngle = CDbl(Dialog_ImportFile.TB_AziAngle.Text)
                    End If
                End If

                'Load the data
                Flag = subroutine.Import_Scattermaster_SR(mFileDialogEx.FileDlgFileName, gIncAngle, gAziAngle)
                frmBetaChart.BSDFChart.Xmin = 0.01
                gFileFormat = FileFormat.CSV_SM
                ' Only this format marks incident angles as relative, and it locks the ray grid.
                gIncRelative_CHK = True

                'Update Rel/Abs Incident angle
                frmIncRaySelector.DGV_IncRay.ReadOnly = True

            Case FileFormat.CSV_OT

                'Get ready the incident angle
                Dialog_ImportFile.ShowDialog()
                If (Dialog_ImportFile.DialogResult = Windows.Forms.DialogResult.Cancel) Then
                    Exit Sub
                Else
                    If Dialog_ImportFile.DialogResult = Windows.Forms.DialogResult.OK Then
                        gInc = CDbl(Dialog_ImportFile.TB_IncAngle.Text)
                        gAzi = CDbl(Dialog_ImportFile.TB_AziAngle.Text)
                    End If
                End If

                'Load the data
                Flag = subroutine.Import_OxyTech(mFileDialogEx.FileDlgFileName, gInc, gAzi)
                frmBetaChart.BSDFChart.Xmin = 0.01

                gFileFormat = FileFormat.CSV_OT

            Case FileFormat.PIDC
                'load Preditec data
                Flag = subroutine.Import_PIDC_XLS(mFileDialogEx.FileDlgFileName)
                frmBetaChart.BSDFChart.Xmin = 0.01
                gFileFormat = FileFormat.PIDC

            Case FileFormat.LTW

                'load LTW file
                Flag = subroutine.Import_LTW(mFileDialogEx.FileDlgFileName)
                frmBetaChart.BSDFChart.Xmin = 0.01

                gFileFormat = FileFormat.LTW

            ' Both formats go through the same reader, and the stored format becomes Candela in
            ' either case.
            Case FileFormat.Candela, FileFormat.bsdf

                'Get ready the incident angle
                Dialog_ImportFile.ShowDialog()
                If (Dialog_ImportFile.DialogResult = Windows.Forms.DialogResult.Cancel) Then
                    Exit Sub
                Else
                    If Dialog_ImportFile.DialogResult = Windows.Forms.DialogResult.OK Then
                        gIncAngle = CDbl(Dialog_ImportFile.TB_IncAngle.Text)
                        gAziAngle = CDbl(Dialog_ImportFile.TB_AziAngle.Text)
                    End If
                End If

                'Load the data
                Flag = subroutine.Import_TPCandelaFile(mFileDialogEx.FileDlgFileName, gIncAngle, gAziAngle)
                frmBetaChart.BSDFChart.Xmin = 0.01

                gFileFormat = FileFormat.Candela

            Case FileFormat.CASI

                Dim filesplit() As String = mFileDialogEx.FileDlgFileName.Split("\"c, "/"c)
                Dim i As Integer
                Dim dFileName As String
                Dim SigFileName As String

                Dim k As Integer = 0
                ' k ends at the last non-empty part of the path, so a trailing separator is
                ' skipped and dFileName holds the file name.
                For i = 0 To UBound(filesplit)
                    If filesplit(i) <> "" Then
                        k = i
                    End If
                Next

                dFileName = filesplit(k)

                'Load the asymmetric "Ind"
                Flag = subroutine.Import_BSDFWizardFormatFile(mFileDialogEx.FileDlgFileName, SigFileName, 0)

                'Load the signature
                Dim STR_SigFile As String = mFileDialogEx.FileDlgFileName.Replace(dFileName, SigFileName)
                Dim gIncInDeg As Double = GetIncDegFromBSDFWizardFormat(mFileDialogEx.FileDlgFileName)
                Dim flag2 As Boolean = subroutine.Import_SignatureFile(STR_SigFile, gIncInDeg, SigFileName)

                ' The subtracted data set is built only when the signature file was imported.
                If flag2 = True Then
                    subroutine.Import_BSDFFile_Subtract(mFileDialogEx.FileDlgFileName, STR_SigFile, 0)
                End If


                ' CASI and ALANOD data start the chart axis at 0.0001, while the other formats
                ' start it at 0.01.
                frmBetaChart.BSDFChart.Xmin = 0.0001

                gFileFormat = FileFormat.CASI

            Case FileFormat.ALANOD
                ' Mid is 1-based, so Mid(s, Len - 2, 3) takes the last three characters. For
                ' "a.txt" (length 5), Mid(s, 3, 3) is "txt". The test is case-sensitive.
                If Mid(mFileDialogEx.FileDlgFileName, mFileDialogEx.FileDlgFileName.Length - 2, 3) = "txt" Then
                    Dim IncAngleInDeg As Double
                    Dim vReturnAng2 As Double

                    IncAngleInDeg = GetIncDegOfOxy2(mFileDialogEx.FileDlgFileName)
                    vReturnAng2 = 0
                    subroutine.InitiateProgressBar(mFileDialogEx.FileDlgFileName, 0)

                    'Load the asymmetric "Ind"
                    Flag = subroutine.Import_OxyTech2(mFileDialogEx.FileDlgFileName, IncAngleInDeg, vReturnAng2)

                    frmBetaChart.BSDFChart.Xmin = 0.0001

                    gFileFormat = FileFormat.ALANOD
                ElseIf Mid(mFileDialogEx.FileDlgFileName, mFileDialogEx.FileDlgFileName.Length - 2, 3) = "ind" Then

                    'Load the asymmetric "Ind"
                    Flag = subroutine.Import_OxyTech3(mFileDialogEx.FileDlgFileName, 0)

                    frmBetaChart.BSDFChart.Xmin = 0.0001

                    gFileFormat = FileFormat.ALANOD
                End If

        End Select


        Me.BringToFront()

        ' A failed import stops the timer and hides the progress bar before leaving, so the
        ' optimization never runs on partial data.
        If Flag = False Then
            gTime.Enabled = False
            frmProgressBar.Hide()
            Exit Sub
        End If

        'perform A,Beta optimization

        Dim vTime As ApplicationServices.WindowsFormsApplicationBase

        'Updating Progress bar Label2
        vTime = New ApplicationServices.WindowsFormsApplicationBase

        frmProgressBar.Label_Status.Text = "Optimizing A,B,g..."
        vTime.DoEvents()

        'Pre-optimize ABg at each incident angle
        subroutine.PreOptimizeABg_EachIncAngle()

        'Check if loaded data is anisotropic or not
        gAnisotropicFlag = False
        tAng_Inc = gData_Drawn.GetIncAngle_INC
        Array.Sort(tAng_Inc)
        For IncAngleIndex As Integer = 0 To UBound(tAng_Inc)

            vReturnAng = gData_Drawn.GetAziAngle_INC(tAng_Inc(IncAngleIndex))

            If vReturnAng.Length > 1 Then
                gAnisotropicFlag = True
            End If

        Next

        ' Exactly one export mode is enabled in each of the two export menus, the one that matches
        ' the loaded data.
        If gAnisotropicFlag Then
            TableToolStripMenuItem.Enabled = False
            AnisotropicToolStripMenuItem.Enabled = True
            TableToolStripMenuItem1.Enabled = False
            AnisotropicToolStripMenuItem1.Enabled = True
        Else
            TableToolStripMenuItem.Enabled = True
            AnisotropicToolStripMenuItem.Enabled = False
            TableToolStripMenuItem1.Enabled = True
            AnisotropicToolStripMenuItem1.Enabled = False
        End If

        gTime.Enabled = False
        frmProgressBar.Hide()

        'Update Rel/Abs Incident angle
        If (Abs(gIncAngle_INC) < 0.001) Then
            frmAngManagerII.TxtFbdAng_Bck.Enabled = False
        Else
            frmAngManagerII.TxtFbdAng_Bck.Enabled = True
        End If


    End Sub

    Private Sub OriginToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OriginToolStripMenuItem1.Click

        ' Checked already holds its new value here. When checked, gData_Drawn is rebuilt from the
        ' original spheres. When unchecked, the view switches to subtracted data, and falls back
        ' to the original if no signature matches the current sphere.
        If OriginToolStripMenuItem1.Checked = True Then

            SubtractToolStripMenuItem1.Checked = False
            ' Spheres are indexed from 1 to NumOfSphereData. Each sphere is re-added with its own
            ' forward and backward forbidden radii, and the intensity radio button picks the data
            ' type.
            For i As Integer = 1 To gData_Origin.NumOfSphereData
                Dim i_sphere As clsSphereData = gData_Origin.SphereData(i)
                If frmAngManagerII.RBtn_Intensity.Checked = True Then
                    gData_Drawn.AddSphereWithDataProcess_Fbd(i_sphere, gData_Origin.SphereData(i).ForbiddenRadius_Fwd, gData_Origin.SphereData(i).ForbiddenRadius_Bck, clsSphereData.DataTypes.INTENSITY)
                Else
                    gData_Drawn.AddSphereWithDataProcess_Fbd(i_sphere, gData_Origin.SphereData(i).ForbiddenRadius_Fwd, gData_Origin.SphereData(i).ForbiddenRadius_Bck, clsSphereData.DataTypes.BSDF)
                End If
            Next

            ' The forbidden-angle boxes show the radii of the sphere at the current incident and
            ' azimuth angle.
            frmAngManagerII.TxtFbdAng_Fwd.Text = gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC).ForbiddenRadius_Fwd.ToString
            frmAngManagerII.TxtFbdAng_Bck.Text = gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC).ForbiddenRadius_Bck.ToString

        Else

            SubtractToolStripMenuItem1.Checked = True
            ' A signature is looked up by the name of the sphere now drawn; Nothing means no
            ' signature was imported for it.
            If gData_Signature.SphereData(gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).Name) Is Nothing Then
                MsgBox("No Signature Data being imported! Action is canceled.", vbOKOnly, "Warning")
                SubtractToolStripMenuItem1.Checked = False
                OriginToolStripMenuItem1.Checked = True

                For i As Integer = 1 To gData_Origin.NumOfSphereData
                    Dim i_sphere As clsSphereData = gData_Origin.SphereData(i)
                    If frmAngManagerII.RBtn_Intensity.Checked = True Then
                        gData_Drawn.AddSphereWithDataProcess_Fbd(i_sphere, gData_Origin.SphereData(i).ForbiddenRadius_Fwd, gData_Origin.SphereData(i).ForbiddenRadius_Bck, clsSphereData.DataTypes.INTENSITY)
                    Else
                        gData_Drawn.AddSphereWithDataProcess_Fbd(i_sphere, gData_Origin.SphereData(i).ForbiddenRadius_Fwd, gData_Origin.SphereData(i).ForbiddenRadius_Bck, clsSphereData.DataTypes.BSDF)
                    End If
                Next

                frmAngManagerII.TxtFbdAng_Fwd.Text = gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC).ForbiddenRadius_Fwd.ToString
                frmAngManagerII.TxtFbdAng_Bck.Text = gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC).ForbiddenRadius_Bck.ToString

            Else

                OriginToolStripMenuItem1.Checked = False

                For i As Integer = 1 To gData_Subtract.NumOfSphereData
                    Dim i_sphere As clsSphereData = gData_Subtract.SphereData(i)
                    If frmAngManagerII.RBtn_Intensity.Checked = True Then
                        gData_Drawn.AddSphereWithDataProcess_Fbd(i_sphere, gData_Subtract.SphereData(i).ForbiddenRadius_Fwd, gData_Subtract.SphereData(i).ForbiddenRadius_Bck, clsSphereData.DataTypes.INTENSITY)
                    Else
                        gData_Drawn.AddSphereWithDataProcess_Fbd(i_sphere, gData_Subtract.SphereData(i).ForbiddenRadius_Fwd, gData_Subtract.SphereData(i).ForbiddenRadius_Bck, clsSphereData.DataTypes.BSDF)
                    End If
                Next

                frmAngManagerII.TxtFbdAng_Fwd.Text = gData_Subtract.SphereData(gIncAngle_INC, gAziAngle_INC).ForbiddenRadius_Fwd.ToString
                frmAngManagerII.TxtFbdAng_Bck.Text = gData_Subtract.SphereData(gIncAngle_INC, gAziAngle_INC).ForbiddenRadius_Bck.ToString

            End If

        End If
        ' Editor, beta chart and 3D view are refreshed in this order after gData_Drawn is rebuilt.
        frmAngManagerII.UpdateAngularEditor()
        frmAngManagerII.UpdateBetaChart(False)
        frmAngManagerII.UpdateFrm3DViewer()
    End Sub


    Private Sub SubtractToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SubtractToolStripMenuItem1.Click
        ' Mirror of the Origin handler. Checking it tries to show subtracted data, and unchecking
        ' it or a missing signature restores the original data and the Origin check.
        If SubtractToolStripMenuItem1.Checked = True Then 'was origin is chk
            'now will change to "subtract = sphere + sig"
            Dim SignatureName As String = gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).Name.ToString
            ' The signature must exist under the current sphere's name before any subtracted
            ' sphere is drawn.
            If gData_Signature.SphereData(SignatureName) Is Nothing Then
                MsgBox("No Signature Data being imported! Action is canceled.", vbOKOnly, "Warning")
                SubtractToolStripMenuItem1.Checked = False
                OriginToolStripMenuItem1.Checked = True

                For i As Integer = 1 To gData_Origin.NumOfSphereData
                    Dim i_sphere As clsSphereData = gData_Origin.SphereData(i)
                    If frmAngManagerII.RBtn_Intensity.Checked = True Then
                        gData_Drawn.AddSphereWithDataProcess_Fbd(i_sphere, gData_Origin.SphereData(i).ForbiddenRadius_Fwd, gData_Origin.SphereData(i).ForbiddenRadius_Bck, clsSphereData.DataTypes.INTENSITY)
                    Else
                        gData_Drawn.AddSphereWithDataProcess_Fbd(i_sphere, gData_Origin.SphereData(i).ForbiddenRadius_Fwd, gData_Origin.SphereData(i).ForbiddenRadius_Bck, clsSphereData.DataTypes.BSDF)
                    End If
                Next

                frmAngManagerII.TxtFbdAng_Fwd.Text = gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC).ForbiddenRadius_Fwd.ToString
                frmAngManagerII.TxtFbdAng_Bck.Text = gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC).ForbiddenRadius_Bck.ToString

            Else

                OriginToolStripMenuItem1.Checked = False

                ' Rebuilds the drawn set from gData_Subtract with each sphere's own forbidden
                ' radii.
                For i As Integer = 1 To gData_Subtract.NumOfSphereData
                    Dim i_sphere As clsSphereData = gData_Subtract.SphereData(i)
                    If frmAngManagerII.RBtn_Intensity.Checked = True Then
                        gData_Drawn.AddSphereWithDataProcess_Fbd(i_sphere, gData_Subtract.SphereData(i).ForbiddenRadius_Fwd, gData_Subtract.SphereData(i).ForbiddenRadius_Bck, clsSphereData.DataTypes.INTENSITY)
                    Else
                        gData_Drawn.AddSphereWithDataProcess_Fbd(i_sphere, gData_Subtract.SphereData(i).ForbiddenRadius_Fwd, gData_Subtract.SphereData(i).ForbiddenRadius_Bck, clsSphereData.DataTypes.BSDF)
                    End If
                Next

                frmAngManagerII.TxtFbdAng_Fwd.Text = gData_Subtract.SphereData(gIncAngle_INC, gAziAngle_INC).ForbiddenRadius_Fwd.ToString
                frmAngManagerII.TxtFbdAng_Bck.Text = gData_Subtract.SphereData(gIncAngle_INC, gAziAngle_INC).ForbiddenRadius_Bck.ToString

            End If
        Else
            OriginToolStripMenuItem1.Checked = True

            For i As Integer = 1 To gData_Origin.NumOfSphereData
                Dim i_sphere As clsSphereData = gData_Origin.SphereData(i)
                If frmAngManagerII.RBtn_Intensity.Checked = True Then
                    gData_Drawn.AddSphereWithDataProcess_Fbd(i_sphere, gData_Origin.SphereData(i).ForbiddenRadius_Fwd, gData_Origin.SphereData(i).ForbiddenRadius_Bck, clsSphereData.DataTypes.INTENSITY)
                Else
                    gData_Drawn.AddSphereWithDataProcess_Fbd(i_sphere, gData_Origin.SphereData(i).ForbiddenRadius_Fwd, gData_Origin.SphereData(i).ForbiddenRadius_Bck, clsSphereData.DataTypes.BSDF)
                End If
            Next

            frmAngManagerII.TxtFbdAng_Fwd.Text = gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC).ForbiddenRadius_Fwd.ToString
            frmAngManagerII.TxtFbdAng_Bck.Text = gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC).ForbiddenRadius_Bck.ToString
        End If
        frmAngManagerII.UpdateAngularEditor()
        frmAngManagerII.UpdateBetaChart(False)
        frmAngManagerII.UpdateFrm3DViewer()
    End Sub

    Private Sub SignatureToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SignatureToolStripMenuItem1.Click
        ' This item only adds or removes the signature curve, so it checks that a signature exists
        ' for the current sphere and redraws just the beta chart.
        If SignatureToolStripMenuItem1.Checked = True Then
            Dim SignatureName As String = gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).Name.ToString
            If gData_Signature.SphereData(SignatureName) Is Nothing Then
                MsgBox("No Signature Data being imported! Action is canceled.", vbOKOnly, "Warning")
                SignatureToolStripMenuItem1.Checked = False
            End If
        End If
        frmAngManagerII.UpdateBetaChart(False)
    End Sub

    Private Sub WavelengthEditorToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WavelengthEditorToolStripMenuItem.Click
        frmWvLEditor.Show()
    End Sub

    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        Help.ShowHelp(Me, HelpProvider1.HelpNamespace)
    End Sub

    Private Sub SamplingPointToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub PreferenceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PreferenceToolStripMenuItem.Click
        frmPreference.ShowDialog()
    End Sub

    Private Sub mFileDialogEx_DlgFilterChanged(ByVal ext As String) Handles mFileDialogEx.DlgFilterChanged


        ' ext is the text of the chosen filter, lowercased before matching. The dialog's check box
        ' is hidden for the Candela, CSV_OT and LTW filters and shown for every other filter.
        Select Case LCase(ext)
            Case "sollator candela file (*.txt)"
                mFileDialogEx.ShowChkBox = False
            Case "oxytech file (*.csv)"
                mFileDialogEx.ShowChkBox = False
            Case "ltw file (*.ltw)"
                mFileDialogEx.ShowChkBox = False
            Case "SollaTor Candela file (*.txt)"
                mFileDialogEx.ShowChkBox = False
            Case Else
                mFileDialogEx.ShowChkBox = True
        End Select
    End Sub

    ''' <summary>
    ''' File > Load: starts a new data set from one measurement file, as Close then Add do, with the
    ''' export wavelength list reset to 0.5 um at weight 1 (a CASI file sets its own wavelength).
    ''' </summary>
    Private Sub LoadToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Close runs first, so Add always starts from empty data sets and default menus.
        CloseToolStripMenuItem_Click(sender, e)
        ReDim gWvList(0)
        gWvList(0).X = 0.5
        gWvList(0).Y = 1
        AddToolStripMenuItem_Click(sender, e)
        ' The wavelength editor is updated after Add, so it shows the list left by the import.
        frmWvLEditor.Update_dgvWVs(gWvList)
        ' gData_Load_Chk false after Add leaves the Load-only menu in place, so the user can try
        ' another file.
        If gData_LoadChk Then
            LoadToolStripMenuItem.Visible = False
            AddToolStripMenuItem.Visible = True
            CloseToolStripMenuItem.Visible = True
            ToolStripDropDownButton3.Visible = True
        End If
    End Sub
End Class
