' Edits a spectrum of weighted wavelength points held in ctrlSpectrum and shows the color that
' spectrum produces. Points come from the grid, from the Add and Delete buttons, from the
' rectangular or Gaussian generators, or from ctrlSpectrumHelper, a side panel that takes a pasted
' image, two reference points typed into text boxes, and picked or splined points. Changes made
' outside the grid are copied back into it by UpdatedgvWVs, mostly with mdgvEventEnabled turned
' off so the rewrite is not read as a user edit, and then UpdatePBcolor recomputes the color
' block, CIE xy, CCT and CRI. mSpectralType decides what the Add button does, and
' SpectralTypeChange and PanelArrangeChangeTo switch the visible controls and the form layout to
' match it.
Imports ctrlSpectrumDisplay.ctrlSpectrumDisplay
Imports ctrlColorCalculator.ctrlColorCalculator
Partial Public Class frmWavelengthList
    ''' <summary>
    ''' Current spectrum mode. btnAdd_Click branches on it, and cboSpectrumType_SelectedIndexChanged
    ''' compares against it so that choosing the mode already in use does nothing.
    ''' </summary>
    Public mSpectralType As SpectrumType = SpectrumType.Table
    ''' <summary>
    ''' Gate for dgvWVs_CellValueChanged. Callers set it False around UpdatedgvWVs, because writing
    ''' cell values raises CellValueChanged, and the handler would otherwise treat the rewrite as a
    ''' user edit and rebuild the spectrum again.
    ''' </summary>
    Public mdgvEventEnabled As Boolean = True
    ''' <summary>
    ''' The helper is created here but only becomes part of the form in the Load handler, which also
    ''' attaches its three events with AddHandler.
    ''' </summary>
    Public WithEvents ctrlSpectrumHelper As ctrlNewClicker = New ctrlNewClicker()

    ''' <summary>
    ''' Keys only act while the helper panel is shown: Ctrl+V hands the clipboard image to the
    ''' helper and Escape stops a pending reference-point pick.
    ''' </summary>
    Private Sub frmWavelengthList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If ctrlSpectrumHelper.Visible = False Then
            Exit Sub
        End If
        If e.Control And e.KeyCode = Keys.V Then
            ctrlSpectrumHelper.PasteImageFromClipboard()
        ElseIf e.KeyCode = Keys.Escape Then
            ctrlSpectrumHelper.AbortRefPntSetting()
        End If
    End Sub

    ''' <summary>
    ''' Starts the grid and the spectrum with the same single point (0.547, 1.0), so row 0 and the
    ''' stored data agree before any edit.
    ''' </summary>
    Private Sub frmWavelengthList_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        DisableCloseButton(Me.Handle)
        With Me.dgvWVs
            .AllowUserToAddRows = False
            .AllowUserToOrderColumns = False
            .ColumnCount = 2
            .RowCount = 1
            .ColumnHeadersVisible = True
            .RowHeadersVisible = False
            .MultiSelect = False
            .Columns(0).HeaderText = "Wavelength"
            .Columns(1).HeaderText = "Weight"
            .Item(0, 0).Value = 0.547
            .Item(1, 0).Value = 1.0
            .Item(0, 0).Selected = True
        End With
        ' Without this call the grid would show a point that the spectrum and color block do not
        ' contain.
        ctrlSpectrum.AddData(New PointF(0.547, 1.0))
        UpdatePBcolor()
        ' The helper sits to the left of the group box's visible area and is anchored right, top
        ' and bottom, so it moves into view as OpenHelper widens the group box.
        Me.GroupBox1.Controls.Add(ctrlSpectrumHelper)
        With ctrlSpectrumHelper
            .BorderStyle = BorderStyle.FixedSingle
            .Anchor = AnchorStyles.None
            .Size = New Size(324, 264)
            .Location = New Point(-333, 18)
            .Anchor = CType(AnchorStyles.Right Or AnchorStyles.Top Or AnchorStyles.Bottom, AnchorStyles)
        End With
        AddHandler ctrlSpectrumHelper.SetRefPointCanceled, AddressOf ctrlSpectrumHelper_SetRefPointCanceled
        AddHandler ctrlSpectrumHelper.SetRefPointDone, AddressOf Me.ctrlSpectrumHelper_SetRefPointDone
        AddHandler ctrlSpectrumHelper.DataPickedUp, AddressOf Me.ctrlSpectrumHelper_DataPickedUp
        ' Setting SelectedIndex raises the combos' SelectedIndexChanged: the unit combo redraws
        ' the color, and the type combo returns at once because the mode is already Table.
        Me.cboPhotometricUnit.SelectedIndex = 0
        Me.cboSpectrumType.SelectedIndex = 0
        ' Each assignment raises its TextChanged handler, and a reference point reaches the helper
        ' only once both its wavelength and intensity boxes parse, so the two points are complete
        ' only after txtInt1 and txtInt2 are set.
        Me.txtWV1.Text = CStr(0.4)
        Me.txtWV2.Text = CStr(0.8)
        Me.txtInt1.Text = CStr(0.0)
        Me.txtInt2.Text = CStr(1.0)
    End Sub

    Private Sub dgvWVs_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvWVs.CellValueChanged
        If Me.dgvWVs.SelectedCells.Count = 0 Then
            Exit Sub
        End If
        If mdgvEventEnabled = False Then
            Exit Sub
        End If
        Dim Index As Integer
        Dim SelectedData As PointF
        ' The edited cell is taken from the current selection, not from e. A wavelength edit
        ' rebuilds the whole spectrum from every grid row, so no point remains at the old
        ' wavelength. A cell that is no number is refused: the spectrum stays as it was and the
        ' grid is rewritten from it.
        If dgvWVs.SelectedCells.Item(0).ColumnIndex = 0 Then
            '改了WV
            Index = dgvWVs.SelectedCells.Item(0).RowIndex
            ' The first loop only converts every row and keeps no result. A cell that is no number
            ' throws here, before ClearData, which is what leaves the old spectrum intact.
            Try
                With ctrlSpectrum
                    For i As Integer = 0 To dgvWVs.RowCount - 1
                        SelectedData = New PointF(CDbl(Me.dgvWVs.Item(0, i).Value), CDbl(Me.dgvWVs.Item(1, i).Value))
                    Next
                    ' Clearing and re-adding every row means a point whose wavelength was edited
                    ' does not also stay at its old wavelength.
                    .ClearData()
                    For i As Integer = 0 To dgvWVs.RowCount - 1
                        SelectedData = New PointF(CDbl(Me.dgvWVs.Item(0, i).Value), CDbl(Me.dgvWVs.Item(1, i).Value))
                        .AddData(SelectedData)
                    Next

                End With
                Me.txtWV.Text = CStr(Me.dgvWVs.Item(0, Index).Value)
                Me.txtWeight.Text = CStr(Me.dgvWVs.Item(1, Index).Value)
            Catch ex As Exception
                ' The grid is rewritten from the unchanged spectrum with the gate off, so the bad
                ' text is replaced without this handler running again.
                mdgvEventEnabled = False
                UpdatedgvWVs()
                mdgvEventEnabled = True
            End Try

        Else
            '改了翻拉微值
            Index = dgvWVs.SelectedCells.Item(0).RowIndex
            ' A weight edit sends only the edited row to AddData, at its unchanged wavelength; the
            ' other points are not touched.
            Try
                Dim WV As Double = CDbl(Me.dgvWVs.Item(0, Index).Value)
                Dim Weight As Double = CDbl(Me.dgvWVs.Item(1, Index).Value)
                Me.ctrlSpectrum.AddData(New PointF(CDbl(Me.dgvWVs.Item(0, Index).Value), CDbl(Me.dgvWVs.Item(1, Index).Value)))
                Me.txtWV.Text = CStr(Me.dgvWVs.Item(0, Index).Value)
                Me.txtWeight.Text = CStr(Me.dgvWVs.Item(1, Index).Value)
            Catch ex As Exception
                mdgvEventEnabled = False
                UpdatedgvWVs()
                mdgvEventEnabled = True
            End Try

        End If
        UpdatePBcolor()
    End Sub

    ''' <summary>
    ''' Copies the selected row into txtWV and txtWeight, so Add and Delete act on that row's
    ''' values.
    ''' </summary>
    Private Sub dgvWVs_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvWVs.SelectionChanged
        If Me.dgvWVs.SelectedCells.Count = 0 Then
            Exit Sub
        End If
        Dim Index As Integer = Me.dgvWVs.SelectedCells.Item(0).RowIndex
        Me.txtWV.Text = CStr(Me.dgvWVs.Item(0, Index).Value)
        Me.txtWeight.Text = CStr(Me.dgvWVs.Item(1, Index).Value)
    End Sub

    ''' <summary>
    ''' In Table mode the two boxes add or update one point, and text that is no number is ignored
    ''' silently. Rect and Gaussian rebuild the whole spectrum from the same boxes, read as their
    ''' range or center and width. Solar does nothing.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click

        Dim wv, Weight As Double
        Select Case mSpectralType
            Case SpectrumType.Table
                Try
                    wv = CDbl(txtWV.Text)
                    Weight = CDbl(txtWeight.Text)
                    Me.ctrlSpectrum.AddData(New PointF(wv, Weight))
                    mdgvEventEnabled = False
                    UpdatedgvWVs()
                    mdgvEventEnabled = True
                    UpdatePBcolor()
                Catch ex As Exception
                End Try

            Case SpectrumType.Rect
                SetRectSpectrum()

            Case SpectrumType.Gaussian
                SetGaussianSpectrum()
                'Calculate stpectrum data umder gaussian spectrum setting

            Case SpectrumType.Solar

        End Select

    End Sub

    ''' <summary>
    ''' Builds the arrays passed to clsColorInfo from the spectrum. The first and last weights are
    ''' repeated out to the display's MinWavelength and MaxWavelength. For example, points (0.5,
    ''' 0.2) and (0.6, 0.8) become the wavelengths {Min, 0.5, 0.6, Max} with the intensities {0.2,
    ''' 0.2, 0.8, 0.8}.
    ''' </summary>
    Public Sub UpdatePBcolor()
        Dim AllData() As PointF = Me.ctrlSpectrum.GetAllData
        If AllData Is Nothing Then
            Me.pbColorBlock.BackColor = Color.Black
            Exit Sub
        End If
        ' VB arrays are declared by their upper bound, so Length + 1 gives Length + 2 slots: one
        ' pad at each end around the real points.
        Dim Wavelengths(AllData.Length + 1) As Double
        Dim Intensities(AllData.Length + 1) As Double
        Wavelengths(0) = ctrlSpectrum.MinWavelength
        Intensities(0) = AllData(0).Y
        For i As Integer = 0 To AllData.Length - 1
            Wavelengths(i + 1) = AllData(i).X
            Intensities(i + 1) = AllData(i).Y
        Next
        Wavelengths(AllData.Length + 1) = ctrlSpectrum.MaxWavelength
        Intensities(AllData.Length + 1) = AllData(AllData.Length - 1).Y
        ' A reference CCT that is no number is set to zero, which takes the spectrum's own CCT.
        If Not IsNumeric(txtRefCCT.Text) Then txtRefCCT.Text = "0"
        Dim ColorInfo As ctrlColorCalculator.clsColorInfo
        ' Unit index 0 uses the weights as radiometric values. Any other index first converts the
        ' arrays with ConvertPhotometricToRadiometric; apart from that, the two branches format
        ' identically.
        If Me.cboPhotometricUnit.SelectedIndex = 0 Then
            'Radiometric
            ColorInfo = New ctrlColorCalculator.clsColorInfo(Wavelengths, Intensities)
            Me.pbColorBlock.BackColor = ColorInfo.RGBColor
            ' CIE x and y are shown to three decimals, and the CCT is derived from them. RGB is
            ' appended as a second line of the same label.
            Me.lblColorInfo.Text = "CIExy=(" + Format(ColorInfo.CIExy.X, "0.###") + "," + Format(ColorInfo.CIExy.Y, "0.###") + ") CCT=" + Format(ctrlColorCalculator.clsColorInfo.GetCCTbyCIExy(ColorInfo.CIExy.X, ColorInfo.CIExy.Y), "0K")
            With lblColorInfo
                .Text += vbLf + vbCr + "RGB=(" + CStr(ColorInfo.RGBColor.R) + "," + CStr(ColorInfo.RGBColor.G) + "," + CStr(ColorInfo.RGBColor.B) + ")"
            End With
            ' A reference CCT of zero or less makes the label show the spectrum's own CCT as the
            ' reference, and GetCRI takes its no-argument path.
            If CDbl(txtRefCCT.Text) <= 0 Then
                lblCRI.Text = "Ref CCT=" + Format(ctrlColorCalculator.clsColorInfo.GetCCTbyCIExy(ColorInfo.CIExy.X, ColorInfo.CIExy.Y), "0K") + "  CRI=" + Format(GetCRI(ColorInfo, CDbl(txtRefCCT.Text)), "0.0")
            Else
                lblCRI.Text = "Ref CCT=" + Format(CDbl(txtRefCCT.Text), "0K") + "  CRI=" + Format(GetCRI(ColorInfo, CDbl(txtRefCCT.Text)), "0.0")
            End If
        Else
            'Photometric
            Dim Wavelengths2() As Double = Nothing
            Dim Intensities2() As Double = Nothing
            ctrlColorCalculator.clsColorInfo.ConvertPhotometricToRadiometric(Wavelengths, Intensities, Wavelengths2, Intensities2)
            ColorInfo = New ctrlColorCalculator.clsColorInfo(Wavelengths2, Intensities2)
            Me.pbColorBlock.BackColor = ColorInfo.RGBColor
            Me.lblColorInfo.Text = "CIExy=(" + Format(ColorInfo.CIExy.X, "0.###") + "," + Format(ColorInfo.CIExy.Y, "0.###") + ") CCT=" + Format(ctrlColorCalculator.clsColorInfo.GetCCTbyCIExy(ColorInfo.CIExy.X, ColorInfo.CIExy.Y), "0K")
            With lblColorInfo
                .Text += vbLf + vbCr + "RGB=(" + CStr(ColorInfo.RGBColor.R) + "," + CStr(ColorInfo.RGBColor.G) + "," + CStr(ColorInfo.RGBColor.B) + ")"
            End With
            If CDbl(txtRefCCT.Text) <= 0 Then
                lblCRI.Text = "Ref CCT=" + Format(ctrlColorCalculator.clsColorInfo.GetCCTbyCIExy(ColorInfo.CIExy.X, ColorInfo.CIExy.Y), "0K") + "  CRI=" + Format(GetCRI(ColorInfo, CDbl(txtRefCCT.Text)), "0.0")
            Else
                lblCRI.Text = "Ref CCT=" + Format(CDbl(txtRefCCT.Text), "0K") + "  CRI=" + Format(GetCRI(ColorInfo, CDbl(txtRefCCT.Text)), "0.0")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets the row count to the number of points and writes each point into its row, in the order
    ''' GetAllData returns them. Writing values raises CellValueChanged, so callers turn
    ''' mdgvEventEnabled off around this call.
    ''' </summary>
    Public Sub UpdatedgvWVs()
        Dim aryData() As PointF = Me.ctrlSpectrum.GetAllData
        If aryData Is Nothing Then
            Me.dgvWVs.RowCount = 0
            Exit Sub
        End If
        Me.dgvWVs.RowCount = aryData.Length

        For i As Integer = 0 To aryData.Length - 1
            Me.dgvWVs.Item(0, i).Value = aryData(i).X
            Me.dgvWVs.Item(1, i).Value = aryData(i).Y
        Next

    End Sub

    ''' <summary>
    ''' Removes the point whose wavelength is in txtWV, rebuilds the grid, then reloads the boxes
    ''' from whichever row is now selected, so a second click removes that row's point. Wavelength
    ''' text that is no number is ignored.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Dim Index As Integer
        Dim wv As Double
        Try
            wv = CDbl(txtWV.Text)
            Me.ctrlSpectrum.DeleteData(wv)
            mdgvEventEnabled = False
            UpdatedgvWVs()
            mdgvEventEnabled = True
            If Me.dgvWVs.SelectedCells.Count = 0 Then
                Exit Sub
            End If
            Index = Me.dgvWVs.SelectedCells.Item(0).RowIndex
            Me.txtWV.Text = CStr(Me.dgvWVs.Item(0, Index).Value)
            Me.txtWeight.Text = CStr(Me.dgvWVs.Item(1, Index).Value)
            UpdatePBcolor()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The arrow in the caption shows which way the next click will move the panel.
    ''' </summary>
    Private Sub chkHelper_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHelper.CheckedChanged
        If Me.chkHelper.Checked Then
            Me.chkHelper.Text = "Helper<<"
            OpenHelper()
        Else
            Me.chkHelper.Text = "Helper>>"
            CloseHelper()
        End If
    End Sub

    ''' <summary>
    ''' Widens the form in 38 steps of 10 px, 380 px in all, and calls DoEvents after each step so
    ''' the growth is drawn. The check box is disabled meanwhile, because DoEvents would otherwise
    ''' let a click toggle it mid-animation.
    ''' </summary>
    Private Sub OpenHelper()
        Me.MaximumSize = New Size(0, 0)
        ctrlSpectrumHelper.Visible = True
        Me.chkHelper.Enabled = False
        For i As Integer = 1 To 38
            ' Halfway through, the group box is stretched to 12 px short of the client's right
            ' edge and anchored on all four sides, so the remaining steps widen it and carry the
            ' right-anchored helper along.
            If i = 20 Then
                Me.GroupBox1.Anchor = AnchorStyles.None
                Me.GroupBox1.Width = Me.ClientSize.Width - Me.GroupBox1.Left - 12
                Me.GroupBox1.Anchor = CType(AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top Or AnchorStyles.Bottom, AnchorStyles)
            End If
            Me.ClientSize = New Size(Me.ClientSize.Width + 10, Me.ClientSize.Height)
            My.Application.DoEvents()
        Next
        Me.MaximumSize = New Size(0, 0)
        Me.MinimumSize = New Size(834, 418)
        Me.chkHelper.Enabled = True
        ' Once the slide is done, the helper is anchored on all sides so it resizes with the
        ' now-maximizable form.
        ctrlSpectrumHelper.Anchor = CType(AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top Or AnchorStyles.Bottom, AnchorStyles)
        Me.MaximizeBox = True
    End Sub

    ''' <summary>
    ''' Narrows the form 20 px per step while that still leaves at least 454 px, then snaps to 454.
    ''' For example, 834 steps down exactly to 454, while 840 stops at 460 and is then set to 454.
    ''' </summary>
    Private Sub CloseHelper()
        Me.MinimumSize = New Size(0, 0)
        ctrlSpectrumHelper.Anchor = CType(AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top Or AnchorStyles.Bottom, AnchorStyles)
        Me.chkHelper.Enabled = False
        Do While Me.ClientSize.Width - 20 >= 454
            Me.ClientSize = New Size(Me.ClientSize.Width - 20, Me.ClientSize.Height)
            My.Application.DoEvents()
        Loop
        Me.ClientSize = New Size(454, Me.ClientSize.Height)
        My.Application.DoEvents()
        ctrlSpectrumHelper.Visible = False
        ' Locking MaximumSize to the current size prevents the narrow form from being enlarged
        ' again until OpenHelper clears it.
        Me.MaximumSize = Me.Size
        Me.MinimumSize = New Size(454, 418)
        Me.chkHelper.Enabled = True
        Me.MaximizeBox = False
    End Sub

    ''' <summary>
    ''' Checking the box clears the helper's control points and starts a mouse pick for reference
    ''' point 1; unchecking does nothing here. The helper's done and canceled events uncheck the box
    ''' again.
    ''' </summary>
    Private Sub chkSetRef1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSetRef1.CheckedChanged
        If chkSetRef1.Checked Then
            Me.ctrlSpectrumHelper.ClearCtrlPnt()
            Me.ctrlSpectrumHelper.MouseSetRefPnt1()
        End If
    End Sub

    Private Sub chkSetRef2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSetRef2.CheckedChanged
        If chkSetRef2.Checked Then
            Me.ctrlSpectrumHelper.ClearCtrlPnt()
            Me.ctrlSpectrumHelper.MouseSetRefPnt2()
        End If
    End Sub

    ''' <summary>
    ''' Unchecking from here re-raises CheckedChanged, which only acts when the box is checked, so
    ''' no new pick starts.
    ''' </summary>
    Private Sub ctrlSpectrumHelper_SetRefPointCanceled(ByVal sender As Object, ByVal RefPntNum As Integer)
        Select Case RefPntNum
            Case 1
                chkSetRef1.Checked = False
            Case 2
                chkSetRef2.Checked = False
        End Select
    End Sub

    ''' <summary>
    ''' After a pick, the typed wavelength and intensity are attached to that reference point. A
    ''' comma in the text becomes a dot before CDbl. The box is unchecked whether or not the text
    ''' parses.
    ''' </summary>
    Private Sub ctrlSpectrumHelper_SetRefPointDone(ByVal sender As System.Object, ByVal RefPntNum As Integer)
        Select Case RefPntNum
            Case 1
                Try
                    Dim RefPnt1WV As Double = CDbl(Replace(txtWV1.Text, ",", "."))
                    Dim RefPnt1Int As Double = CDbl(Replace(txtInt1.Text, ",", "."))
                    Me.ctrlSpectrumHelper.SetRefPnt1Value(New PointF(RefPnt1WV, RefPnt1Int))
                    chkSetRef1.Checked = False
                Catch ex As Exception
                    chkSetRef1.Checked = False
                End Try

            Case 2
                Try
                    Dim RefPnt2WV As Double = CDbl(Replace(txtWV2.Text, ",", "."))
                    Dim RefPnt2Int As Double = CDbl(Replace(txtInt2.Text, ",", "."))
                    ctrlSpectrumHelper.SetRefPnt2Value(New PointF(RefPnt2WV, RefPnt2Int))
                    chkSetRef2.Checked = False
                Catch ex As Exception
                    chkSetRef2.Checked = False
                End Try

        End Select
    End Sub

    ''' <summary>
    ''' A picked X below -1.0E+09 is dropped without touching the spectrum. Any other value is added
    ''' and then shown in both the grid and the color block.
    ''' </summary>
    Private Sub ctrlSpectrumHelper_DataPickedUp(ByVal PickedValue As PointF)
        If PickedValue.X < -1.0E+09 Then
            Exit Sub
        End If
        ctrlSpectrum.AddData(PickedValue)
        mdgvEventEnabled = False
        UpdatedgvWVs()
        mdgvEventEnabled = True
        UpdatePBcolor()
    End Sub

    ''' <summary>
    ''' The four TextChanged handlers below push a reference point to the helper only when both of
    ''' its boxes parse and the intensity lies in 0 to 1. For example, an intensity of 1.5 or an
    ''' empty box leaves the helper's point unchanged. The wavelength is not range checked.
    ''' </summary>
    Private Sub txtWV1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtWV1.TextChanged
        Try
            Dim RefPnt1WV As Double = CDbl(Replace(txtWV1.Text, ",", "."))
            Dim RefPnt1Int As Double = CDbl(Replace(txtInt1.Text, ",", "."))
            If RefPnt1Int < 0.0 Or RefPnt1Int > 1.0 Then
                Exit Sub
            End If
            Me.ctrlSpectrumHelper.SetRefPnt1Value(New PointF(RefPnt1WV, RefPnt1Int))
        Catch ex As Exception
        End Try
    End Sub

    Private Sub txtWV2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtWV2.TextChanged
        Try
            Dim RefPnt2WV As Double = CDbl(Replace(txtWV2.Text, ",", "."))
            Dim RefPnt2Int As Double = CDbl(Replace(txtInt2.Text, ",", "."))
            If RefPnt2Int < 0.0 Or RefPnt2Int > 1.0 Then
                Exit Sub
            End If
            Me.ctrlSpectrumHelper.SetRefPnt2Value(New PointF(RefPnt2WV, RefPnt2Int))
        Catch ex As Exception
        End Try
    End Sub

    Private Sub txtInt1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtInt1.TextChanged
        Try
            Dim RefPnt1WV As Double = CDbl(Replace(txtWV1.Text, ",", "."))
            Dim RefPnt1Int As Double = CDbl(Replace(txtInt1.Text, ",", "."))
            If RefPnt1Int < 0.0 Or RefPnt1Int > 1.0 Then
                Exit Sub
            End If
            Me.ctrlSpectrumHelper.SetRefPnt1Value(New PointF(RefPnt1WV, RefPnt1Int))
        Catch ex As Exception
        End Try
    End Sub

    Private Sub txtInt2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtInt2.TextChanged
        Try
            Dim RefPnt2WV As Double = CDbl(Replace(txtWV2.Text, ",", "."))
            Dim RefPnt2Int As Double = CDbl(Replace(txtInt2.Text, ",", "."))
            If RefPnt2Int < 0.0 Or RefPnt2Int > 1.0 Then
                Exit Sub
            End If
            Me.ctrlSpectrumHelper.SetRefPnt2Value(New PointF(RefPnt2WV, RefPnt2Int))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Empties the spectrum, then the grid and the color block are refreshed from it.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        Me.ctrlSpectrum.ClearData()
        UpdatedgvWVs()
        UpdatePBcolor()
    End Sub

    Private Sub cboPhotometricUnit_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboPhotometricUnit.SelectedIndexChanged
        UpdatePBcolor()
    End Sub

    Private Sub pbColorBlock_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbColorBlock.MouseHover
        ' Places the info label to the left of the color block by one and a half block widths. For
        ' example, Left 362 and Width 40 put it at x 302, and its top sits one label height below
        ' the block's middle.
        Me.lblColorInfo.Location = New Point(CInt(Me.pbColorBlock.Left - Me.pbColorBlock.Width * 1.5), _
        CInt(Me.pbColorBlock.Top + Me.pbColorBlock.Height / 2 + Me.lblColorInfo.Height))
        Me.lblColorInfo.Visible = True
    End Sub

    Private Sub pbColorBlock_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbColorBlock.MouseLeave
        Me.lblColorInfo.Visible = False
    End Sub

    ''' <summary>
    ''' btnSample has no Handles clause, so its handler is attached here, after InitializeComponent
    ''' has created the button.
    ''' </summary>
    Public Sub New()
        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 之後加入任何初始設定。
        AddHandler btnSample.Click, AddressOf btnSample_Click
    End Sub


    ''' <summary>
    ''' Samples txtSampleNum points, evenly spaced over the helper curve's x range, into the
    ''' spectrum.
    ''' </summary>
    Private Sub btnSample_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Needs at least two control points and a whole-number count of at least 2; otherwise
        ' nothing happens. For example, control points spanning 0.4 to 0.8 with n = 5 add x = 0.4,
        ' 0.5, 0.6, 0.7, 0.8, each with the helper's splined y.
        Dim pnts() As PointF = ctrlSpectrumHelper.GetCtrlPnt()
        Dim n As Integer
        If pnts Is Nothing OrElse pnts.Length < 2 OrElse Not Integer.TryParse(txtSampleNum.Text, n) OrElse n < 2 Then Exit Sub
        Dim xMin As Double = pnts.Min(Function(p) p.X)
        Dim xMax As Double = pnts.Max(Function(p) p.X)
        For i As Integer = 0 To n - 1
            Dim x As Double = xMin + (xMax - xMin) * i / (n - 1)
            ctrlSpectrum.AddData(New PointF(x, ctrlSpectrumHelper.GetSplinedY(x)))
        Next
        mdgvEventEnabled = False
        UpdatedgvWVs()
        mdgvEventEnabled = True
        UpdatePBcolor()
    End Sub

    ''' <summary>
    ''' Replaces the spectrum with 21 points of a Gaussian. txtWV is the center and txtWeight is the
    ''' full width at half maximum; dividing that width by 2.355 gives sigma. The span covers two
    ''' widths on each side. If that span would start below zero, it runs from 0 to twice the center
    ''' instead, so it stays symmetric about the center.
    ''' </summary>
    Private Sub SetGaussianSpectrum()
        '頂點數
        Dim KNum As Integer = 21
        Dim WVc, Half As Double
        ' Both boxes are read before the curve is cleared, so text that is no number keeps it.
        Try
            '中心波长
            WVc = Double.Parse(Me.txtWV.Text)
            '半宽
            Half = Double.Parse(Me.txtWeight.Text)
        Catch ex As Exception
            Exit Sub
        End Try
        ' The old points and the grid are cleared before the new curve is added.
        Me.ctrlSpectrum.ClearData()
        UpdatedgvWVs()
        Dim MinWV As Double = WVc - Half * 2
        Dim MaxWV As Double = WVc + Half * 2
        If MinWV < 0 Then
            MinWV = 0
            MaxWV = WVc * 2
        End If
        '相对均匀图形边长
        Dim deltK As Double
        '相对sigma值
        Dim DeltaR As Double
        ' Example: center 0.547 and width 0.1 give a span of 0.347 to 0.747, a step of 0.02 and a
        ' sigma of about 0.0425. The weight is 1 at 0.547, 0.5 at 0.547 ± 0.05, and about 1.25e-4
        ' at the first inner point, 0.367.
        DeltaR = Half / 2.355
        deltK = (MaxWV - MinWV) / (KNum - 1)
        '初始化数据数组
        Dim WVs(KNum - 1) As Double
        Dim Ws(KNum - 1) As Double
        ' Both end points are forced to a weight of zero instead of their Gaussian value, so the
        ' curve closes at the edges of the span.
        WVs(0) = MinWV
        Ws(0) = 0.0
        For i As Integer = 1 To KNum - 2
            WVs(i) = MinWV + deltK * i
            Ws(i) = Math.Exp(-(WVs(i) - WVc) ^ 2 / (2 * DeltaR ^ 2))
        Next
        WVs(KNum - 1) = MaxWV
        Ws(KNum - 1) = 0.0

        Try
            For i As Integer = 0 To KNum - 1
                Me.ctrlSpectrum.AddData(New PointF(WVs(i), Ws(i)))
            Next
            mdgvEventEnabled = False
            UpdatedgvWVs()
            mdgvEventEnabled = True
            UpdatePBcolor()
            ' Writes back the parsed numbers, so the boxes show them in CStr's format.
            Me.txtWV.Text = CStr(WVc)
            Me.txtWeight.Text = CStr(Half)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' txtWV holds the minimum wavelength and txtWeight the maximum, as the Rect labels say. Both
    ''' are parsed before ClearData, so text that is no number keeps the old spectrum. Each edge is
    ''' 1e-5 wide: for example, 0.45 and 0.7 give (0.44999, 0), (0.45, 1), (0.7, 1), (0.70001, 0).
    ''' </summary>
    Private Sub SetRectSpectrum()
        Try
            Dim WVc As Double = Double.Parse(Me.txtWV.Text)
            Dim Half As Double = Double.Parse(Me.txtWeight.Text)
            Me.ctrlSpectrum.ClearData()
            UpdatedgvWVs()
            Me.ctrlSpectrum.AddData(New PointF(WVc - 0.00001, 0.0))
            Me.ctrlSpectrum.AddData(New PointF(WVc, 1.0))
            Me.ctrlSpectrum.AddData(New PointF(Half, 1.0))
            Me.ctrlSpectrum.AddData(New PointF(Half + 0.00001, 0.0))
            mdgvEventEnabled = False
            UpdatedgvWVs()
            mdgvEventEnabled = True
            UpdatePBcolor()
            Me.txtWV.Text = CStr(WVc)
            Me.txtWeight.Text = CStr(Half)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Table shows the grid, Delete, Clear and the helper toggle, and leaves the current points as
    ''' they are. Rect and Gaussian hide those controls, put default values in the boxes, build
    ''' their spectrum at once and fold the helper away. Solar changes nothing here but still gets
    ''' the narrow layout in PanelArrangeChangeTo.
    ''' </summary>
    Friend Sub SpectralTypeChange(ByVal Type As SpectrumType)
        Select Case Type
            Case SpectrumType.Table
                mSpectralType = SpectrumType.Table
                Me.Label1.Visible = True
                Me.Label2.Text = "Wavelength:"
                Me.Label3.Text = "Weight"
                Me.btnDelete.Visible = True
                Me.btnClear.Visible = True
                Me.btnAdd.Text = "Add"
                Me.chkHelper.Enabled = True
                Me.dgvWVs.Visible = True
                Me.txtWV.Text = CStr(0.547)
                Me.txtWeight.Text = CStr(1)
                ctrlSpectrum.DisplaySamplingBarOrNot = True
                Me.ctrlSpectrum.MaxIntensity = Me.ctrlSpectrum.MaxIntensity
            Case SpectrumType.Rect
                mSpectralType = SpectrumType.Rect
                Me.Label1.Visible = False
                Me.Label2.Text = "Min wavelength:"
                Me.Label3.Text = "Max wavelength:"
                Me.btnDelete.Visible = False
                Me.btnClear.Visible = False
                Me.btnAdd.Text = "Set"
                Me.chkHelper.Enabled = False
                Me.dgvWVs.Visible = False
                Me.txtWV.Text = CStr(0.45)
                Me.txtWeight.Text = CStr(0.7)
                ctrlSpectrum.DisplaySamplingBarOrNot = False
                SetRectSpectrum()
                If chkHelper.Checked Then
                    chkHelper.Text = "Helper>>"
                    chkHelper.Checked = False
                    CloseHelper()
                End If

            Case SpectrumType.Gaussian
                mSpectralType = SpectrumType.Gaussian
                Me.Label1.Visible = False
                Me.Label2.Text = "Central wavelength:"
                Me.Label3.Text = "Half width:"
                Me.btnDelete.Visible = False
                Me.btnClear.Visible = False
                Me.btnAdd.Text = "Set"
                Me.chkHelper.Enabled = False
                Me.dgvWVs.Visible = False
                Me.txtWV.Text = CStr(0.547)
                Me.txtWeight.Text = CStr(0.1)
                ctrlSpectrum.DisplaySamplingBarOrNot = False
                SetGaussianSpectrum()
                If chkHelper.Checked Then
                    chkHelper.Text = "Helper>>"
                    chkHelper.Checked = False
                    CloseHelper()
                End If

            Case SpectrumType.Solar

        End Select
        PanelArrangeChangeTo(Type)
    End Sub

    ''' <summary>
    ''' Table fixes the form width at 454 px and other types at 254 px, keeping the current height.
    ''' Most controls shift left by the same 200 px as the width change; the hover message moves
    ''' from 89 to 5. The reference CCT box takes lblCRI's Y, so it sits over the label it replaces.
    ''' </summary>
    Public Sub PanelArrangeChangeTo(ByVal Type As SpectrumType)
        If Type = SpectrumType.Table Then
            Me.MinimumSize = New Point(454, Me.Height)
            Me.MaximumSize = New Point(454, Me.Height)
            Me.ctrlSpectrum.Location = New Point(215, Me.ctrlSpectrum.Location.Y)
            Me.grpValueSetting.Location = New Point(215, Me.grpValueSetting.Location.Y)
            Me.pbColorBlock.Location = New Point(362, Me.pbColorBlock.Location.Y)
            Me.cboPhotometricUnit.Location = New Point(250, Me.cboPhotometricUnit.Location.Y)
            Me.LabelUnit.Location = New Point(212, Me.LabelUnit.Location.Y)
            Me.lblCRI.Location = New Point(212, Me.lblCRI.Location.Y)
            Me.txtRefCCT.Location = New Point(212, Me.lblCRI.Location.Y)
            Me.lblHoverMsg.Location = New Point(89, Me.lblHoverMsg.Location.Y)
        Else
            Me.MinimumSize = New Point(254, Me.Height)
            Me.MaximumSize = New Point(254, Me.Height)
            Me.ctrlSpectrum.Location = New Point(15, Me.ctrlSpectrum.Location.Y)
            Me.grpValueSetting.Location = New Point(15, Me.grpValueSetting.Location.Y)
            Me.pbColorBlock.Location = New Point(162, Me.pbColorBlock.Location.Y)
            Me.cboPhotometricUnit.Location = New Point(50, Me.cboPhotometricUnit.Location.Y)
            Me.LabelUnit.Location = New Point(12, Me.LabelUnit.Location.Y)
            Me.lblCRI.Location = New Point(12, Me.lblCRI.Location.Y)
            Me.txtRefCCT.Location = New Point(12, Me.lblCRI.Location.Y)
            Me.lblHoverMsg.Location = New Point(5, Me.lblHoverMsg.Location.Y)

        End If
    End Sub

    ''' <summary>
    ''' Combo index 0 is Table, 1 is Rect and 2 is Gaussian. Only leaving Table asks for
    ''' confirmation, because the generators replace the table's points. Moving between Rect and
    ''' Gaussian, or back to Table, switches without asking.
    ''' </summary>
    Private Sub cboSpectrumType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSpectrumType.SelectedIndexChanged
        Select Case Me.cboSpectrumType.SelectedIndex
            Case 0
                If mSpectralType = SpectrumType.Table Then
                    Exit Sub
                Else
                    SpectralTypeChange(SpectrumType.Table)
                End If
            Case 1
                If mSpectralType = SpectrumType.Rect Then
                    Exit Sub
                Else
                    If mSpectralType = SpectrumType.Table Then
                        If MsgBox("Spectrum data will be deleted. Continue?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            SpectralTypeChange(SpectrumType.Rect)
                        End If
                    Else
                        SpectralTypeChange(SpectrumType.Rect)
                    End If
                End If
            Case 2
                If mSpectralType = SpectrumType.Gaussian Then
                    Exit Sub
                Else
                    If mSpectralType = SpectrumType.Table Then
                        If MsgBox("Spectrum data will be deleted. Continue?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            SpectralTypeChange(SpectrumType.Gaussian)
                        End If
                    Else
                        SpectralTypeChange(SpectrumType.Gaussian)
                    End If
                End If
        End Select

    End Sub

    Private Sub lblCRI_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblCRI.MouseHover
        Me.lblHoverMsg.Visible = True
    End Sub

    Private Sub lblCRI_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblCRI.MouseLeave
        Me.lblHoverMsg.Visible = False
    End Sub

    ''' <summary>
    ''' Reference CCTs of zero or less call RefreshCRI with no argument; others pass the reference
    ''' value. CRI is read only after the refresh.
    ''' </summary>
    Private Function GetCRI(ByVal ColorInfo As ctrlColorCalculator.clsColorInfo, ByVal RefCCT As Double) As Double
        If RefCCT <= 0 Then
            ColorInfo.RefreshCRI()
        Else
            ColorInfo.RefreshCRI(RefCCT)
        End If
        Return ColorInfo.CRI
    End Function

    ''' <summary>
    ''' Swaps the CRI label for the edit box and raises the hover message by 40 px. HideRefCCT
    ''' lowers it by the same 40 px. The label is hidden until then, so the two shifts always
    ''' alternate and the message returns to its place.
    ''' </summary>
    Private Sub lblCRI_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblCRI.DoubleClick
        Me.txtRefCCT.Visible = True
        Me.txtRefCCT.Focus()
        Me.lblCRI.Visible = False
        Me.lblHoverMsg.Location = New System.Drawing.Point(Me.lblHoverMsg.Location.X, Me.lblHoverMsg.Location.Y - 40)
        Me.lblHoverMsg.Text = "While this value is defined as zero, system  "
        Me.lblHoverMsg.Text += vbLf + vbCr + "will take the current CCT as reference CCT "
        Me.lblHoverMsg.Text += vbLf + vbCr + "of CRI calculation."
    End Sub

    Private Sub HideRefCCT()
        Me.txtRefCCT.Visible = False
        Me.lblCRI.Visible = True
        Me.lblHoverMsg.Location = New System.Drawing.Point(Me.lblHoverMsg.Location.X, Me.lblHoverMsg.Location.Y + 40)
        Me.lblHoverMsg.Text = "Double Click to redefine reference CCT(K) "
        Me.lblHoverMsg.Text += vbLf + vbCr + "for CRI calculation."
    End Sub

    ''' <summary>
    ''' Enter closes the box and recomputes with the new reference. UpdatePBcolor resets text that
    ''' is no number to "0", which selects the spectrum's own CCT.
    ''' </summary>
    Private Sub txtRefCCT_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtRefCCT.KeyDown
        If e.KeyCode = Keys.Enter Then
            HideRefCCT()
            UpdatePBcolor()
        End If
    End Sub

    Private Sub txtRefCCT_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRefCCT.MouseHover
        Me.lblHoverMsg.Visible = True
    End Sub

    Private Sub txtRefCCT_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRefCCT.MouseLeave
        Me.lblHoverMsg.Visible = False
    End Sub

    Private Sub txtRefCCT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRefCCT.TextChanged

    End Sub
End Class
