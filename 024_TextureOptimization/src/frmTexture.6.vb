' Builds a clsDensityMap from the form's settings and keeps a 2D coordinate-system control in step
' with the origin and tilt angle the user types. BuildDensityMapClass turns text boxes, combo
' boxes, check boxes and a radio-button group into map size, shape, distribution and origin. It
' returns Nothing as soon as a number fails to convert or the distribution name is unknown. The
' origin and tilt handlers share one parse path: text is tidied by RemoveRedundantSpace, split
' into x and y, and the angle becomes an up vector in UpdateCtrl2DCSByValue.
' MTProgressUpdateInvoke stages progress values in form fields and routes the update onto the UI
' thread.
Imports MathTool
Imports TextureGeneratorLib
Imports TextureGeneratorLib.clsDensityMap
Imports TextureGeneratorLib.clsShapeInfo

Partial Public Class frmTexture
    Inherits System.Windows.Forms.Form

    Public Function BuildDensityMapClass() As clsDensityMap

        Dim ctrl As Control
        Dim rb As RadioButton
        Dim dist As String
        Dim shape As String
        Dim vstr As String

        ' ReadDensityMap runs before DM is created, so the denvalue, dencellwidth and
        ' dencellheight values passed to DM further down are read after it.
        ReadDensityMap()
        ' DM is a form field assigned here, so an early Return Nothing below still leaves this
        ' partly filled object in DM.
        DM = New clsDensityMap

        Dim dval As Double = 0
        Try
            ' Assigning Text to a Double uses VB's implicit String-to-Double conversion, which
            ' throws on non-numeric text; the Catch turns that into a Nothing result for the
            ' caller.
            dval = txtSizeX.Text
        Catch
            Return Nothing
        End Try
        DM.MapWidth = dval

        Try
            dval = txtSizeY.Text
        Catch
            Return Nothing
        End Try
        DM.MapHeight = dval

        Try
            dval = txtR.Text
        Catch
            Return Nothing
        End Try
        DM.ShapeInfo.Radius = dval

        Try
            dval = txtH.Text
        Catch
            Return Nothing
        End Try
        DM.ShapeInfo.Height = dval

        ' LCase makes the match case-insensitive. The "rectangular" entry maps to
        ' Grid.
        dist = LCase(cboDistType.Text)
        Select Case dist
            Case "rectangular"
                DM.DistributionType = DistributionTypes.Grid
            Case "hexagonal"
                DM.DistributionType = DistributionTypes.Hexagon
            Case "random"
                DM.DistributionType = DistributionTypes.Random
            Case "staggergrid"
                DM.DistributionType = DistributionTypes.StaggerGrid
            Case "fixedposition"
                DM.DistributionType = DistributionTypes.FixedPosition
                ' Bad unit text returns Nothing, as the other numeric boxes do.
                Try
                    DM.FP_UnitX = CDbl(txtUnitX.Text)
                    DM.FP_UnitY = CDbl(txtUnitY.Text)
                Catch
                    Return Nothing
                End Try
                ' FP_VarID is 0 for radius, 1 for height and 2 for radius=height; any other text
                ' leaves FP_VarID unchanged.
                vstr = LCase(cboVar.Text)
                Select Case vstr
                    Case "radius"
                        DM.FP_VarID = 0
                    Case "height"
                        DM.FP_VarID = 1
                    Case "radius=height"
                        DM.FP_VarID = 2
                End Select
            Case "texture file"
                DM.DistributionType = DistributionTypes.TextureFile
                vstr = LCase(cboVar.Text)
                Select Case vstr
                    Case "radius"
                        DM.FP_VarID = 0
                    Case "height"
                        DM.FP_VarID = 1
                    Case "radius=height"
                        DM.FP_VarID = 2
                End Select
            Case Else
                MsgBox("Unrecognized Patterning Type!")
                Return Nothing
        End Select

        ' Only "sphere" and "thin disk" are matched, and "thin disk" selects ThinCone; any other
        ' shape text leaves ShapeType as the constructor set it.
        shape = LCase(cboShapeType.Text)
        Select Case shape
            Case "sphere"
                DM.ShapeInfo.ShapeType = clsShapeInfo.ShapeTypes.Sphere
            Case "thin disk"
                DM.ShapeInfo.ShapeType = clsShapeInfo.ShapeTypes.ThinCone
        End Select

        DM.SetDensityMap(denvalue)
        DM.CellWidth = dencellwidth
        DM.CellHeight = dencellheight

        ' A checked box flips the axis, so Y runs upward and X runs leftward.
        If chkYReverse.Checked Then
            DM.YAxisOrientation = clsDensityMap.Ydirection.Upward
        Else
            DM.YAxisOrientation = clsDensityMap.Ydirection.Downward
        End If

        If chkXReverse.Checked Then
            DM.XAxisOrientation = clsDensityMap.Xdirection.Leftward
        Else
            DM.XAxisOrientation = clsDensityMap.Xdirection.Rightward
        End If

        ' Only the first checked radio button is used, because of Exit For; if none is checked the
        ' origin keeps its constructor value.
        For Each ctrl In GroupBox5.Controls
            If TypeOf ctrl Is RadioButton Then
                rb = ctrl
                If rb.Checked Then
                    ' Mid with a start of Name.Length returns the last character, so a button
                    ' named like "RadioButton3" selects case 3.
                    Select Case CInt(Mid(rb.Name, rb.Name.Length))
                        Case 0
                            ' Each case offsets the origin by the map size; for a 10 by 4 map,
                            ' case 0 centres it at (-5, -2), case 2 gives (-10, 0) and case 4
                            ' gives (-10, -4).
                            DM.OriginX = -DM.MapWidth / 2
                            DM.OriginY = -DM.MapHeight / 2
                        Case 1
                            DM.OriginX = 0
                            DM.OriginY = 0
                        Case 2
                            DM.OriginX = -DM.MapWidth
                            DM.OriginY = 0
                        Case 3
                            DM.OriginX = 0
                            DM.OriginY = -DM.MapHeight
                        Case 4
                            DM.OriginX = -DM.MapWidth
                            DM.OriginY = -DM.MapHeight
                    End Select
                    Exit For
                End If
            End If
        Next

        DM.Name = "D1"
        Return DM

    End Function

    Private Sub UpdateCtrl2DCSByValue(ByVal CenterPos As struPoint, ByVal UpVect As struPoint)
        ' Sets both origin and up vector before Refresh so the control redraws once with the new
        ' frame.
        Ctrl2DCS1.Origin = CenterPos
        Ctrl2DCS1.UpVector = UpVect
        Ctrl2DCS1.Refresh()
    End Sub

    ''' <summary>
    ''' Turns a tilt angle in degrees into an up vector whose y part is 1 or -1 and whose x part is
    ''' a tangent. For example, 45 gives (-1, 1) and -45 gives (1, 1). The vector is not normalized.
    ''' An angle beyond plus or minus 180 matches no branch and leaves UpVect at its
    ''' default value.
    ''' </summary>
    Private Sub UpdateCtrl2DCSByValue(ByVal CenterPos As struPoint, ByVal Deg As Double)
        Dim UpVect As struPoint
        If Deg = 0 Then
            UpVect = New struPoint(0, 1)
        ElseIf Deg = -90 Then
            UpVect = New struPoint(1, 0)
        ElseIf Deg = 180 Or Deg = -180 Then
            UpVect = New struPoint(0, -1)
        ElseIf Deg = 90 Then
            UpVect = New struPoint(-1, 0)
        ElseIf Deg < 0 And Deg > -90 Then
            UpVect = New struPoint(Math.Tan(-1 * Deg / 180 * Math.PI), 1)
        ElseIf Deg < -90 And Deg > -180 Then
            ' In the lower half the y part is -1 and the tangent uses the angle's distance from
            ' 180; for example, -135 gives (tan 45°, -1), which is (1, -1).
            UpVect = New struPoint(Math.Tan((180 + Deg) / 180 * Math.PI), -1)
        ElseIf Deg > 0 And Deg < 90 Then
            UpVect = New struPoint(-1 * Math.Tan(Deg / 180 * Math.PI), 1)
        ElseIf Deg > 90 And Deg < 180 Then
            ' For example, 135 gives (-tan 45°, -1), which is (-1, -1).
            UpVect = New struPoint(-1 * Math.Tan((180 - Deg) / 180 * Math.PI), -1)
        End If
        UpdateCtrl2DCSByValue(CenterPos, UpVect)
    End Sub

    Private Sub txtOrigin_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOrigin.TextChanged
        Dim CtrPos As struPoint
        Dim dx As Double
        Dim dy As Double
        Dim OriginStr As String
        Try
            ' For input "( 3,  4 )" spaces collapse to "( 3, 4 )", the parentheses go, and
            ' splitting on the comma gives " 3" and " 4 ".
            OriginStr = RemoveRedundantSpace(txtOrigin.Text, True, True).Replace("(", "").Replace(")", "")
            dx = OriginStr.Split(",")(0)
            dy = OriginStr.Split(",")(1)
            CtrPos = New struPoint(dx, dy)
            ' The tilt box is read here too, so a change to either box redraws with both current
            ' values.
            UpdateCtrl2DCSByValue(CtrPos, CDbl(txtTiltAng.Text))
        Catch ex As Exception

        End Try


    End Sub

    Private Function RemoveRedundantSpace(ByVal OriginString As String, Optional ByVal RemoveTab As Boolean = False, Optional ByVal RemoveFrontSpace As Boolean = False) As String
        Dim TrueString As String = ""
        Dim CurrentChar As String
        Dim ContinouSpace As Boolean = False

        ' Nothing gives an empty string, so callers can chain Replace and Split without a null
        ' check.
        If OriginString Is Nothing Then Return ""
        If RemoveTab Then OriginString = OriginString.Replace(vbTab, " ")

        ' Mid is 1-based, so the loop runs from 1 to Length; for example, "  a   b " becomes "a b
        ' ".
        For iChar As Integer = 1 To OriginString.Length
            CurrentChar = Mid(OriginString, iChar, 1)
            If CurrentChar <> " " Then
                ContinouSpace = False
                TrueString &= CurrentChar
            Else
                If ContinouSpace = False Then
                    ContinouSpace = True
                    ' A space at position 1 is never copied, and because ContinouSpace is then
                    ' True, the rest of a leading run is skipped too.
                    If iChar <> 1 Then
                        TrueString &= CurrentChar
                    End If
                End If
            End If
        Next

        If RemoveFrontSpace And (Mid(TrueString, 1, 1) = " ") Then
            Dim NewString As String = ""
            For iChar As Integer = 2 To TrueString.Length
                NewString &= Mid(TrueString, iChar, 1)
            Next
            TrueString = NewString
        End If

        Return TrueString
    End Function

    Private Sub txtTiltAng_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTiltAng.TextChanged
        Dim CtrPos As struPoint
        Dim dx As Double
        Dim dy As Double
        Dim OriginStr As String

        Try
            ' Same parse as txtOrigin_TextChanged, so typing an angle redraws using the origin
            ' text as it currently stands.
            OriginStr = RemoveRedundantSpace(txtOrigin.Text, True, True).Replace("(", "").Replace(")", "")
            dx = OriginStr.Split(",")(0)
            dy = OriginStr.Split(",")(1)
            CtrPos = New struPoint(dx, dy)
            UpdateCtrl2DCSByValue(CtrPos, CDbl(txtTiltAng.Text))
        Catch ex As Exception

        End Try

    End Sub

    Private Sub cboAlgoType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboAlgoType.SelectedIndexChanged

        Dim sAlgoType As String = cboAlgoType.SelectedItem.ToString
        ' The match is exact and case-sensitive, unlike the LCase matches in BuildDensityMapClass;
        ' any other item leaves the three controls as they were.
        If sAlgoType = "Cell Partitioned" Then
            btnLoadVar.Enabled = False
            txtVarDenEq.Enabled = False
            dgvVar.Enabled = False
        ElseIf sAlgoType = "Downhill Simplex" Then
            btnLoadVar.Enabled = True
            txtVarDenEq.Enabled = True
            dgvVar.Enabled = True
        End If

    End Sub

    Private Sub txtTextureFileName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTextureFileName.TextChanged

    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        OpenFileDialog1.Filter = "Texture file (*.*)|*.*"
        OpenFileDialog1.Multiselect = False
        ' Cancel leaves txtTextureFileName unchanged.
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
        txtTextureFileName.Text = OpenFileDialog1.FileName
    End Sub

    Private Sub MTProgressUpdateInvoke(ByVal msg As String, ByVal type As String, _
                                           ByVal value1 As Integer, ByVal value2 As Integer)
        Dim t As Threading.Thread
        Dim d As MethodInvoker

        t = Threading.Thread.CurrentThread

        d = New MethodInvoker(AddressOf MTUpdateProgressBar)
        ' MethodInvoker takes no arguments, so the values are staged in form fields before the
        ' update runs.
        mMsg = msg
        mType = type
        mValue1 = value1
        mValue2 = value2

        ' From a worker thread, BeginInvoke queues the update on the UI thread without waiting and
        ' DoEvents then runs; on the UI thread the update runs at once.
        If InvokeRequired Then
            Dim ar As IAsyncResult

            ar = BeginInvoke(d)
            My.Application.DoEvents()

        Else
            MTUpdateProgressBar()
        End If

    End Sub

End Class
