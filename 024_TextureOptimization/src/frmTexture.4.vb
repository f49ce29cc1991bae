' Builds and draws a dot texture from the density map that BuildDensityMapClass assembles from the
' form, and keeps the form's controls consistent with the chosen distribution type, shape and
' variable. ReadTextureMapImage fills the shared TextureMap and DM fields, picks a progress
' handler, optionally dithers and smooths, and returns the drawn bitmap through its ByRef
' argument. The coordinate-system handlers turn the size boxes and origin choice into Ctrl2DCS1
' bounds. btnGenDenbyEq then reads those bounds and the grid's cell sizes to find cell centres,
' evaluates the density equation at each, writes the results into dgvDensityMap and optionally
' plots them in D3DMap.
Option Strict Off
Option Explicit On
Imports TextureGeneratorLib
Imports TextureGeneratorLib.clsDensityMap
Imports TextureGeneratorLib.GlobalFunctions
Imports TextureGeneratorLib.AdvancedDots
Imports TextureGeneratorLib.Patterns
Imports TextureGeneratorLib.Points
Imports TextureGeneratorLib.MultiThread
Imports MathTool.clsMathTool

Partial Public Class frmTexture
    Inherits System.Windows.Forms.Form

#Region "Global Variable"
#End Region

    ''' <summary>
    ''' The bitmap comes back through TextureBitMap; the Integer result is never assigned, so it is
    ''' always 0. A new TextureMap replaces the shared field on each call, and a fresh DM is rebuilt
    ''' from the current form state.
    ''' </summary>
    Private Function ReadTextureMapImage(ByRef TextureBitMap As System.Drawing.Bitmap, ByVal YRev As Boolean, ByVal XRev As Boolean) As Integer
        Dim ImageWidth As Integer
        TextureMap = New clsTextureMap()
        ' The handler follows the threading mode: MTProgressUpdateInvoke when dot generation is
        ' multithreaded, otherwise UpdateProgressBar. Both are attached to the new TextureMap
        ' instance only.
        TextureMap.MultiThreadEnabled = SYSMTinGeneratingDot
        If TextureMap.MultiThreadEnabled = True Then
            AddHandler TextureMap.PostMessage, AddressOf MTProgressUpdateInvoke
        Else
            AddHandler TextureMap.PostMessage, AddressOf UpdateProgressBar
        End If
        DM = BuildDensityMapClass()

        ' These checkboxes only flip the axis directions stored on DM. They must be set before DM
        ' is added to TextureMap below.
        If YRev Then
            DM.YAxisOrientation = clsDensityMap.Ydirection.Upward
        Else
            DM.YAxisOrientation = clsDensityMap.Ydirection.Downward
        End If

        If XRev Then
            DM.XAxisOrientation = clsDensityMap.Xdirection.Leftward
        Else
            DM.XAxisOrientation = clsDensityMap.Xdirection.Rightward
        End If

        ' Both branches treat a texture file the same way. The file is imported, DM is added, the
        ' image is drawn, and the function exits early, so dithering and smoothing never run on
        ' file input. The branches differ only for other distribution types.
        If chkAdvancedUI.Checked = True And chkSmartDot.Checked = True Then
            If DM.DistributionType = DistributionTypes.TextureFile Then
                TextureMap.ImportSollaTorTextureFile(txtTextureFileName.Text, DM.MapWidth, DM.MapHeight, DM.CellWidth, DM.CellHeight, DM.OriginX, DM.OriginY)
                TextureMap.AddDensityMap(0, DM, True, False, 1)
                ' The image width is the larger map side times 100, clamped to 1000 to 6000. For
                ' example, a 25 by 12 map gives 2500, a 5 by 3 map rises to 1000, and an 80 by 10
                ' map is capped at 6000.
                ImageWidth = Math.Max(1000, Math.Min(6000, Math.Max(DM.MapHeight * 100, DM.MapWidth * 100)))
                TextureBitMap = TextureMap.DrawTextureImageWithFrame(0, ImageWidth)
                Exit Function
            Else
                ' With advanced UI and smart dots on, the map is added under the name D1 with the
                ' secondary-variable index and high and low limits. CDbl throws on non-numeric
                ' text in txtHiSV or txtLoSV.
                TextureMap.AddDensityMap("D1", DM, cboSecondaryVariable.SelectedIndex, CDbl(txtHiSV.Text), CDbl(txtLoSV.Text))
            End If
        Else
            If DM.DistributionType = DistributionTypes.TextureFile Then
                TextureMap.ImportSollaTorTextureFile(txtTextureFileName.Text, DM.MapWidth, DM.MapHeight, DM.CellWidth, DM.CellHeight, DM.OriginX, DM.OriginY)
                TextureMap.AddDensityMap(0, DM, True, False, 1)
                ImageWidth = Math.Max(1000, Math.Min(6000, Math.Max(DM.MapHeight * 100, DM.MapWidth * 100)))
                TextureBitMap = TextureMap.DrawTextureImageWithFrame(0, ImageWidth)
                Exit Function
            Else
                TextureMap.AddDensityMap("D1", DM, True, False, 1)
            End If

        End If
        ' Stagger grids are drawn as generated. Every other non-file type passes through optional
        ' dithering and then optional smoothing, in that order.
        If DM.DistributionType <> DistributionTypes.staggergrid Then
            ' Index 0 of cboDither means no dithering; 1 dithers by density and 2 dithers
            ' randomly.
            If cboDither.SelectedIndex = 1 Then 'floyed
                TextureMap.DitherMode = clsTextureMap.DitherTypes.ByDensity
                TextureMap.Dither()
            ElseIf cboDither.SelectedIndex = 2 Then
                TextureMap.DitherMode = clsTextureMap.DitherTypes.Random
                TextureMap.Dither()
            End If
            ' Index 0 of cboSmooth means no smoothing, and each index from 1 to 5 selects one
            ' smoothing algorithm.
            Select Case cboSmooth.SelectedIndex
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
            End Select
        End If

        ImageWidth = Math.Max(1000, Math.Min(6000, Math.Max(DM.MapHeight * 100, DM.MapWidth * 100)))
        TextureBitMap = TextureMap.DrawTextureImageWithFrame(0, ImageWidth)
    End Function

    Private Sub UpdateDrawTextureProgressbar(ByVal CurrentStep As Integer, ByVal TotalStep As Integer)
        With frmTextureMapGraph
            .lblLoading.Text = "Drawing Texture..."
            ' Maximum is set before Value so that Value never exceeds the range, which ProgressBar
            ' rejects with an exception. DoEvents lets the graph form repaint while drawing
            ' continues.
            .ProgressBar1.Maximum = TotalStep
            .ProgressBar1.Value = CurrentStep
            My.Application.DoEvents()
            ' On the final step, the label and the bar are hidden.
            If CurrentStep = TotalStep Then
                .lblLoading.Visible = False
                .ProgressBar1.Visible = False
            End If
        End With
    End Sub

    Private Sub UpdatePatternProgressbar(ByVal CurrentStep As Integer, ByVal TotalStep As Integer)
        ' The step is parked in the shared field and read later by the marshalled call. If several
        ' updates queue up, each one shows the latest stored value, not its own.
        mCurrentStep = CurrentStep
        Try
            Dim updatehandler As New MethodInvoker(AddressOf UpdateProgressbarOnFormTextureMapGraph)
            ' BeginInvoke posts the update to the form's UI thread without waiting. Any failure to
            ' post, such as the window handle not yet existing, is swallowed, and that progress
            ' tick is dropped.
            Me.BeginInvoke(updatehandler)
        Catch ex As Exception
        End Try
    End Sub


    Public Sub UpdateProgressbarOnFormTextureMapGraph()
        With frmTextureMapGraph
            .lblLoading.Text = "Generating Texture..."
            ' The value must stay within the Maximum that ProgressBar1 already has.
            .ProgressBar1.Value = mCurrentStep
        End With
    End Sub


    Private Sub MDSmoothToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MDSmoothToolStripMenuItem.Click
        ' The density map is rebuilt from the current form state, and it is handed over after the
        ' smoothing form is shown and brought on top.
        DM = BuildDensityMapClass()
        frmMDSmooth.Show()
        frmMDSmooth.TopMost = True
        frmMDSmooth.InitDensityMap(DM)
    End Sub

    Private Sub cboShapeType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboShapeType.SelectedIndexChanged
        ' Comparisons are lower-cased on both sides, so they ignore the case of the combo text.
        Select Case LCase(cboShapeType.Text)
            Case LCase("Sphere")
                txtR.Enabled = True
                txtH.Enabled = True
                ' Texture files supply their own geometry, so both radius and height are locked.
                ' Otherwise the field chosen in cboVar is disabled, since that dimension is the
                ' one that varies.
                If cboDistType.Text = "Texture File" Then
                    txtR.Enabled = False
                    txtH.Enabled = False
                Else
                    If cboVar.Visible = True Then
                        cboVar.Enabled = True
                        Select Case LCase(cboVar.Text)
                            Case LCase("Radius")
                                txtR.Enabled = False
                                txtH.Enabled = True
                            Case LCase("Height")
                                txtR.Enabled = True
                                txtH.Enabled = False
                            Case LCase("Radius=Height")
                                txtR.Enabled = False
                                txtH.Enabled = False
                        End Select
                    End If

                End If

            Case LCase("Thin Disk")
                ' txtUnitX is visible only for FixedPosition, where the radius box is locked for
                ' thin disks.
                If txtUnitX.Visible = True Then
                    txtR.Enabled = False
                Else
                    If cboDistType.Text = "Texture File" Then
                        txtR.Enabled = False
                    Else
                        txtR.Enabled = True
                    End If
                End If
                txtH.Enabled = False
                ' A thin disk is a sphere with height fixed at 0.0001. Setting SelectedIndex here
                ' raises cboVar_SelectedIndexChanged, which can re-adjust txtR and txtH while
                ' cboVar is visible, before cboVar is disabled.
                txtH.Text = "0.0001"
                cboVar.SelectedIndex = 0
                cboVar.Enabled = False
        End Select
    End Sub

    Private Sub cboDistType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDistType.SelectedIndexChanged
        Select Case LCase(cboDistType.Text)
            Case LCase("FixedPosition")
                Label6.Text = "Unit Size:"
                cboDither.Visible = False
                txtUnitX.Visible = True
                txtUnitY.Visible = True
                Label13.Visible = True
                Label14.Visible = True

                Label7.Text = "Variable:"
                cboSmooth.Visible = False
                ' cboVar takes over cboSmooth's position and size, so the two combos share one
                ' slot and only one of them is visible at a time.
                cboVar.Location = cboSmooth.Location
                cboVar.Size = cboSmooth.Size
                cboVar.Visible = True
                txtTextureFileName.Visible = False
                btnBrowse.Visible = False


                ' Thin disks lock cboVar. Other shapes re-apply the radius and height locking for
                ' the current variable.
                Select Case LCase(cboShapeType.Text)
                    Case LCase("Thin Disk")
                        cboVar.Enabled = False
                    Case Else
                        cboVar.Enabled = True
                        Select Case LCase(cboVar.Text)
                            Case LCase("Radius")
                                txtR.Enabled = False
                                txtH.Enabled = True
                            Case LCase("Height")
                                txtH.Enabled = False
                                txtR.Enabled = True
                            Case LCase("Radius=Height")
                                txtH.Enabled = False
                                txtR.Enabled = False
                        End Select
                End Select

            Case LCase("Texture File")
                Label6.Text = "Texture file:"
                Label13.Visible = False
                Label14.Visible = False
                txtUnitX.Visible = False
                txtUnitY.Visible = False
                cboDither.Visible = False
                txtTextureFileName.Visible = True
                btnBrowse.Visible = True

                Label7.Text = "Variable:"
                cboSmooth.Visible = False
                cboVar.Location = cboSmooth.Location
                cboVar.Size = cboSmooth.Size
                cboVar.Visible = True
                Select Case LCase(cboShapeType.Text)
                    Case LCase("Thin Disk")
                        cboVar.Enabled = False
                    Case Else
                        cboVar.Enabled = True
                End Select
                ' In texture-file mode, radius and height are both locked whatever the shape.
                txtH.Enabled = False
                txtR.Enabled = False

            ' Random has no extra options, so both option labels are blanked and their controls
            ' are hidden.
            Case LCase("Random")
                Label6.Text = ""
                Label13.Visible = False
                Label14.Visible = False
                txtUnitX.Visible = False
                txtUnitY.Visible = False
                cboDither.Visible = False
                Label7.Text = ""
                cboVar.Visible = False
                cboSmooth.Visible = False

                txtTextureFileName.Visible = False
                btnBrowse.Visible = False

            Case LCase("staggergrid")
                Label6.Text = "Dithering:"
                Label13.Visible = False
                Label14.Visible = False
                txtUnitX.Visible = False
                txtUnitY.Visible = False
                cboDither.Visible = True
                Label7.Text = ""
                cboVar.Visible = False
                cboSmooth.Visible = False

                txtTextureFileName.Visible = False
                btnBrowse.Visible = False

            ' Any other type shows dithering and smoothing. Label9 tracks whether the height box
            ' is usable for the current shape.
            Case Else
                Label6.Text = "Dithering:"
                Label13.Visible = False
                Label14.Visible = False
                txtUnitX.Visible = False
                txtUnitY.Visible = False
                cboDither.Visible = True
                Label7.Text = "Smoothing:"
                cboVar.Visible = False
                cboSmooth.Visible = True

                txtTextureFileName.Visible = False
                btnBrowse.Visible = False
                Select Case LCase(cboShapeType.Text)
                    Case LCase("Sphere")
                        txtR.Enabled = True
                        txtH.Enabled = True
                        Label9.Enabled = True
                    Case LCase("Thin Disk")
                        txtR.Enabled = True
                        txtH.Enabled = False
                        Label9.Enabled = False
                End Select
        End Select

    End Sub

    Private Sub cboVar_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboVar.SelectedIndexChanged
        ' The guard stops a hidden cboVar, for example one reset by the thin-disk branch, from
        ' changing the radius and height boxes.
        If cboVar.Visible = False Then Exit Sub
        Select Case LCase(cboVar.Text)
            Case LCase("Radius")
                txtR.Enabled = False
                txtH.Enabled = True
            Case LCase("Height")
                txtH.Enabled = False
                txtR.Enabled = True
            Case LCase("Radius=Height")
                txtH.Enabled = False
                txtR.Enabled = False
        End Select
    End Sub

    Private Sub GroupBox3_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox3.Enter

    End Sub

    Private Sub GroupBox3_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox3.Resize
        Dim grid_Left As Integer
        Dim grid_Top As Integer
        Dim grid_Width As Integer
        Dim grid_Height As Integer

        grid_Left = dgvDensityMap.Left
        ' The grid keeps its left offset as a matching right margin, and half its top offset as a
        ' bottom margin. For example, a 500 by 300 box with the grid at left 10 and top 20 gives a
        ' 480 by 270 grid. Math.Max stops the size from going negative when the box is small.
        grid_Width = Math.Max(0, GroupBox3.Width - grid_Left * 2)
        grid_Top = dgvDensityMap.Top

        grid_Height = Math.Max(0, GroupBox3.Height - grid_Top * 1.5)

        dgvDensityMap.Width = grid_Width
        dgvDensityMap.Height = grid_Height
    End Sub

    Private Sub txtSizeX_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSizeX.TextChanged
        Try
            Dim tempSizeX As Double = CDbl(txtSizeX.Text)
            ' A zero size leaves the bounds unchanged. Non-numeric text makes CDbl throw, and the
            ' empty Catch leaves the bounds as they were.
            If tempSizeX = 0 Then Exit Sub
            ' Origin 0 centres the X range, so a size of 10 gives -5 to 5. Origins 1 and 3 start
            ' at 0, giving 0 to 10. Origins 2 and 4 end at 0, giving -10 to 0.
            If rbOrigin0.Checked Then
                Ctrl2DCS1.XLeft = -tempSizeX / 2
                Ctrl2DCS1.XRight = tempSizeX / 2
            ElseIf rbOrigin1.Checked Or rbOrigin3.Checked Then
                Ctrl2DCS1.XLeft = 0
                Ctrl2DCS1.XRight = tempSizeX
            ElseIf rbOrigin2.Checked Or rbOrigin4.Checked Then
                Ctrl2DCS1.XLeft = -tempSizeX
                Ctrl2DCS1.XRight = 0
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub txtSizeY_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSizeY.TextChanged
        Try
            Dim tempSizeY As Double = CDbl(txtSizeY.Text)
            If tempSizeY = 0 Then Exit Sub
            ' Origin 0 centres the Y range. Origins 1 and 2 hang downward from 0, and origins 3
            ' and 4 rise from 0, so origins 1 to 4 put the origin at the upper-left, upper-right,
            ' lower-left and lower-right corners.
            If rbOrigin0.Checked Then
                Ctrl2DCS1.YUp = tempSizeY / 2
                Ctrl2DCS1.YDown = -tempSizeY / 2
            ElseIf rbOrigin1.Checked Or rbOrigin2.Checked Then
                Ctrl2DCS1.YUp = 0
                Ctrl2DCS1.YDown = -tempSizeY
            ElseIf rbOrigin3.Checked Or rbOrigin4.Checked Then
                Ctrl2DCS1.YUp = tempSizeY
                Ctrl2DCS1.YDown = 0
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Ctrl2DCS1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Ctrl2DCS1.Load

    End Sub

    Private Sub Ctrl2DCS1_OriginPoingMoved() Handles Ctrl2DCS1.OriginPoingMoved
        Dim strOrigin As String
        Try
            ' Each coordinate is shown with three decimals, for example ( 1.250, -0.500).
            strOrigin = "( " & Format(Ctrl2DCS1.Origin.X, "0.000") & ", " & Format(Ctrl2DCS1.Origin.Y, "0.000") & ")"
            txtOrigin.Text = strOrigin
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Ctrl2DCS1_UpVectorMoved() Handles Ctrl2DCS1.UpVectorMoved
        Try
            ' The control's up-vector angle is mirrored into the tilt box with three decimals.
            txtTiltAng.Text = Format(Ctrl2DCS1.UpAngle, "0.000")

        Catch ex As Exception

        End Try

    End Sub

    Private Sub btnGenDenbyEq_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGenDenbyEq.Click
        Dim tempDen As Double
        ' Cell centres are laid out from the coordinate system's upper-left corner, XLeft and YUp.
        Dim tempOX As Double = Ctrl2DCS1.XLeft
        Dim tempOY As Double = Ctrl2DCS1.YUp
        Dim XArray As Double()
        Dim YArray As Double()

        dencellwidth = dgvDensityMap.GetCellDrawnWidth
        dencellheight = dgvDensityMap.GetCellDrawnHeight

        ReDim XArray(dgvDensityMap.ColumnCount - 1)
        ReDim YArray(dgvDensityMap.RowCount - 1)


        Try

            ' Each centre lies half the current cell's width past the previous centre plus half
            ' the previous cell's width. For example, with XLeft -5 and widths 2 and 3, the
            ' centres are -4 and -1.5. Y centres step downward from YUp in the same way.
            XArray(0) = tempOX + 0.5 * dencellwidth(0)

            For i = 1 To dgvDensityMap.ColumnCount - 1
                XArray(i) = XArray(i - 1) + (0.5 * dencellwidth(i - 1) + 0.5 * dencellwidth(i))
            Next

            YArray(0) = tempOY - 0.5 * dencellheight(0)

            For j = 1 To dgvDensityMap.RowCount - 1
                YArray(j) = YArray(j - 1) - (0.5 * dencellheight(j - 1) + 0.5 * dencellheight(j))
            Next

            Dim tempPoint0 As MathTool.struPoint
            Dim tempPoint As MathTool.struPoint
            ' The loops run to txtCellX and txtCellY rather than the grid counts, so those values
            ' must not exceed the grid's columns and rows. An index past the arrays ends the
            ' method silently through the outer Catch.
            For i = 0 To CInt(txtCellX.Text) - 1
                For j = 0 To CInt(txtCellY.Text) - 1
                    tempPoint0 = New MathTool.struPoint(XArray(i), YArray(j))
                    ' Each centre is passed through the control's XYtoNewXY transform before the
                    ' equation is evaluated at the transformed point.
                    tempPoint = Ctrl2DCS1.XYtoNewXY(tempPoint0)
                    tempDen = CalculateParametrizedDensity(tempPoint.X, tempPoint.Y)
                    dgvDensityMap.Expression(i, j) = tempDen
                Next
            Next


            If D3DMap.Visible Then
                With D3DMap
                    ' The colour bar spans 0 to 110 percent of the grid's largest value.
                    .SetColorBar(D3DGraphChart.D3DGraphicChart.ColorModes.ColorBar_Abs, 16, 0, dgvDensityMap.MaxValue * 1.1)
                    Dim tempData(dgvDensityMap.ColumnCount - 1, dgvDensityMap.RowCount - 1) As Double
                    ' For the 3D plot, positions are recentred on zero and scaled so that the
                    ' longer side spans 10 units. For example, a 20 by 10 map gives MapScale 0.5,
                    ' so X runs from -5 to 5.
                    tempOX = -0.5 * CDbl(txtSizeX.Text)
                    tempOY = -0.5 * CDbl(txtSizeY.Text)
                    Dim MapScale As Double = 10 / Math.Max(CDbl(txtSizeX.Text), CDbl(txtSizeY.Text))
                    XArray(0) = (tempOX + 0.5 * dencellwidth(0)) * MapScale
                    For i = 1 To dgvDensityMap.ColumnCount - 1
                        XArray(i) = XArray(i - 1) + (0.5 * dencellwidth(i - 1) + 0.5 * dencellwidth(i)) * MapScale
                    Next

                    ' Y centres are built from the bottom row upward, reading cell heights in
                    ' reverse. The data rows are flipped to match, so grid row 0 is plotted at the
                    ' top. Plotted heights are the densities times 5.
                    YArray(0) = (tempOY + 0.5 * dencellheight(dgvDensityMap.RowCount - 1)) * MapScale

                    For j = 1 To dgvDensityMap.RowCount - 1
                        YArray(j) = YArray(j - 1) + (0.5 * dencellheight(dgvDensityMap.RowCount - j) + 0.5 * dencellheight(dgvDensityMap.RowCount - 1 - j)) * MapScale
                    Next
                    For i = 0 To dgvDensityMap.ColumnCount - 1
                        For j = 0 To dgvDensityMap.RowCount - 1
                            tempData(i, dgvDensityMap.RowCount - 1 - j) = dgvDensityMap.Expression(i, j) * 5
                        Next
                    Next
                    .SetData(XArray, YArray, tempData)
                    .PlotType = D3DGraphChart.D3DGraphicChart.PlotTypes.Cartesian
                    .ShowIndicator = True
                    Try
                        ' A drawing failure is swallowed on its own, so the density grid keeps the
                        ' values already written.
                        .Draw3DMap()
                    Catch ex1 As Exception

                    End Try
                End With
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Function CalculateParametrizedDensity(ByVal Xvalue As Double, ByVal YValue As Double) As Double
        Try
            ' A new parser is created for each point. Assigning x and y first makes them available
            ' as variables to the equation.
            Dim myParserObj As New clsParser.clsParser
            Dim k As Double
            Dim tempDen As String

            k = myParserObj.Evaluate("x=" & Xvalue)
            k = myParserObj.Evaluate("y=" & YValue)

            ' Upper-case X and Y in the equation are lowered, so either case can refer to the
            ' point coordinates.
            tempDen = Replace(txtDenEq.Text, "X", "x")
            tempDen = Replace(tempDen, "Y", "y")
            k = myParserObj.Evaluate(tempDen)
            ' If the parser throws, the function returns the Double default of 0.
            CalculateParametrizedDensity = k
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Each sets the bounds for its origin through UpdateCSLeftUpperCornerValue, whose Catch
    ''' absorbs non-numeric size text as in the size boxes; bounds assigned before the bad value
    ''' are kept.
    ''' </summary>
    Private Sub rbOrigin1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbOrigin1.CheckedChanged
        ' CheckedChanged fires both for the button being cleared and for the one being set. The
        ' Checked test lets only the newly selected origin trigger the update.
        If rbOrigin1.Checked Then
            UpdateCSLeftUpperCornerValue()
        End If
    End Sub

    Private Sub rbOrigin2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbOrigin2.CheckedChanged
        If rbOrigin2.Checked Then
            UpdateCSLeftUpperCornerValue()
        End If
    End Sub

    Private Sub rbOrigin3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbOrigin3.CheckedChanged
        If rbOrigin3.Checked Then
            UpdateCSLeftUpperCornerValue()
        End If
    End Sub

    Private Sub rbOrigin4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbOrigin4.CheckedChanged
        If rbOrigin4.Checked Then
            UpdateCSLeftUpperCornerValue()
        End If
    End Sub

    Private Sub rbOrigin0_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbOrigin0.CheckedChanged
        If rbOrigin0.Checked Then
            UpdateCSLeftUpperCornerValue()
        End If
    End Sub

End Class
