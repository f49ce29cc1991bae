' Builds a density map grid and reads it back. Apply parses the cell counts and overall sizes,
' then splits each size into cell lengths written as header strings. It reads those headers back
' into dencellwidth and dencellheight, and copies the same counts and drawn sizes to the target
' and weight grids on frmTarget. Load turns on unequal sizes and editable headers, then runs Apply
' once so the grids start laid out. ReadDensityMap later gathers cell expressions and header
' lengths into denvalue, dencellwidth and dencellheight. Closing only hides the form.
Imports MathTool
Imports ctrl2DCoordinateSetup
Partial Public Class frmTexture
    Inherits System.Windows.Forms.Form

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        Dim newCellnumX, newCellnumY As Int32
        Try
            ' Each box has its own Try, so text that does not convert leaves the handler before
            ' any grid is changed.
            newCellnumX = CInt(txtCellX.Text)
        Catch ex As Exception
            Exit Sub
        End Try
        Try
            newCellnumY = txtCellY.Text
        Catch ex As Exception
            Exit Sub
        End Try
        Dim sizex, sizey As Double
        Try
            sizex = txtSizeX.Text
            sizey = txtSizeY.Text
        Catch ex As Exception
            Exit Sub
        End Try
        ' The counts are applied only once every box has been read, and a count below one is
        ' refused as non-numeric text is, so refused input leaves the grid as it is.
        If newCellnumX < 1 OrElse newCellnumY < 1 Then Exit Sub
        dgvDensityMap.ColumnCount = newCellnumX
        dgvDensityMap.RowCount = newCellnumY
        dgvDensityMap.CellWidth = 60

        Dim lenx, leny, tmplen As Double
        Dim i, j As Int32
        ' Every cell but the last gets the plain quotient, and the last gets the size minus the
        ' running sum, so float drift lands in one cell. For example, size 10 over 3 cells gives
        ' headers 3.3333, 3.3333 and 3.3333.
        lenx = sizex / newCellnumX
        leny = sizey / newCellnumY
        tmplen = 0 ' Rounding error correction
        For i = 0 To newCellnumX - 2 'do i=1, ncellx-1
            dgvDensityMap.SetColumnHeaderString(i, Format(lenx, "0.####"))
            tmplen = tmplen + lenx
        Next

        dgvDensityMap.SetColumnHeaderString(newCellnumX - 1, Format(sizex - tmplen, "0.####"))

        tmplen = 0
        For j = 0 To newCellnumY - 2 'do j=1, ncelly-1
            dgvDensityMap.SetRowHeaderString(j, Format(leny, "0.####"))
            tmplen = tmplen + leny
        Next

        dgvDensityMap.FixCellWidth = 80
        dgvDensityMap.SetRowHeaderString(newCellnumY - 1, Format(sizey - tmplen, "0.####"))

        ReDim dencellwidth(newCellnumX - 1)
        For i = 0 To newCellnumX - 1 'do i=1, ncellx
            ' Widths are parsed back from the header text, so they carry the four-decimal
            ' rounding, not the exact quotient.
            dencellwidth(i) = dgvDensityMap.GetColumnHeaderString(i)
        Next
        ' A negative last length is clamped to zero before being handed to the drawing code.
        If dencellwidth(newCellnumX - 1) < 0 Then dencellwidth(newCellnumX - 1) = 0

        dgvDensityMap.SetCellDrawnWidth(dencellwidth)

        ReDim dencellheight(newCellnumY - 1)
        For j = 0 To newCellnumY - 1 'do j=1, ncelly
            dencellheight(j) = dgvDensityMap.GetRowHeaderString(j)
        Next
        If dencellheight(newCellnumY - 1) < 0 Then dencellheight(newCellnumY - 1) = 0
        dgvDensityMap.SetCellDrawnHeight(dencellheight)
        dgvDensityMap.Refresh()

        ' The target and weight grids get the same counts and drawn sizes, so cell (i, j) matches
        ' the density map cell.
        With frmTarget
            .txtColNum.Text = newCellnumX
            .txtRowNum.Text = newCellnumY

            .dgvTarget.ColumnCount = newCellnumX
            .dgvTarget.RowCount = newCellnumY
            .dgvTarget.CellWidth = 60
            .dgvTarget.CellHeight = 30
            .dgvTarget.SetCellDrawnWidth(dencellwidth)
            .dgvTarget.SetCellDrawnHeight(dencellheight)
            .dgvTarget.Refresh()

            .dgvWeight.ColumnCount = newCellnumX
            .dgvWeight.RowCount = newCellnumY
            .dgvWeight.CellWidth = 60
            .dgvWeight.CellHeight = 30
            .dgvWeight.SetCellDrawnWidth(dencellwidth)
            .dgvWeight.SetCellDrawnHeight(dencellheight)
            .dgvWeight.Refresh()

            .ctrlUnused.ColumnCount = newCellnumX
            .ctrlUnused.RowCount = newCellnumY

            .Refresh()

        End With
    End Sub

    Private Sub frmTexture_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Cancelling the close keeps the form and its entered values alive; assigning Nothing to a
        ' Boolean sets it to False.
        Me.Visible = Nothing
        e.Cancel = True
    End Sub

    Private Sub frmTexture_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        dgvDensityMap.UnequalCellDrawnSize = True
        dgvDensityMap.HeaderEditable = True
        ' Apply runs on the designer's starting text, and if that text does not parse, the grid
        ' stays unset without any message.
        btnApply.PerformClick()
        Ctrl2DCS1.Origin = New struPoint(0, 0)
        Ctrl2DCS1.UpVector = New struPoint(0, 1)
        Try
            ' An exception from the corner update is swallowed so the rest of the load still runs.
            UpdateCSLeftUpperCornerValue()
        Catch ex As Exception

        End Try

        cboAlgoType.Text = cboAlgoType.Items(0).ToString
        cboAlgoType.SelectedIndex = 0
        If ReleaseVersion = True Then
            ' The higher index is removed first so the second removal is not shifted by the first.
            TabControl1.TabPages.RemoveAt(2) '3D halfptavg
            TabControl1.TabPages.RemoveAt(1) 'variable density

        End If


        ' The file name box sits under Label6 with the dither combo's size, and a narrow "B"
        ' browse button is placed to its right.
        txtTextureFileName.Location = New Point(Label6.Left, Label6.Bottom + 5)
        txtTextureFileName.Size = cboDither.Size

        btnBrowse.Location = New Point(txtTextureFileName.Right + 5, txtTextureFileName.Top)
        btnBrowse.Size = New Size(15, txtTextureFileName.Height)
        btnBrowse.Text = "B"

    End Sub

    Private Sub TextureFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextureFileToolStripMenuItem.Click
        SaveFileDialog1.Filter = "Texture File (*.txt)|*.txt"
        If SaveFileDialog1.ShowDialog = System.Windows.Forms.DialogResult.OK Then

            ' The Y-reverse flag is passed before the X-reverse flag, and a result of -1 is the
            ' failure signal checked below.
            Dim ID As Integer = ExportTextureFile(SaveFileDialog1.FileName, chkYReverse.Checked, chkXReverse.Checked)

            If ID = -1 Then
                MsgBox("Fail in Saving Texture File")
            End If
            Exit Sub
        End If

    End Sub


    Private Sub ReadDensityMap()
        Dim ncellx, ncelly As Int32
        Dim i, j As Integer

        ncellx = dgvDensityMap.ColumnCount
        ncelly = dgvDensityMap.RowCount
        ' Values are stored as (column, row), so the first index runs along x.
        ReDim denvalue(ncellx - 1, ncelly - 1)
        For i = 0 To ncellx - 1
            For j = 0 To ncelly - 1
                denvalue(i, j) = dgvDensityMap.Expression(i, j)

            Next
        Next

        ' Lengths are reread from the editable headers, so a header typed in by hand is picked up
        ' here, even though Apply would overwrite it.
        ReDim dencellwidth(ncellx - 1)
        For i = 0 To ncellx - 1
            dencellwidth(i) = dgvDensityMap.GetColumnHeaderString(i)
        Next

        ReDim dencellheight(ncelly - 1)
        For j = 0 To ncelly - 1
            dencellheight(j) = dgvDensityMap.GetRowHeaderString(j)
        Next

    End Sub

End Class
