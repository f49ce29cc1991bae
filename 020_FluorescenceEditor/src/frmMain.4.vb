' Part of the main form that turns a surface-source data file into a normalized spectrum, applies
' a user equation to the excitation curve, keeps the reference checkboxes in step with the
' background flags of each chart, lays out the tab pages on resize and passes color rendering
' index results back to the UI thread. LoadSourceFile reads the file in three stages: it validates
' the header, collects the rows of the first data block, then integrates each wavelength's angular
' grid through IgrtRadIntensity. RemoveRedundantSpace cleans each line before it is split.
' FormatChk records whether the current culture parses "12.34" as a plain decimal.
Imports System.IO
Imports MathTool.GeneralTool
Imports ControL_GraphChart2D.Chart2D

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Fluorescence property"
  ''' <summary>
  ''' Names the four plot charts; ModifyYvalueByEq uses it to decide which chart's values the user
  ''' equation may change.
  ''' </summary>
  Private Enum PlotItems
    wbEx
    wbA
    wbEm
    wbS
  End Enum
#End Region

#Region "Chart 2d class"
#End Region

#Region "Fluorescence source part "
  ''' <summary>
  ''' Returns False unless the file has the expected header, spectral type 3 and angular type 4. On
  ''' success it fills wavelength with each distinct wavelength and intensity with the matching
  ''' angular integral, scaled so the largest becomes 1.
  ''' </summary>
  Private Function LoadSourceFile(ByVal fName As String, ByRef wavelength() As Double, ByRef intensity() As Double) As Boolean
    Dim reader As StreamReader
    Dim i, j, k As Integer
    Dim PhiIndex, ThetaIndex As Integer
    If (My.Computer.FileSystem.FileExists(fName) = False) Then
      Return False
    End If

    reader = New StreamReader(fName)
    Dim lineStr As String
    Dim strArray() As String = Nothing
    Dim SpectralType As Integer = -1
    Dim AngularType As Integer = -1

    lineStr = reader.ReadLine
    ' The header must be on the very first line; the match ignores letter case.
    If InStr(LCase(lineStr), "sollator surface source property data") > 0 Then
      Do Until reader.EndOfStream = True
        lineStr = reader.ReadLine
        If InStr(LCase(lineStr), "spectral type") > 0 Then
          strArray = Split(RemoveRedundantSpace(lineStr), " ")
          ' The type value is the last space-separated token, so "Spectral Type 3" gives 3.
          SpectralType = CInt(strArray(UBound(strArray)))
          Exit Do
        End If
      Loop
      If SpectralType <> 3 Then
        reader.Close()
        Return False
      End If
      Do Until reader.EndOfStream
        lineStr = reader.ReadLine
        If InStr(LCase(lineStr), "angular type") > 0 Then
          strArray = Split(RemoveRedundantSpace(lineStr), " ")
          AngularType = CInt(strArray(UBound(strArray)))
          Exit Do
        End If
      Loop
      If AngularType <> 4 Then
        reader.Close()
        Return False
      End If
      ' Skips forward to the first line that splits into exactly five tab fields; only the lines
      ' after it are parsed as data.
      Do Until reader.EndOfStream
        lineStr = reader.ReadLine
        strArray = Split(RemoveRedundantSpace(lineStr), vbTab)
        If strArray.Length = 5 Then
          Exit Do
        End If
      Loop
      If reader.EndOfStream Then
        reader.Close()
        Return False
      End If

      Dim WLColoumn As Integer
      Dim StrIn() As String
      Dim OldFirstColumn As Single = -1
      Dim OldWL As Single = -1

      ' Reads only the first block, meaning the rows whose column 0 matches that of the first data
      ' row. The block ends at a short row, at a change in column 0, or at the end of the file.
      lineStr = reader.ReadLine
      strArray = Split(RemoveRedundantSpace(lineStr), vbTab)
      If strArray.Length < 5 Then
        reader.Close()
        Return False
      End If
      ReDim StrIn(0)
      OldFirstColumn = _CSng(strArray(0))
      StrIn(0) = lineStr
      Do Until reader.EndOfStream
        lineStr = reader.ReadLine
        lineStr = RemoveRedundantSpace(lineStr)
        strArray = Split(lineStr, vbTab)
        If strArray.Length < 5 Then
          Exit Do
        End If
        If CSng(strArray(0)) <> OldFirstColumn Then
          Exit Do
        End If

        ReDim Preserve StrIn((UBound(StrIn) + 1))
        StrIn(UBound(StrIn)) = lineStr
      Loop
      reader.Close()

      Dim numWL As Integer = 0
      Dim CurrentWLCount As Integer = 0
      Dim ThetaArray() As Double = Nothing
      Dim CurrentThetaCount As Integer = 0
      Dim PhiArray() As Double = Nothing
      Dim ValueArray(,) As Double = Nothing
      Dim OldTheta As Single = -1
      Dim OldPhi As Single = -1


      ' First pass builds the grids. Column 1 is the wavelength, column 2 goes to PhiArray and
      ' column 3 to ThetaArray, both in radians. Each new wavelength resets the counters, so the
      ' grids that survive are those of the last wavelength, and every wavelength is assumed to
      ' use the same grid.
      For i = 0 To UBound(StrIn)
        strArray = Split(StrIn(i), vbTab)
        If (OldWL <> _CSng(strArray(1))) Then
          numWL += 1
          OldWL = _CSng(strArray(1))
          ReDim Preserve wavelength(numWL - 1)
          ReDim Preserve intensity(numWL - 1)
          wavelength(UBound(wavelength)) = _CDbl(strArray(1))
          CurrentWLCount = 0
          CurrentThetaCount = 0
          OldTheta = -1
          OldPhi = -1
        End If
        If OldTheta <> _CSng(strArray(2)) Then
          CurrentWLCount += 1
          CurrentThetaCount = 0
          OldPhi = -1
          ReDim Preserve PhiArray(CurrentWLCount - 1)
          PhiArray(UBound(PhiArray)) = _CDbl(strArray(2)) * Math.PI / 180
          OldTheta = _CSng(strArray(2))
        End If
        If OldPhi <> _CSng(strArray(3)) Then
          CurrentThetaCount += 1
          ReDim Preserve ThetaArray(CurrentThetaCount - 1)
          ThetaArray(UBound(ThetaArray)) = _CDbl(strArray(3)) * Math.PI / 180
          OldPhi = _CSng(strArray(3))
        End If
      Next i
      ' The rows of ValueArray follow the column 2 values and its columns follow the column 3
      ' values; for example, 19 and 37 distinct values give a 19 by 37 array.
      ReDim ValueArray(CurrentWLCount - 1, CurrentThetaCount - 1)


      OldWL = -1
      Dim LineStr2() As String = Nothing
      Dim strArray2() As String = Nothing
      Dim DataRange As Double = -1.0E+20
      ' Second pass groups consecutive rows by wavelength in LineStr2. When the wavelength
      ' changes, the finished group fills ValueArray and is integrated into the matching intensity
      ' slot.
      For i = 0 To UBound(StrIn)
        strArray2 = Split(StrIn(i), vbTab)
        If (_CSng(strArray2(1)) <> OldWL) Then
          If LineStr2 IsNot Nothing Then
            For k = 0 To wavelength.Length - 1
              ' OldWL is a Single, so the stored Double wavelength is rounded to a Single before
              ' the 1e-5 comparison.
              If (Math.Abs(OldWL - CSng(wavelength(k))) < 0.00001) Then
                WLColoumn = k
                Exit For
              End If
            Next k
            For j = 0 To UBound(LineStr2)
              strArray = Split(LineStr2(j), vbTab)
              For k = 0 To PhiArray.Length - 1
                ' Grid values are matched back in degrees with a 1e-5 tolerance, so the file's
                ' text values must map back to the same stored grid points.
                If Math.Abs(_CDbl(strArray(2)) - PhiArray(k) * 180 / Math.PI) < 0.00001 Then
                  PhiIndex = k
                  Exit For
                End If
              Next

              For k = 0 To ThetaArray.Length - 1
                If Math.Abs(_CDbl(strArray(3)) - ThetaArray(k) * 180 / Math.PI) < 0.00001 Then
                  ThetaIndex = k
                  Exit For
                End If
              Next
              ValueArray(PhiIndex, ThetaIndex) = _CDbl(strArray(4))
            Next
            intensity(WLColoumn) = IgrtRadIntensity(PhiArray, ThetaArray, ValueArray)
            DataRange = Math.Max(DataRange, (intensity(WLColoumn)))
          End If
          OldWL = _CSng(strArray2(1))
          ReDim LineStr2(0)
          LineStr2(0) = StrIn(i)
        Else
          ReDim Preserve LineStr2(UBound(LineStr2) + 1)
          LineStr2(UBound(LineStr2)) = StrIn(i)
        End If

        ' The last group has no following wavelength change to trigger it, so it is processed here
        ' once the final row has been added.
        If i = UBound(StrIn) Then
          For k = 0 To wavelength.Length - 1
            If (Math.Abs(OldWL - CSng(wavelength(k))) < 0.00001) Then
              WLColoumn = k
              Exit For
            End If
          Next k
          For j = 0 To UBound(LineStr2)
            strArray = Split(LineStr2(j), vbTab)
            For k = 0 To PhiArray.Length - 1
              If Math.Abs(_CDbl(strArray(2)) - PhiArray(k) * 180 / Math.PI) < 0.00001 Then
                PhiIndex = k
                Exit For
              End If
            Next

            For k = 0 To ThetaArray.Length - 1
              If Math.Abs(_CDbl(strArray(3)) - ThetaArray(k) * 180 / Math.PI) < 0.00001 Then
                ThetaIndex = k
                Exit For
              End If
            Next
            ValueArray(PhiIndex, ThetaIndex) = _CDbl(strArray(4))
          Next
          intensity(WLColoumn) = IgrtRadIntensity(PhiArray, ThetaArray, ValueArray)
          DataRange = Math.Max(DataRange, (intensity(WLColoumn)))
        End If
      Next i
      ' Divides by the largest integral so the peak wavelength becomes 1; for example, integrals
      ' 2, 4 and 1 become 0.5, 1 and 0.25.
      For i = 0 To UBound(intensity)
        intensity(i) = intensity(i) / DataRange
      Next i
      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Collapses each run of spaces to a single space and drops a leading run; tabs are left
  ''' untouched so tab splitting still works. For example, "  a   b " becomes "a b ", and Nothing
  ''' becomes "".
  ''' </summary>
  Private Function RemoveRedundantSpace(ByVal OriginString As String) As String
    Dim i As Integer
    Dim temp As String
    Dim NewString As String = ""
    Dim PrivousSpace As Boolean = False
    If (OriginString Is Nothing) Then
      Return ""
    End If

    For i = 1 To OriginString.Length
      temp = Mid$(OriginString, i, 1)
      If temp <> " " Then
        PrivousSpace = False
        NewString = NewString & temp
      Else
        If PrivousSpace = False Then
          PrivousSpace = True
          If (i <> 1) Then
            NewString = NewString & temp
          End If
        End If
      End If
    Next
    RemoveRedundantSpace = NewString
  End Function

  ''' <summary>
  ''' Applies the 2D trapezoidal rule to Val_Array times sin(x), first along y for each x and then
  ''' along x, which is the solid-angle integral when x is the polar angle. The steps assume even
  ''' spacing, and each axis needs at least two samples because each step divides by the count minus
  ''' one.
  ''' </summary>
  Private Function IgrtRadIntensity(ByVal x() As Double, ByVal y() As Double, ByVal Val_Array(,) As Double) As Double
    ' x :the theta value
    ' y: the phi value
    ' Val_Array: the P(omega)
    ' ComputeRadIntensity : total integration of the intensity of the S spectrum

    Dim Xstep As Double, Ystep As Double
    Dim ComputeRadIntensity As Double
    Dim k As Integer, i As Integer, m As Integer
    Dim tempY As Double = 0.0, Result() As Double, I_temp As Double  ' integration for each y-dir
    ComputeRadIntensity = 0
    ReDim Result(UBound(x))
    I_temp = 0
    k = UBound(x)
    i = UBound(y)
    Xstep = (x(UBound(x)) - x(0)) / k
    Ystep = (y(UBound(y)) - y(0)) / i
    For m = 0 To UBound(x)
      Dim sintheta As Double = Math.Sin(x(m))
      For n = 1 To i - 1
        tempY = tempY + Val_Array(m, n) * sintheta
      Next n
      ' Inner trapezoid for row m. Example: y = 0 and 2π with values 1 and sin x = 1 gives
      ' 0.5·2π·(1+1) = 2π.
      Result(m) = 0.5 * Ystep * (Val_Array(m, 0) * sintheta + Val_Array(m, UBound(y)) * sintheta + 2 * tempY)
      tempY = 0
    Next m

    For m = 1 To k - 1
      I_temp = I_temp + Result(m)
    Next m
    ' Outer trapezoid over the row results. Example: x = 0 and π/2 with rows 0 and 2π gives
    ' 0.5·(π/2)·(0+2π) = π²/2.
    ComputeRadIntensity = 0.5 * Xstep * (Result(0) + Result(UBound(x)) + 2 * I_temp)
    Return ComputeRadIntensity
  End Function

  ''' <summary>
  ''' Clearing a chart drops its pasted-background flag, and both reference checkboxes follow the
  ''' flag of the chart cleared last.
  ''' </summary>
  Private Sub wbEm_ClearAll() Handles wbEm.ClearAll
    PastedBgOrNotwbEm = False
    cbSetRef1.Enabled = PastedBgOrNotwbEm
    cbSetRef2.Enabled = PastedBgOrNotwbEm
  End Sub

  Private Sub wbEx_ClearAll() Handles wbEx.ClearAll
    PastedBgOrNotwbEx = False
    cbSetRef1.Enabled = PastedBgOrNotwbEx
    cbSetRef2.Enabled = PastedBgOrNotwbEx
  End Sub

  Private Sub wbS_ClearAll() Handles wbS.ClearAll
    PastedBgOrNotwbS = False
    cbSetRef1.Enabled = PastedBgOrNotwbS
    cbSetRef2.Enabled = PastedBgOrNotwbS
  End Sub

