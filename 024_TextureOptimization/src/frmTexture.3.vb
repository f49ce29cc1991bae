' Drives texture export and density-map editing for this form. Both ExportTextureFile overloads
' build a fresh texture map and density map, add one to the other, optionally dither and smooth,
' then export to a file. The first overload reads its settings from the form's controls, and the
' second takes a density array and reads mostly from the SYS settings. ReadDensityFile and the
' SaveDensityFile overloads share a plain-text .den format: labelled "Name:value" lines followed
' by tab-separated density rows, so reading depends on the line order that saving writes. The
' other handlers fill or scale the density grid and keep the form's layout and menu state in step.
Imports System.IO
Imports System.Drawing
Imports ctrlGrid
Imports System.Drawing.Drawing2D
Imports TextureGeneratorLib

Partial Public Class frmTexture
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The map settings come from the form's controls, and the method returns 0 on every path it
    ''' reaches. The TextureFile path imports the existing texture file and exports it
    ''' straight away, skipping dither and smoothing.
    ''' </summary>
    Public Function ExportTextureFile(ByVal fName As String, Optional ByVal YRev As Boolean = False, Optional ByVal XRev As Boolean = False) As Integer
        ' A new texture map is created on every call, and the progress handler is attached to that
        ' new object.
        TextureMap = New clsTextureMap
        TextureMap.MultiThreadEnabled = SYSMTinGeneratingDot
        AddHandler TextureMap.PostMessage, AddressOf UpdateProgressBar
        ' The density map is rebuilt from the current control values, and the orientation flags
        ' are then applied on top of it.
        DM = BuildDensityMapClass()
        If YRev = True Then
            DM.YAxisOrientation = clsDensityMap.Ydirection.Upward
        Else
            DM.YAxisOrientation = clsDensityMap.Ydirection.Downward
        End If
        If XRev = True Then
            DM.XAxisOrientation = clsDensityMap.Xdirection.Leftward
        Else
            DM.XAxisOrientation = clsDensityMap.Xdirection.Rightward
        End If

        ' The secondary-variable form of AddDensityMap is used only when both the advanced UI and
        ' smart dot boxes are checked; otherwise the plain form is used.
        If chkAdvancedUI.Checked = True And chkSmartDot.Checked = True Then
            If DM.DistributionType = clsDensityMap.DistributionTypes.TextureFile Then
                TextureMap.ImportSollaTorTextureFile(txtTextureFileName.Text, DM.MapWidth, DM.MapHeight, DM.CellWidth, DM.CellHeight, DM.OriginX, DM.OriginY)
                TextureMap.AddDensityMap(0, DM, True, False, 1)
                TextureMap.ExportSollaTorTextureFile(fName)
                Return 0
            Else
                ' The high and low limits are parsed from text with CDbl, so a non-numeric entry
                ' throws here before anything is exported.
                TextureMap.AddDensityMap("D1", DM, cboSecondaryVariable.SelectedIndex, CDbl(txtHiSV.Text), CDbl(txtLoSV.Text))
            End If
        Else
            If DM.DistributionType = clsDensityMap.DistributionTypes.TextureFile Then
                TextureMap.ImportSollaTorTextureFile(txtTextureFileName.Text, DM.MapWidth, DM.MapHeight, DM.CellWidth, DM.CellHeight, DM.OriginX, DM.OriginY)
                TextureMap.AddDensityMap(0, DM, True, False, 1)
                TextureMap.ExportSollaTorTextureFile(fName)
                Return 0
            Else
                TextureMap.AddDensityMap("D1", DM, True, False, 1)
            End If
        End If

        ' A StaggerGrid distribution skips both dithering and smoothing and goes straight to
        ' export.
        If DM.DistributionType <> clsDensityMap.DistributionTypes.StaggerGrid Then
            'Dithering
            Select Case cboDither.SelectedIndex
                Case 1
                    TextureMap.DitherMode = clsTextureMap.DitherTypes.ByDensity
                    TextureMap.Dither()
                Case 2
                    TextureMap.DitherMode = clsTextureMap.DitherTypes.Random
                    TextureMap.Dither()
            End Select

            ' The smoothing choice is taken from the combo box position: 0 means none, and 1 to 5
            ' map to the five smoothing types in order.
            Select Case cboSmooth.SelectedIndex
                Case 0
                Case 1
                    TextureMap.Smooth(clsTextureMap.SmoothTypes.CH_FixDensity)
                Case 2
                    TextureMap.Smooth(clsTextureMap.SmoothTypes.CH_DynamicDensity)
                Case 3
                    TextureMap.Smooth(clsTextureMap.SmoothTypes.SolnoRa)
                Case 4
                    TextureMap.Smooth(clsTextureMap.SmoothTypes.CentralExpansion)
                Case 5
                    TextureMap.Smooth(clsTextureMap.SmoothTypes.AdvancedCentralExpansion)
                Case Else
            End Select
        End If
        TextureMap.ExportSollaTorTextureFile(fName)
        Return 0
    End Function

    ''' <summary>
    ''' Works like the control-driven overload, but the density values come from DensityMap. Smart
    ''' dot and smoothing settings come from the SYS values, while dithering still follows
    ''' cboDither.
    ''' </summary>
    Public Function ExportTextureFile(ByVal fName As String, ByVal DensityMap(,) As Double, Optional ByVal YRev As Boolean = False, Optional ByVal XRev As Boolean = False) As Integer
        TextureMap = New TextureGeneratorLib.clsTextureMap
        AddHandler TextureMap.PostMessage, AddressOf UpdateProgressBar
        TextureMap.MultiThreadEnabled = SYSMTinGeneratingDot
        DM = BuildDensityMapClass()
        ' The cell width and height arrays are held before SetDensityMap and assigned back after
        ' it, so the map carries the sizes BuildDensityMapClass set, whatever SetDensityMap does
        ' to them.
        Dim w() As Double = DM.CellWidth
        Dim h() As Double = DM.CellHeight
        DM.SetDensityMap(DensityMap)
        DM.CellWidth = w
        DM.CellHeight = h

        If YRev = True Then
            DM.YAxisOrientation = clsDensityMap.Ydirection.Upward
        Else
            DM.YAxisOrientation = clsDensityMap.Ydirection.Downward
        End If
        If XRev = True Then
            DM.XAxisOrientation = clsDensityMap.Xdirection.Leftward
        Else
            DM.XAxisOrientation = clsDensityMap.Xdirection.Rightward
        End If

        If SYSSmartDotVariation = True Then
            If DM.DistributionType = clsDensityMap.DistributionTypes.TextureFile Then
                TextureMap.ImportSollaTorTextureFile(SYSTF_TextureFileName, DM.MapWidth, DM.MapHeight, DM.CellWidth, DM.CellHeight, DM.OriginX, DM.OriginY)
                TextureMap.AddDensityMap(0, DM, True, False, 1)
                TextureMap.ExportSollaTorTextureFile(fName)
                Return 0
            Else
                ' The secondary variable index is converted with CInt, and the high and low values
                ' are passed as they are.
                TextureMap.AddDensityMap("D1", DM, CInt(SYSSmartDotSecondaryVariable), SYSSmartDotHiValue, SYSSmartDotLoValue)
            End If
        Else
            If DM.DistributionType = clsDensityMap.DistributionTypes.TextureFile Then
                TextureMap.ImportSollaTorTextureFile(SYSTF_TextureFileName, DM.MapWidth, DM.MapHeight, DM.CellWidth, DM.CellHeight, DM.OriginX, DM.OriginY)
                TextureMap.AddDensityMap(0, DM, True, False, 1)
                TextureMap.ExportSollaTorTextureFile(fName)
                Return 0
            Else
                TextureMap.AddDensityMap("D1", DM, True, False, 1)
            End If
        End If
        If DM.DistributionType <> clsDensityMap.DistributionTypes.StaggerGrid Then

            'Dithering
            Select Case cboDither.SelectedIndex
                Case 1
                    TextureMap.DitherMode = clsTextureMap.DitherTypes.ByDensity
                    TextureMap.Dither()
                Case 2
                    TextureMap.DitherMode = clsTextureMap.DitherTypes.Random
                    TextureMap.Dither()
            End Select
            ' Smoothing here is chosen by the SmoothingTypes value rather than by a combo index,
            ' so reordering cboSmooth does not affect this overload.
            Select Case SYSSmoothingType
                Case SmoothingTypes.None
                Case SmoothingTypes.CHSmoothingFixedDensity
                    TextureMap.Smooth(clsTextureMap.SmoothTypes.CH_FixDensity)
                Case SmoothingTypes.CHSmoothingDynamicDensity
                    TextureMap.Smooth(clsTextureMap.SmoothTypes.CH_DynamicDensity)
                Case SmoothingTypes.YiBo
                    TextureMap.Smooth(clsTextureMap.SmoothTypes.SolnoRa)
                Case SmoothingTypes.CentralExpansion
                    TextureMap.Smooth(clsTextureMap.SmoothTypes.CentralExpansion)
                Case SmoothingTypes.AdvancedCentralExpansion
                    TextureMap.Smooth(clsTextureMap.SmoothTypes.AdvancedCentralExpansion)
                Case Else
            End Select
        End If
        TextureMap.ExportSollaTorTextureFile(fName)
        Return 0
    End Function

    Private Sub LoadDensityFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadDensityFileToolStripMenuItem.Click
        OpenFileDialog1.Multiselect = False
        OpenFileDialog1.Filter = "DensityMap File (*.den) | *.den"
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            ' ReadDensityFile returns -1 when the file is missing or its first line is not the
            ' expected header.
            Dim ret As Integer = ReadDensityFile(OpenFileDialog1.FileName)
            If ret = -1 Then
                MsgBox("Fail in Loading the density map")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Parses a .den file into the form's controls and grid and returns 0 on success. Conversion
    ''' errors inside the loop are not caught here; the Finally block only closes the reader.
    ''' </summary>
    Public Function ReadDensityFile(ByVal fname As String) As Integer
        If Not My.Computer.FileSystem.FileExists(fname) Then
            Return -1
        End If
        Dim str1 As String
        Dim linestr() As String
        Dim valuestr() As String
        Dim strline As String
        Dim streadfile As New System.IO.StreamReader(fname, False)
        Dim cellnoX As Integer, cellnoY As Integer
        Dim DenValue(,) As Double
        Dim i As Integer, j As Integer, n As Integer, m As Integer

        Try
            ReDim DenValue(0, 0)
            strline = streadfile.ReadLine()
            'check the head
            If Not Mid$(LCase$(strline), 1, 16) = "density map file" Then
                Return -1
            End If

            Do Until streadfile.EndOfStream
                strline = streadfile.ReadLine
                ' Labels are matched by substring on the lowercased line. Each line takes the
                ' first branch that matches, so the order of these ElseIf tests decides which
                ' label wins.
                If InStr(LCase$(strline), "density map size") Then
                    linestr = Split(strline, ":")
                    ' For example, "Density Map Size:10 x 20" splits into "10 " and " 20", and
                    ' those strings go into the text boxes with their spaces.
                    valuestr = Split(linestr(1), "x")
                    txtSizeX.Text = valuestr(0)
                    txtSizeY.Text = valuestr(1)
                ElseIf InStr(LCase$(strline), "cell number") Then
                    linestr = Split(strline, ":")
                    valuestr = Split(linestr(1), "x")
                    txtCellX.Text = valuestr(0)
                    txtCellY.Text = valuestr(1)
                    ' The Apply handler runs as soon as the cell counts are set, before any step
                    ' or value lines that follow in the file are read.
                    btnApply.PerformClick()
                ElseIf InStr(LCase$(strline), "radius") Then
                    linestr = Split(strline, ":")
                    txtR.Text = linestr(1)
                ElseIf InStr(LCase$(strline), "height") Then
                    linestr = Split(strline, ":")
                    txtH.Text = linestr(1)
                ElseIf InStr(LCase$(strline), "distribution type") Then
                    linestr = Split(strline, ":")
                    cboDistType.SelectedIndex = CInt(linestr(1))
                ElseIf InStr(LCase$(strline), "dither flag") Then
                    linestr = Split(strline, ":")
                    cboDither.SelectedIndex = CInt(linestr(1))
                ElseIf InStr(LCase$(strline), "smoothing") Then
                    linestr = Split(strline, ":")
                    cboSmooth.SelectedIndex = CInt(linestr(1))
                ElseIf InStr(LCase$(strline), "density map value") Then
                    ' The value rows are read straight after this label, one row per Y cell and
                    ' one tab-separated column per X cell. The counts come from txtCellX and
                    ' txtCellY, so the "Cell Number" line must come earlier in the file.
                    For j = 1 To CInt(txtCellY.Text)
                        strline = streadfile.ReadLine()
                        linestr = Split(strline, vbTab)
                        For i = 1 To CInt(txtCellX.Text)
                            dgvDensityMap(i - 1, j - 1) = CDbl(linestr(i - 1))
                        Next i
                    Next j

                ElseIf InStr(LCase$(strline), "densitycellstepx") Then
                    n = InStr(strline, ":")
                    ' Mid from the position after the colon keeps only the values. For example,
                    ' "DensityCellStepX:0.5<tab>0.5<tab>" gives three split parts, of which the
                    ' first CellX are read and the empty trailing part is ignored.
                    strline = Mid(strline, n + 1)
                    linestr = Split(strline, vbTab)
                    ReDim dencellwidth(CInt(txtCellX.Text) - 1)
                    For n = 0 To UBound(dencellwidth)
                        dencellwidth(n) = CDbl(linestr(n))
                        ' Headers show at most four decimals, so 0.12345 becomes "0.1235".
                        dgvDensityMap.SetColumnHeaderString(n, Format(dencellwidth(n), "0.####"))
                    Next
                    dgvDensityMap.SetCellDrawnWidth(dencellwidth)
                ElseIf InStr(LCase$(strline), "densitycellstepy") Then
                    m = InStr(strline, ":")
                    strline = Mid(strline, m + 1)
                    linestr = Split(strline, vbTab)
                    ReDim dencellheight(CInt(txtCellY.Text) - 1)
                    For m = 0 To UBound(dencellheight)
                        dencellheight(m) = CDbl(linestr(m))
                        dgvDensityMap.SetRowHeaderString(m, Format(dencellheight(m), "0.####"))
                    Next
                    dgvDensityMap.SetCellDrawnHeight(dencellheight)
                End If
            Loop
        Finally
            streadfile.Close()
        End Try

        ' The grid is redrawn only on success, after the reader is closed.
        dgvDensityMap.Refresh()
        Return 0
    End Function

    ''' <summary>
    ''' Writes the form's current settings and grid to fname in ASCII and returns 0, or -1 when a
    ''' cell count is not an integer. The step lines are written before the "Density Map Value"
    ''' label, so they are parsed before the grid values on reload.
    ''' </summary>
    Public Function SaveDensityFile(ByVal fname As String) As Integer
        Dim streadfile As New System.IO.StreamWriter(fname, False, System.Text.Encoding.ASCII)
        Dim totalx As Integer = 0, totaly As Integer = 0
        Dim i As Integer, j As Integer, strline As String
        totalx = 0
        totaly = 0

        'write File Head
        streadfile.WriteLine("Density Map File")

        strline = "Density Map Size:" & txtSizeX.Text & " x " & txtSizeY.Text
        streadfile.WriteLine(strline)

        ' The file is already created by this point, so on an invalid count it is left holding
        ' only the header and size lines.
        Try
            totaly = CInt(txtCellY.Text)
        Catch ex As Exception
            MsgBox("The cell number along Y axis is invalid, please check it")
            streadfile.Close()
            Return -1
        End Try

        Try
            totalx = CInt(txtCellX.Text)
        Catch ex As Exception
            MsgBox("The cell number along X axis is invalid, please check it")
            streadfile.Close()
            Return -1
        End Try

        strline = "Cell Number:" & txtCellX.Text & " x " & txtCellY.Text
        streadfile.WriteLine(strline)

        strline = "Radius:" & txtR.Text
        streadfile.WriteLine(strline)

        strline = "Height:" & txtH.Text
        streadfile.WriteLine(strline)

        strline = "Distribution Type:" & CStr(cboDistType.SelectedIndex)
        streadfile.WriteLine(strline)

        strline = "Dither Flag:" & CStr(cboDither.SelectedIndex)
        streadfile.WriteLine(strline)

        strline = "Smoothing:" & CStr(cboSmooth.SelectedIndex)
        streadfile.WriteLine(strline)

        streadfile.WriteLine("")
        strline = "DensityCellStepX:"
        For i = 0 To dencellwidth.Length - 1
            strline = strline & CStr(dencellwidth(i)) & vbTab
        Next
        streadfile.WriteLine(strline)

        strline = "DensityCellStepY:"
        For j = 0 To dencellheight.Length - 1
            strline = strline & CStr(dencellheight(j)) & vbTab
        Next
        streadfile.WriteLine(strline)

        streadfile.WriteLine("Density Map Value")

        For j = 1 To totaly
            strline = ""
            For i = 1 To totalx
                ' The grid is indexed column first (X), then row (Y). Each output line is one Y
                ' row and ends with a trailing tab.
                strline = strline & CStr(dgvDensityMap(i - 1, j - 1)) & vbTab
            Next i
            streadfile.WriteLine(strline)
        Next j

        streadfile.Close()
        Return 0
    End Function

    ''' <summary>
    ''' Writes the same format as the other overload, but the cell counts and values come from
    ''' DenValue and the steps from CellWidth and CellHeight. Size, radius, height and combo indices
    ''' are still taken from the form.
    ''' </summary>
    Public Function SaveDensityFile(ByVal fname As String, ByVal DenValue(,) As Double, ByVal CellWidth() As Double, ByVal CellHeight() As Double) As Integer
        Dim streadfile As New System.IO.StreamWriter(fname, False, System.Text.Encoding.ASCII)
        Dim totalx As Integer = 0, totaly As Integer = 0
        Dim i As Integer, j As Integer, strline As String
        totalx = 0
        totaly = 0

        'write File Head
        streadfile.WriteLine("Density Map File")

        strline = "Density Map Size:" & txtSizeX.Text & " x " & txtSizeY.Text
        streadfile.WriteLine(strline)


        ' Dimension 1 is X and dimension 2 is Y. For example, DenValue(9, 4) is written as "Cell
        ' Number:10 x 5".
        totaly = UBound(DenValue, 2) + 1
        totalx = UBound(DenValue, 1) + 1
        strline = "Cell Number:" & CStr(totalx) & " x " & CStr(totaly)
        streadfile.WriteLine(strline)

        strline = "Radius:" & txtR.Text
        streadfile.WriteLine(strline)

        strline = "Height:" & txtH.Text
        streadfile.WriteLine(strline)

        strline = "Distribution Type:" & CStr(cboDistType.SelectedIndex)
        streadfile.WriteLine(strline)

        strline = "Dither Flag:" & CStr(cboDither.SelectedIndex)
        streadfile.WriteLine(strline)

        strline = "Smoothing:" & CStr(cboSmooth.SelectedIndex)
        streadfile.WriteLine(strline)

        streadfile.WriteLine("")
        strline = "DensityCellStepX:"
        For i = 0 To CellWidth.Length - 1
            strline = strline & CStr(CellWidth(i)) & vbTab
        Next
        streadfile.WriteLine(strline)

        strline = "DensityCellStepY:"
        For j = 0 To CellHeight.Length - 1
            strline = strline & CStr(CellHeight(j)) & vbTab
        Next
        streadfile.WriteLine(strline)

        streadfile.WriteLine("Density Map Value")

        For j = 1 To totaly
            strline = ""
            For i = 1 To totalx
                strline = strline & CStr(DenValue(i - 1, j - 1)) & vbTab
            Next i
            streadfile.WriteLine(strline)
        Next j

        streadfile.Close()
        Return 0
    End Function

    ''' <summary>
    ''' Item names are lowercased before matching, so the match ignores case. Unknown names are
    ''' ignored, and the value is written as text without validation.
    ''' </summary>
    Public Sub ChangeParameter(ByVal ItemName As String, ByVal value As Double)
        Select Case LCase$(ItemName)
            Case "shape radius"
                txtR.Text = CStr(value)
            Case "shape height"
                txtH.Text = CStr(value)
            Case "texture size x"
                txtSizeX.Text = CStr(value)
            Case "texture size y"
                txtSizeY.Text = CStr(value)
        End Select
    End Sub

    ''' <summary>
    ''' The integer counterpart of ChangeParameter. It covers the cell counts and combo indices, and
    ''' an index outside a combo's range raises the combo's own exception.
    ''' </summary>
    Public Sub ChangeParameters(ByVal ItemName As String, ByVal value As Integer)
        Select Case LCase$(ItemName)
            Case "cell number x"
                txtCellX.Text = CStr(value)
            Case "cell number y"
                txtCellY.Text = CStr(value)
            Case "distribution type"
                cboDistType.SelectedIndex = value
            Case "dither", "dithering"
                cboDither.SelectedIndex = value
            Case "smooth", "smoothing"
                cboSmooth.SelectedIndex = value
        End Select
    End Sub

    Private Sub SaveDensityFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveDensityFileToolStripMenuItem.Click
        Dim ret As Object

        SaveFileDialog1.Filter = "DensityMap File (*.den)|*.den"
        If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        ' A negative result means SaveDensityFile has already shown its message, so nothing more
        ' is done.
        ret = SaveDensityFile(Me.SaveFileDialog1.FileName)
        If ret < 0 Then
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Constant mode sets only the selected cells. Otherwise every cell gets a radial Gaussian
    ''' centred on the texture, and invalid size, corner or centre text ends the handler silently.
    ''' </summary>
    Private Sub btnFill_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFill.Click
        Dim selectedcell() As Point
        Dim l As Integer
        Dim CenterV As Double
        Dim Lx As Double
        Dim Ly As Double
        Dim SigmaG As Double
        Dim Sizex As Double
        Dim SizeY As Double
        Dim i, j As Integer
        Dim Corner As Double
        Dim RadialValue As Double
        Dim CX As Double
        Dim CY As Double

        If rbConstantValue.Checked = True Then
            selectedcell = Me.dgvDensityMap.GetSelectedCellIndex
            For l = 0 To UBound(selectedcell)
                Me.dgvDensityMap(selectedcell(l).X, selectedcell(l).Y) = CDbl(txtConstantValue.Text)
            Next
        Else
            ' Cell widths and heights are taken from the grid so that the Gaussian uses the drawn
            ' cell sizes.
            dencellwidth = dgvDensityMap.GetCellDrawnWidth()
            dencellheight = dgvDensityMap.GetCellDrawnHeight

            Try
                Sizex = CDbl(Me.txtSizeX.Text)
                SizeY = CDbl(Me.txtSizeY.Text)
                Corner = CDbl(Me.txtCornerValue.Text)
                CenterV = CDbl(Me.txtCenterValue.Text)
            Catch ex As Exception
                Exit Sub
            End Try
            Lx = Sizex / 2
            Ly = SizeY / 2
            ' Sigma is chosen so that CenterV*exp(-d^2/(2*sigma^2)) equals Corner at d^2 =
            ' (Lx-0.5)^2 + (Ly-0.5)^2. For example, a 10x10 size with CenterV 1 and Corner 0.5
            ' gives sigma^2 = 40.5/(2*ln 2) ≈ 29.2. If CenterV equals Corner, sigma becomes
            ' infinite and every cell gets CenterV.
            SigmaG = (((Lx - 0.5) ^ 2 + (Ly - 0.5) ^ 2) / (2 * Math.Log(CenterV / Corner))) ^ 0.5
            CX = 0
            CY = 0
            For i = 0 To Me.dgvDensityMap.ColumnCount - 1
                ' CX accumulates each column's right edge, and CY is reset for each column.
                ' Subtracting half the cell size gives the cell centre, so with unit widths the
                ' first centre is 0.5.
                CX = CX + dencellwidth(i)
                CY = 0
                For j = 0 To Me.dgvDensityMap.RowCount - 1
                    CY = CY + dencellheight(j)
                    RadialValue = CenterV * Math.Exp(-((CX - dencellwidth(i) / 2 - Lx) ^ 2 + (CY - dencellheight(j) / 2 - Ly) ^ 2) / (2 * SigmaG ^ 2))
                    Me.dgvDensityMap(i, j) = RadialValue
                Next
            Next

        End If
    End Sub

    Private Sub btnScale_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnScale.Click
        Dim selectedcell() As Point
        Dim l As Integer

        selectedcell = Me.dgvDensityMap.GetSelectedCellIndex
        For l = 0 To UBound(selectedcell)
            ' The scale factor is parsed on every pass, so invalid text throws before or partway
            ' through the selected cells.
            Me.dgvDensityMap(selectedcell(l).X, selectedcell(l).Y) *= CDbl(txtScaleFactor.Text)
        Next
    End Sub

    Private Sub rbConstantValue_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbConstantValue.CheckedChanged
        ' Only the inputs that btnFill reads for the chosen mode are left editable.
        If rbConstantValue.Checked = True Then
            txtConstantValue.Enabled = True
            txtCenterValue.Enabled = False
            txtCornerValue.Enabled = False
        Else
            txtConstantValue.Enabled = False
            txtCenterValue.Enabled = True
            txtCornerValue.Enabled = True
        End If
    End Sub

    Private Sub frmTexture_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Dim tmp As ToolStripMenuItem
        ' The menu item at index 2 of the MDI drop-down mirrors this form's visibility through its
        ' check mark.
        tmp = frmMDI.ToolStripDropDownButton1.DropDownItems.Item(2)
        If Me.Visible = True Then
            tmp.Checked = True
        Else
            tmp.Checked = False
        End If
    End Sub

    Private Sub chkAdvancedUI_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAdvancedUI.CheckedChanged
        If chkAdvancedUI.Checked = True Then
            ' Checked widens the client area to take in GroupBox9 plus 3 pixels; unchecked narrows
            ' it to 5 pixels left of GroupBox9, hiding that group and anything to its right.
            Me.ClientSize = New System.Drawing.Size(GroupBox9.Left + GroupBox9.Width + 3, Me.ClientSize.Height)
        Else
            Me.ClientSize = New System.Drawing.Size(GroupBox9.Left - 5, Me.ClientSize.Height)
        End If
    End Sub

    Private Sub ViewTextureMapToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewTextureMapToolStripMenuItem.Click
        ' A 1x1 bitmap is created only to be passed to ReadTextureMapImage, together with the
        ' reverse flags; the same variable is then handed to the graph form.
        Dim imgbmp As New System.Drawing.Bitmap(1, 1)

        frmTextureMapGraph.Show()
        frmTextureMapGraph.BringToFront()
        ReadTextureMapImage(imgbmp, chkYReverse.Checked, chkXReverse.Checked)
        frmTextureMapGraph.ShowTextureGraph(imgbmp)
    End Sub

End Class
