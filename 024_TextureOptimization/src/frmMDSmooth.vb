' Runs a molecular dynamics smoothing pass over a density map and shows the evolving texture in a
' zoomable picture box that is created at runtime. clsMDSmooth raises events for the initial
' pattern, each cell pattern, each iteration and completion. Those handlers only queue UI updates
' with BeginInvoke, so controls are touched on the form's thread. Import builds a fresh
' clsMDSmooth from a texture file and writes the resulting density map, cell sizes and headers
' back into frmTexture's grid. InitDensityMap must run before anything uses zpbTextureMap or
' mDensitymap.
Imports TextureGeneratorLib

Public Class frmMDSmooth
    Private mMDSmooth As clsMDSmooth
    Private mDensitymap As clsDensityMap
    ''' <summary>
    ''' Timer1 subtracts this from the current clock tick count to show the elapsed running time.
    ''' </summary>
    Private mStartTick As Long
    ''' <summary>
    ''' Holds the iteration count from SingleIterationDone, because the MethodInvoker queued for the
    ''' UI takes no arguments.
    ''' </summary>
    Private mIteCnt As Integer
    ''' <summary>
    ''' Hides every parameter control so only the message shows, and syncs GroupBox3 with
    ''' rbRegenerateYes the same way its CheckedChanged handler does.
    ''' </summary>
    Private Sub frmMDSmooth_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        For Each ctrl As Control In TabPage2.Controls
            ctrl.Visible = False
        Next
        lblmsg.Visible = True
        lblmsg.Text = "Algorithm parameters are not opened for modification in current version."
        If rbRegenerateYes.Checked Then
            GroupBox3.Enabled = True
        Else
            GroupBox3.Enabled = False
        End If

        TabPage2.Hide()
    End Sub
    ''' <summary>
    ''' The form works on a clone, not on the passed map. The picture box sits 5 pixels right of
    ''' TabControl1 and fills to the client's right edge and to 5 pixels above the status strip. For
    ''' example, with TabControl1 at Left 10 and Width 300, the box's Left is 315. Anchoring on all
    ''' four sides keeps it sized with the form.
    ''' </summary>
    Public Sub InitDensityMap(ByVal denmap As clsDensityMap)
        mDensitymap = denmap.Clone
        zpbTextureMap = New ctrlZoomPictureBox.ctrlZoomPictureBox
        Me.Controls.Add(zpbTextureMap)
        With zpbTextureMap
            .Top = TabControl1.Top
            .Left = TabControl1.Left + TabControl1.Width + 5
            .Width = Me.ClientSize.Width - 5 - .Left
            .Height = StatusStrip1.Top - 5 - .Top
            .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            .BorderStyle = BorderStyle.FixedSingle
            .ShowMap = True
        End With
    End Sub
    Private Sub MDSmooth_InitMapGenerated()
        Try
            ' Only queues the UI update. Any exception from BeginInvoke, such as when the window
            ' handle does not exist yet, is discarded.
            Dim lMethod1 As New System.Windows.Forms.MethodInvoker(AddressOf ChangeStatusLabetoSmoothing)
            Me.BeginInvoke(lMethod1)
        Catch ex As Exception

        End Try
    End Sub
    Private Sub MDSmooth_SingleRunFinished(ByVal itecnt As Integer)
        ' The count is stored before queuing. If iterations arrive faster than the UI drains them,
        ' a later count overwrites this one and the label shows the latest value.
        mIteCnt = itecnt
        Try
            Dim lMethod1 As New System.Windows.Forms.MethodInvoker(AddressOf MDSmooth_UpdateIterationCount)
            Me.BeginInvoke(lMethod1)
        Catch ex As Exception

        End Try
    End Sub
    Private Sub MDSmooth_UpdateIterationCount()
        zpbTextureMap.Image = mMDSmooth.TextureImage
        zpbTextureMap.Refresh()
        ToolStripStatusLabel1.Text = "Molecular Dynamics Smoothing is running...(" & mIteCnt & ")"
        ' Lets the refreshed image and label paint before further queued updates run.
        My.Application.DoEvents()
    End Sub
    Private Sub MDSmooth_Done()
        Try
            Dim lMethod1 As New System.Windows.Forms.MethodInvoker(AddressOf MDSmooth_End)
            Me.BeginInvoke(lMethod1)
        Catch ex As Exception

        End Try
    End Sub
    Private Sub MDSmooth_End()
        btnStart.Enabled = True
        btnStart.Text = "Start"
        ' Stops the elapsed-time display at its final value.
        Timer1.Enabled = False
        ToolStripStatusLabel1.Text = "Done"
    End Sub
    Private Sub MDSmooth_SingleCellPatternGenerated(ByVal XID As Integer, ByVal YID As Integer)
        Try
            ' Each generated cell advances the progress bar by one, so its Maximum must cover the
            ' cell count.
            Dim lMethod1 As New System.Windows.Forms.MethodInvoker(AddressOf UpdateInitPatternProgressbar)
            Me.BeginInvoke(lMethod1)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub UpdateInitPatternProgressbar()
        ToolStripProgressBar1.Value += 1
    End Sub

    Private Sub ChangeStatusLabetoSmoothing()
        zpbTextureMap.Image = mMDSmooth.TextureImage
        zpbTextureMap.ZoomAll()
        My.Application.DoEvents()
        ToolStripStatusLabel1.Text = "Molecular Dynamics Smoothing Is Running....."
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Tick counts are milliseconds. The difference is narrowed to Integer before it is
        ' formatted.
        ToolStripStatusLabel3.Text = "Total Running Time : " & TickToHMS(CInt(My.Computer.Clock.TickCount - mStartTick))
    End Sub

    Private Sub ExportToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportToolStripMenuItem.Click
        ' A button caption of "Stop" marks a run in progress, and exporting is refused while it
        ' runs.
        If btnStart.Text = "Stop" Then
            Exit Sub
        End If
        If mMDSmooth Is Nothing Then
            Exit Sub
        End If
        SaveFileDialog1.Filter = "Texture File | *.txt"
        If SaveFileDialog1.ShowDialog() = DialogResult.Cancel Then
            Exit Sub
        End If

        mMDSmooth.ExportSollaTorFile(SaveFileDialog1.FileName)
    End Sub

    Private Sub ImportToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImportToolStripMenuItem.Click
        If btnStart.Text = "Stop" Then
            Exit Sub
        End If
        If MsgBox("When importing texture file, the density map in Texture Generator will be updated and X, Y reverses will be unchecked, but the texture size, cell number and origin position will be taken as reference in loading texture file.  Are you sure to proceed?", MsgBoxStyle.YesNo, "Caution") = MsgBoxResult.No Then
            Exit Sub
        End If

        OpenFileDialog1.Filter = "Text File (*.txt)|*.txt|All Files (*.*)|*.*"

        If OpenFileDialog1.ShowDialog() = DialogResult.Cancel Then
            Exit Sub
        End If


        Dim origx As Double
        Dim origy As Double
        Dim sizex, sizey As Double
        Try
            ' Non-numeric size text makes the conversion throw, and the import is abandoned
            ' without a message.
            sizex = frmTexture.txtSizeX.Text
            sizey = frmTexture.txtSizeY.Text
        Catch ex As Exception
            Exit Sub
        End Try
        For Each ctl As Control In frmTexture.GroupBox5.Controls
            If TypeOf ctl Is RadioButton Then
                Dim rb1 As RadioButton = ctl
                If rb1.Checked Then
                    ' The digit at the end of the checked radio button's name picks the origin
                    ' offset. For a 100 by 60 texture, 0 gives (-50,-30), 2 gives (-100,0) and 4
                    ' gives (-100,-60). Any other digit leaves the origin at (0,0).
                    Select Case CInt(Mid(rb1.Name, rb1.Name.Length))
                        Case 0
                            origx = -sizex / 2
                            origy = -sizey / 2
                        Case 1
                            origx = 0
                            origy = 0
                        Case 2
                            origx = -sizex
                            origy = 0
                        Case 3
                            origx = 0
                            origy = -sizey
                        Case 4
                            origx = -sizex
                            origy = -sizey
                    End Select
                    Exit For
                End If
            End If
        Next

        ' Import replaces any earlier smoother and wires the same four event handlers to the new
        ' one.
        mMDSmooth = New clsMDSmooth(mDensitymap)
        AddHandler mMDSmooth.InitPatternCreated, AddressOf MDSmooth_InitMapGenerated
        AddHandler mMDSmooth.SingleIterationDone, AddressOf MDSmooth_SingleRunFinished
        AddHandler mMDSmooth.SmoothDone, AddressOf MDSmooth_Done
        AddHandler mMDSmooth.SingleCellPatternGenerated, AddressOf MDSmooth_SingleCellPatternGenerated
        ToolStripStatusLabel1.Text = "Importing SollaTor Texture File ....\"
        ' Timer2 flips the trailing backslash and slash in this label while importing.
        Timer2.Enabled = True

        ' Passes the grid's drawn column widths and row heights to the smoother as the cell-size
        ' reference for reading the file.
        Dim pch As Double() = frmTexture.dgvDensityMap.GetCellDrawnWidth
        Dim prh As Double() = frmTexture.dgvDensityMap.GetCellDrawnHeight
        mMDSmooth.ImportSollaTorFile(OpenFileDialog1.FileName, sizex, sizey, pch, prh, origx, origy)

        zpbTextureMap.Image = mMDSmooth.TextureImage
        zpbTextureMap.ZoomAll()

        ' Copies the imported map and geometry back into the form's map before the grid is
        ' refreshed from it.
        mDensitymap.SetDensityMap(mMDSmooth.DensityMap.GetDensityMap)
        mDensitymap.MapHeight = sizey
        mDensitymap.MapWidth = sizex
        mDensitymap.OriginX = origx
        mDensitymap.OriginY = origy
        mDensitymap.CellWidth = mMDSmooth.DensityMap.CellWidth
        mDensitymap.CellHeight = mMDSmooth.DensityMap.CellHeight

        ' Column and row headers show each cell's width or height as text. The drawn sizes are
        ' then set to the same arrays.
        frmTexture.dgvDensityMap.SetValue(mDensitymap.GetDensityMap)
        Dim ph As Double() = mDensitymap.CellWidth
        Dim py As Double() = mDensitymap.CellHeight
        For i As Integer = 0 To UBound(ph)
            frmTexture.dgvDensityMap.SetColumnHeaderString(i, CStr(ph(i)))
        Next
        For i As Integer = 0 To UBound(py)
            frmTexture.dgvDensityMap.SetRowHeaderString(i, CStr(py(i)))
        Next
        frmTexture.dgvDensityMap.SetCellDrawnWidth(ph)
        frmTexture.dgvDensityMap.SetCellDrawnHeight(py)
        Timer2.Enabled = False
    End Sub

    Private Sub chkDrawWithFrame_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDrawWithFrame.CheckedChanged
        ' The frame setting applies only once a smoother exists.
        If mMDSmooth Is Nothing = False Then
            mMDSmooth.BitmapwithFrame = chkDrawWithFrame.Checked
        End If

    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Dim statusText As String
        statusText = ToolStripStatusLabel1.Text
        ' Replace swaps every slash in the text. The label starts with a single trailing
        ' backslash, so each tick alternates between the two characters.
        If Mid(statusText, Len(statusText), 1) = "\" Then
            statusText = Replace(statusText, "\", "/")
        Else
            statusText = Replace(statusText, "/", "\")
        End If
        ToolStripStatusLabel1.Text = statusText
    End Sub

    Private Sub rbRegenerateNo_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbRegenerateNo.CheckedChanged
    End Sub

    Private Sub rbRegenerateYes_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbRegenerateYes.CheckedChanged
        If rbRegenerateYes.Checked Then
            GroupBox3.Enabled = True
        Else
            GroupBox3.Enabled = False
        End If
    End Sub

    Private Sub TrackBar1_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBar1.Scroll
        Dim scaledInterval As Double
        Dim baseInterval As Double = CDbl(txtTimeInterval.Text)
        ' Scales the typed interval linearly by slider position: 10 gives 1x, 0 gives 0x and 20
        ' gives 2x. With a base of 0.5 and Value 15, the result is 0.75. Non-numeric text in
        ' txtTimeInterval makes CDbl throw.
        scaledInterval = ((TrackBar1.Value - 10) / 10 + 1) * baseInterval
        If mMDSmooth IsNot Nothing Then
            mMDSmooth.SimTimeInterval = CSng(scaledInterval)
        End If
    End Sub

End Class