#End Region

#Region "Excitation Source Spectrum Settings"

  ''' <summary>
  ''' Only excitation-type items are changed. The Em and S items return at once.
  ''' </summary>
  Private Sub ModifyYvalueByEq(ByRef y() As Double, ByVal ItemID As PlotItems)
    If ItemID = PlotItems.wbEm Then
      Return
    End If
    If ItemID = PlotItems.wbS Then
      Return
    End If

    If chkUserDefinedEx.Checked Then
      Dim parse As New clsParser.clsParser()
      For j As Integer = 0 To UBound(y)
        ' The first Evaluate stores the current value as y inside the parser. The second then
        ' evaluates the user's equation with that y and writes the result back in place.
        parse.Evaluate("y=" & y(j))
        y(j) = CDbl(parse.Evaluate(txtExEq.Text))
      Next j
    End If
  End Sub

#End Region

#Region "Resolve part"
  Private Sub tbResidue_Click(ByVal sender As Object, ByVal e As EventArgs)
  End Sub

  Private Sub tbResidue_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles tbResidue.Resize
    ' Lays out three fixed rows 24 pixels apart: radio buttons at x 15, text boxes at x 116 and
    ' unit labels at x 191.
    rbSolveResidue.Location = New Size(15, 12)
    rbSolveConcentration.Location = New Size(15, 36)
    rbSolveThickness.Location = New Size(15, 60)

    txtResidueFlux.Location = New Size(116, 10)
    txtConcentration.Location = New Size(116, 34)
    txtThickness.Location = New Size(116, 58)

    Label3.Location = New Size(191, 14)
    Label5.Location = New Size(191, 38)
    Label6.Location = New Size(191, 62)
  End Sub
#End Region

#Region "About window part"
  Private Sub AboutToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AboutToolStripMenuItem.Click
    AboutBox.Show()
    AboutBox.BringToFront()
  End Sub

#End Region

#Region "Color render index calculator"
  Private Sub btnCRI_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCRI.Click
    Try
      ' If parsing fails, the warning is shown and the property keeps its previous value; CalCRI
      ' still runs afterwards.
      ResiduePlotCal.SrcRefCT = CDbl(txtSrcRefCT.Text)
    Catch ex As Exception
      MsgBox("The input light source spectrum information is empty, please input", MsgBoxStyle.OkOnly, "Warning")
    End Try
    Try
      ResiduePlotCal.MixRefCT = CDbl(txtMixRefCT.Text)
    Catch ex As Exception
      MsgBox("The fluorescence property information isn't complete, please check again", MsgBoxStyle.OkOnly, "Warning")
    End Try
    CalCRI()
  End Sub

  Private Sub CRICal_Success() Handles ResiduePlotCal.CRICalSuccess
    Try

      ' The success event can arrive on another thread, so UpdateCRI is posted to the form's UI
      ' thread. Any exception from posting, such as when the form has no handle, is ignored.
      Me.BeginInvoke(CType(AddressOf UpdateCRI, MethodInvoker))
    Catch ex As Exception

    End Try
  End Sub

  Public Sub UpdateCRI()
    ' Only values strictly between 0 and 100 are shown, with one decimal; 100.0 or a negative
    ' value is shown as "0".
    If ResiduePlotCal.SrcCRI > 0 And ResiduePlotCal.SrcCRI < 100.0# Then
      txtSrcCRI.Text = Format(ResiduePlotCal.SrcCRI, "0.0")
    Else
      txtSrcCRI.Text = "0"
    End If

    If ResiduePlotCal.MixCRI > 0 And ResiduePlotCal.MixCRI < 100.0# Then
      txtMixCRI.Text = Format(ResiduePlotCal.MixCRI, "0.0")
    Else
      txtMixCRI.Text = "0"
    End If
  End Sub

  Private Sub txtSrcRefCT_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtSrcRefCT.TextChanged
    ' Clears the displayed index so that a value from an old color temperature is not left on
    ' screen.
    txtSrcCRI.Text = ""
  End Sub

  Private Sub txtMixRefCT_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtMixRefCT.TextChanged
    txtMixCRI.Text = ""
  End Sub
#End Region

#Region "Help topic part"
  Private Sub HelpTopicToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles HelpTopicToolStripMenuItem.Click
    Help.ShowHelp(Me, HelpProvider1.HelpNamespace)
  End Sub

#End Region

  ''' <summary>
  ''' Positions are derived from the tab page sizes. The CIE plot leaves 70 pixels below it for the
  ''' rainbow bar and the color block row, and Chart2D leaves 81 pixels above for the ratio controls
  ''' and 43 below for the two legend rows at +6 and +26.
  ''' </summary>
  Private Sub RelocateItem()
    CIEPlot.Location = New Point(6, 6)
    CIEPlot.Size = New Point(tbCIE.Width - 12, tbCIE.Height - 70)

    pbRainbow.Location = New Point(6, 10 + CIEPlot.Location.Y + CIEPlot.Size.Height)
    pbRainbow.Size = New Point(tbCIE.Width - 12, pbRainbow.Size.Height)

    pbColorBlock.Location = New Point(6, 6 + pbRainbow.Location.Y + pbRainbow.Size.Height)
    lblRGB.Location = New Point(38, pbColorBlock.Location.Y)
    lblCCT.Location = New Point(139, pbColorBlock.Location.Y)
    lblCIE.Location = New Point(38, lblRGB.Top + lblRGB.Height + 5)

    progEvaluation.Location = New Point(230, pbColorBlock.Location.Y)
    progEvaluation.Size = New Point(tbCIE.Width - 275, btnEvaluation.Size.Height)
    btnEvaluation.Location = New Point(tbCIE.Width - 37, pbColorBlock.Location.Y)

    tbAbRatio.Location = New Point(230, 6)
    tbAbRatio.Size = New Point(tbResidue.Width - 236, tbAbRatio.Size.Height)
    btnSolve.Location = New Point(tbResidue.Width - 66, tbAbRatio.Size.Height + 6)

    Chart2D.Location = New Point(6, 81)
    Chart2D.Size = New Point(tbResidue.Size.Width - 12, tbResidue.Size.Height - 81 - 43)

    pbResidue.Location = New Point(15, Chart2D.Location.Y + Chart2D.Size.Height + 6)
    pbMix.Location = New Point(15, Chart2D.Location.Y + Chart2D.Size.Height + 26)

    lblResidue.Location = New Point(38, Chart2D.Location.Y + Chart2D.Size.Height + 6)
    lblMix.Location = New Point(38, Chart2D.Location.Y + Chart2D.Size.Height + 26)
  End Sub

  Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
    RelocateItem()
  End Sub
#Region "bgr input item"
  Private Sub FluorescencePropertyPlotToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FluorescencePropertyPlotToolStripMenuItem.Click
    Call frmMakeFluBG.Show()
  End Sub

  Private Sub SrcPropertyPlotToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SrcPropertyPlotToolStripMenuItem.Click
    Call frmMakeSrcBG.Show()
  End Sub

  ''' <summary>
  ''' Marks the source chart as having a background and enables both reference checkboxes.
  ''' </summary>
  Public Sub AutoGenerateSrcBG()
    PastedBgOrNotwbS = True
    cbSetRef1.Enabled = PastedBgOrNotwbS
    cbSetRef2.Enabled = PastedBgOrNotwbS
  End Sub

  Public Sub AutoGenerateFluoBG()
    PastedBgOrNotwbEx = True
    cbSetRef1.Enabled = PastedBgOrNotwbEx
    cbSetRef2.Enabled = PastedBgOrNotwbEx

    PastedBgOrNotwbEm = True
    cbSetRef1.Enabled = PastedBgOrNotwbEm
    cbSetRef2.Enabled = PastedBgOrNotwbEm

    ' The absorption chart takes the excitation chart's picture as its background before the
    ' fluorescence data is refreshed.
    wbA.SetOriginPicture(wbEx.GetOriginPicture)
    UpdateFluoData()
  End Sub
#End Region

#Region "Normal function"
  ''' <summary>
  ''' Sets USformatchk to True only when the current culture parses "12.34" to 12.34. Cultures that
  ''' use a comma as the decimal separator either throw or give another value, and both cases set it
  ''' to False.
  ''' </summary>
  Public Sub FormatChk()
    Dim num As Double = 12.34
    Dim str As String = "12.34"
    Dim test As Double
    Try
      test = CDbl(str)
    Catch ex As Exception
      USformatchk = False
      Return
    End Try
    If num = test Then
      USformatchk = True
    Else
      USformatchk = False
    End If
  End Sub
#End Region

End Class
