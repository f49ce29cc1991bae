' Writes a Scheme procedure, RunSim, into the working folder. When it runs, it traces all sources
' and saves irradiance, CIE xy, CIE uv and candela results for each listed entity as bitmap and
' text files, then creates a flag file as its last step. The Start button checks the save folder
' and clears old results with the same prefix before it calls StartOptimization. While a run is
' going, the same button cancels the ray trace, calls mOpt.Abort and sets the abort flags. The
' StringToArray and ArrayToString overloads convert number grids, or a centre with two axes, to
' and from a text form of braces and colons. SaveToFile appends the form's scheme cell and its
' control values to a settings file between marker lines.
Imports System.Collections.ObjectModel
Partial Public Class frmOptimization
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When SingeRunMode is True, every entity of a kind gets the same base name, for example
    ''' "!irr_SingleRun". Each later save in that section then writes to the same path as the
    ''' earlier ones.
    ''' </summary>
    Private Sub CreateWorkingScheme(Optional ByVal SingeRunMode As Boolean = False)
        ' Append is False, so each call replaces the previous script completely.
        Dim sw As New IO.StreamWriter(mDefaultWorkingPath & "\!workingscheme!.scm", False)

        Dim irr As Integer
        Dim str As String = ""
        Dim strf As String = ""
        Dim strstr() As String
        'Export irradiance scheme
        str = "(define RunSim"
        sw.WriteLine(str)
        str = "   (lambda ()"
        sw.WriteLine(str)
        str = "       (tools:delete-raydata-memory)"
        str = "      (raytrace:all-sources)"
        sw.WriteLine(str)
        ' A list that is Nothing skips its whole section, so a kind of result can be left out of
        ' the script.
        If mIrrmaplist IsNot Nothing Then
            For irr = 0 To UBound(mIrrmaplist)
                str = "       (edit:clear-selection)"
                sw.WriteLine(str)
                ' An entry such as "lens/face" selects a face of a body with get-by-names, and
                ' only the first two parts are used. An entry without "/" selects one entity by
                ' name.
                If InStr(mIrrmaplist(irr), "/", CompareMethod.Binary) > 0 Then
                    strstr = mIrrmaplist(irr).Split("/")
                    str = "       (edit:select (entity:get-by-names /" & strstr(0) & "/ /" & strstr(1) & "/))"
                    ' "/" serves as a quote placeholder while the line is built. After Split, the
                    ' names hold no "/", so only the placeholders become double quotes.
                    str = str.Replace("/", ControlChars.Quote)
                    sw.WriteLine(str)
                Else
                    str = "       (edit:select (entity:get-by-name /" & mIrrmaplist(irr) & "/))"
                    str = str.Replace("/", ControlChars.Quote)
                    sw.WriteLine(str)
                End If
                ' The three colour-map sections differ only in this plot quantity (0, 1 or 2) and
                ' in the file prefix. Their selection and save steps are the same.
                str = "       (analysis:irradiance-set-plot-quantities 0)"
                sw.WriteLine(str)
                str = "       (analysis:irradiance)"
                sw.WriteLine(str)
                If SingeRunMode = False Then
                    strf = mDefaultWorkingPath & "\!irr_" & mIrrmaplist(irr)
                Else
                    strf = mDefaultWorkingPath & "\!irr_" & "SingleRun"
                End If
                ' "/" cannot appear in a Windows file name, so a two-part entity name is saved
                ' with "+" in its place, as in "!irr_a+b.bmp".
                strf = strf.Replace("/", "+")
                ' Backslashes are doubled because the path sits inside a Scheme string literal.
                ' For example, C:\work\!irr_a+b becomes C:\\work\\!irr_a+b.
                strf = strf.Replace("\", "\\")
                str = "       (analysis:irradiance-save ~" & strf & ".bmp~)"
                str = str.Replace("~", ControlChars.Quote)
                sw.WriteLine(str)
                ' The second save line writes the same result under the same base name, with a
                ' .txt file in place of the .bmp.
                str = str.Replace("bmp", "txt")
                sw.WriteLine(str)
                str = "       (analysis:irradiance-close)"
                sw.WriteLine(str)
            Next
        End If

        Dim ciexy As Integer
        'Export ciexy color scheme
        If mCIExymaplist IsNot Nothing Then
            For ciexy = 0 To UBound(mCIExymaplist)
                str = "       (edit:clear-selection)"
                sw.WriteLine(str)
                If InStr(mCIExymaplist(ciexy), "/", CompareMethod.Binary) > 0 Then
                    strstr = mCIExymaplist(ciexy).Split("/")
                    str = "       (edit:select (entity:get-by-names /" & strstr(0) & "/ /" & strstr(1) & "/))"
                    str = str.Replace("/", ControlChars.Quote)
                    sw.WriteLine(str)
                Else
                    str = "       (edit:select (entity:get-by-name /" & mCIExymaplist(ciexy) & "/))"
                    str = str.Replace("/", ControlChars.Quote)
                    sw.WriteLine(str)
                End If
                str = "       (analysis:irradiance-set-plot-quantities 1)"
                sw.WriteLine(str)
                str = "       (analysis:irradiance)"
                sw.WriteLine(str)

                If SingeRunMode = False Then
                    strf = mDefaultWorkingPath & "\!ciexy_" & mCIExymaplist(ciexy)
                Else
                    strf = mDefaultWorkingPath & "\!ciexy_" & "SingleRun"
                End If
                strf = strf.Replace("/", "+")
                strf = strf.Replace("\", "\\")
                str = "       (analysis:irradiance-save ~" & strf & ".bmp~)"
                str = str.Replace("~", ControlChars.Quote)
                sw.WriteLine(str)
                str = str.Replace("bmp", "txt")
                sw.WriteLine(str)
                str = "       (analysis:irradiance-close)"
                sw.WriteLine(str)
            Next
        End If

        Dim cieuv As Integer
        'Export cieuv color scheme
        If mCIEuvmaplist IsNot Nothing Then
            For cieuv = 0 To UBound(mCIEuvmaplist)
                str = "       (edit:clear-selection)"
                sw.WriteLine(str)
                If InStr(mCIEuvmaplist(cieuv), "/", CompareMethod.Binary) > 0 Then
                    strstr = mCIEuvmaplist(cieuv).Split("/")
                    str = "       (edit:select (entity:get-by-names /" & strstr(0) & "/ /" & strstr(1) & "/))"
                    str = str.Replace("/", ControlChars.Quote)
                    sw.WriteLine(str)
                Else
                    str = "       (edit:select (entity:get-by-name /" & mCIEuvmaplist(cieuv) & "/))"
                    str = str.Replace("/", ControlChars.Quote)
                    sw.WriteLine(str)
                End If
                str = "       (analysis:irradiance-set-plot-quantities 2)"
                sw.WriteLine(str)
                str = "       (analysis:irradiance)"
                sw.WriteLine(str)
                If SingeRunMode = False Then
                    strf = mDefaultWorkingPath & "\!cieuv_" & mCIEuvmaplist(cieuv)
                Else
                    strf = mDefaultWorkingPath & "\!cieuv_" & "SingleRun"
                End If
                strf = strf.Replace("/", "+")
                strf = strf.Replace("\", "\\")
                str = "       (analysis:irradiance-save ~" & strf & ".bmp~)"
                str = str.Replace("~", ControlChars.Quote)
                sw.WriteLine(str)
                str = str.Replace("bmp", "txt")
                sw.WriteLine(str)
                str = "       (analysis:irradiance-close)"
                sw.WriteLine(str)
            Next
        End If


        Dim candela As Integer
        'Export candela polar distribution 
        If mCandelalist IsNot Nothing Then
            For candela = 0 To UBound(mCandelalist)
                str = "       (edit:clear-selection)"
                sw.WriteLine(str)
                ' For candela, an empty entry means no entity is selected and the ray type is set
                ' to "missed". Every named entity uses "exiting" rays.
                If InStr(mCandelalist(candela), "/", CompareMethod.Binary) > 0 Then
                    strstr = mCandelalist(candela).Split("/")
                    str = "       (edit:select (entity:get-by-names /" & strstr(0) & "/ /" & strstr(1) & "/))"
                    str = str.Replace("/", ControlChars.Quote)
                    sw.WriteLine(str)
                    str = "       (analysis:candela-ray-type ~exiting~)"
                    str = str.Replace("~", ControlChars.Quote)
                    sw.WriteLine(str)
                ElseIf mCandelalist(candela) = "" Then
                    'missed
                    str = "       (analysis:candela-ray-type ~missed~)"
                    str = str.Replace("~", ControlChars.Quote)
                    sw.WriteLine(str)
                Else
                    str = "       (edit:select (entity:get-by-name /" & mCandelalist(candela) & "/))"
                    str = str.Replace("/", ControlChars.Quote)
                    sw.WriteLine(str)
                    str = "       (analysis:candela-ray-type ~exiting~)"
                    str = str.Replace("~", ControlChars.Quote)
                    sw.WriteLine(str)
                End If

                str = "       (analysis:candela-distribution-luminaire 180)"
                sw.WriteLine(str)
                str = "       (analysis:candela-distribution 19 #t 45 #t)"
                sw.WriteLine(str)
                str = "       (analysis:candela-polar-distribution)"
                sw.WriteLine(str)
                If SingeRunMode = False Then
                    strf = mDefaultWorkingPath & "\!candela_" & mCandelalist(candela)
                Else
                    strf = mDefaultWorkingPath & "\!candela_" & "SingleRun"
                End If
                strf = strf.Replace("/", "+")
                strf = strf.Replace("\", "\\")
                str = "       (analysis:candela-save-bmp ~polar-distribution~ ~" & strf & ".bmp~)"
                str = str.Replace("~", ControlChars.Quote)
                sw.WriteLine(str)

                ' Here the whole line is changed, so the command name also changes: the second
                ' line calls analysis:candela-save-txt with a .txt path.
                str = str.Replace("bmp", "txt")
                sw.WriteLine(str)

                str = "(analysis:candela-close ~polar_dist~)"
                str = Replace(str, "~", ControlChars.Quote)
                sw.WriteLine(str)
            Next
        End If

        'Export finished flag
        strf = mDefaultWorkingPath & "\!done!.ssd"
        strf = Replace(strf, "\", "\\")
        ' Opening and then closing an output port creates the flag as an empty file.
        str = "       (define outport (open-output-file ~" & strf & "~))"
        str = str.Replace("~", ControlChars.Quote)
        sw.WriteLine(str)
        str = "       (close-output-port outport)"
        sw.WriteLine(str)
        ' These two parentheses close the lambda and the define that were opened at the top of the
        ' script.
        str = "))"
        sw.WriteLine(str)

        ' The script is complete on disk only after Close flushes the writer.
        sw.Close()
    End Sub

    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        SingleRun = False
        ' The later checks and deletions use txtPath.Text as typed, while mSavePath holds the copy
        ' with "\" separators.
        mSavePath = txtPath.Text.Replace("/", "\")
        mPrefix = txtPrefix.Text
        ' The button caption is the run state. Any caption other than "start", in any letter case,
        ' takes the stop branch.
        If LCase(btnStart.Text) = "start" Then
            If txtPath.Text = "" Then
                MsgBox("The saved path cannot be empty, please assign a path to save the results before performing optimization.", MsgBoxStyle.OkOnly, "Error")
                Exit Sub
            End If

            If My.Computer.FileSystem.DirectoryExists(txtPath.Text) = False Then
                If MsgBox("The saved path is not existing, do you want to create it?", MsgBoxStyle.YesNo, "Warning") = MsgBoxResult.Yes Then
                    My.Computer.FileSystem.CreateDirectory(txtPath.Text)
                Else
                    Exit Sub
                End If
            Else
                ' The search covers only the top level of the folder. With an empty prefix, the
                ' patterns become "*.bmp" and "*.txt" and match every such file.
                Dim blist As ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(txtPath.Text, FileIO.SearchOption.SearchTopLevelOnly, New String() {mPrefix & "*.bmp"})
                Dim tlist As ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(txtPath.Text, FileIO.SearchOption.SearchTopLevelOnly, New String() {mPrefix & "*.txt"})
                If blist.Count <> 0 Or tlist.Count <> 0 Then
                    ' The log is cleared as soon as matching files are found, even if the user
                    ' then declines to delete them.
                    frmOptimizationLog.ClearLog()
                    If MsgBox("The save path contains files with the same prefix (" & mPrefix & "*.bmp/txt), do you agree to delete them all?", MsgBoxStyle.YesNo, "Warning") = MsgBoxResult.Yes Then
                        Try
                            Dim i As Integer
                            ' The loop runs from 1 to Count and reads Item(i - 1) from the
                            ' zero-based collection.
                            For i = 1 To blist.Count
                                My.Computer.FileSystem.DeleteFile(blist.Item(i - 1).ToString)
                            Next
                            For i = 1 To tlist.Count
                                My.Computer.FileSystem.DeleteFile(tlist.Item(i - 1).ToString)
                            Next
                        Catch ex As Exception
                            MsgBox("Fail in erasing files, procedure aborted.", MsgBoxStyle.OkOnly, "Error")
                            Exit Sub
                        End Try
                    Else
                        Exit Sub
                    End If
                End If
            End If

            ' The caption changes before StartOptimization is called, so the next click takes the
            ' stop branch.
            btnStart.Text = "Stop"
            StartOptimization()
        Else
            clsTPBasicClass.clsTPBasicClass.CancelRaytrace()
            mOpt.Abort()

            ' The button stays disabled while mWaitingForAbort is True, so a second stop request
            ' cannot be issued.
            btnStart.Enabled = False
            mWaitingForAbort = True
            mAborted = True
            frmOptimizationLog.LogEnd(1.0E+20)
        End If
    End Sub


    ''' <summary>
    ''' Parses "{(x0,x1,...):(y0,y1,...):(z...)}". Z holds one row per Y value and one column per X
    ''' value, stored row by row. With 3 X values and 2 Y values, Z needs 6 numbers and Z(1,2) =
    ''' strz(1*3+2) = strz(5). Malformed framing or a wrong count returns early and leaves the ByRef
    ''' arguments as they were. In the count case, X and Y have already been replaced. A number that
    ''' cannot be converted makes Double.Parse throw.
    ''' </summary>
    Private Sub StringToArray(ByVal str As String, ByRef X() As Double, ByRef Y() As Double, ByRef Z(,) As Double)
        'Extract data file
        If Mid(str, 1, 1) = "{" Then
            ' An empty string fails the "{" test and returns at once. A string with "{" but no
            ' closing "}" also leaves every argument unchanged.
            If Mid(str, Len(str), 1) <> "}" Then
                Exit Sub
            Else
                ' This removes the outer braces. Numbers written by ArrayToString use invariant
                ' culture, so they contain no ":" and the split gives exactly the three parts.
                str = Mid(str, 2, Len(str) - 2)
                Dim str1() As String = str.Split(":")
                If str1.Length <> 3 Then
                    Exit Sub
                Else

                    Dim length As Integer
                    Dim width As Integer
                    Dim i As Integer
                    Dim j As Integer

                    ' All parentheses in the part are removed, not just the outer pair.
                    str1(0) = str1(0).Replace("(", "")
                    str1(0) = str1(0).Replace(")", "")
                    Dim strx() As String = str1(0).Split(",")
                    length = strx.Length
                    ReDim X(strx.Length - 1)
                    For j = 0 To strx.Length - 1
                        X(j) = Double.Parse(strx(j), Globalization.CultureInfo.InvariantCulture)
                    Next

                    str1(1) = str1(1).Replace("(", "")
                    str1(1) = str1(1).Replace(")", "")
                    Dim stry() As String = str1(1).Split(",")
                    width = stry.Length
                    ReDim Y(stry.Length - 1)
                    For j = 0 To stry.Length - 1
                        Y(j) = Double.Parse(stry(j), Globalization.CultureInfo.InvariantCulture)
                    Next

                    str1(2) = str1(2).Replace("(", "")
                    str1(2) = str1(2).Replace(")", "")
                    Dim strz() As String = str1(2).Split(",")
                    If strz.Length <> length * width Then
                        Exit Sub
                    Else
                        ' The first index runs over Y and the second over X, which matches the
                        ' row-major order that the two-dimensional ArrayToString writes.
                        ReDim Z(width - 1, length - 1)
                        For i = 0 To width - 1
                            For j = 0 To length - 1
                                Z(i, j) = Double.Parse(strz(i * length + j), Globalization.CultureInfo.InvariantCulture)
                            Next
                        Next
                    End If

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads "{CenX:CenY:Direction:(x...):(y...)}". Framing errors, a field count other than five,
    ''' or a centre that CDbl cannot convert all return with every argument unchanged. An X or Y
    ''' value that cannot be parsed makes Double.Parse throw after CenX, CenY and Direction are set.
    ''' </summary>
    Private Sub StringToArray(ByVal str As String, ByRef CenX As Double, ByRef CenY As Double, ByRef Direction As String, ByRef X() As Double, ByRef Y() As Double)
        'Extract data file
        If Mid(str, 1, 1) = "{" Then
            If Mid(str, Len(str), 1) <> "}" Then
                Exit Sub
            Else
                str = Mid(str, 2, Len(str) - 2)
                Dim str1() As String = str.Split(":")
                If str1.Length <> 5 Then
                    Exit Sub
                Else

                    Dim length As Integer
                    Dim width As Integer
                    Dim i As Integer
                    Dim j As Integer
                    Try
                        ' CDbl uses the current culture, which matches how ArrayToString
                        ' concatenates CenX and CenY.
                        CenX = CDbl(str1(0))
                        CenY = CDbl(str1(1))
                    Catch ex As Exception
                        Exit Sub
                    End Try

                    ' Direction is kept exactly as written, with no trimming or checks. It cannot
                    ' contain ":" or the field count would change.
                    Direction = str1(2)
                    str1(3) = str1(3).Replace("(", "")
                    str1(3) = str1(3).Replace(")", "")
                    Dim strx() As String = str1(3).Split(",")
                    length = strx.Length
                    ReDim X(strx.Length - 1)
                    For j = 0 To strx.Length - 1
                        X(j) = Double.Parse(strx(j), Globalization.CultureInfo.InvariantCulture)
                    Next

                    str1(4) = str1(4).Replace("(", "")
                    str1(4) = str1(4).Replace(")", "")
                    Dim stry() As String = str1(4).Split(",")
                    width = stry.Length
                    ReDim Y(stry.Length - 1)
                    For j = 0 To stry.Length - 1
                        Y(j) = Double.Parse(stry(j), Globalization.CultureInfo.InvariantCulture)
                    Next

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds the format read by the five-field StringToArray. CenX and CenY go through
    ''' current-culture conversion, so their text must not contain ":" for the string to parse
    ''' back.
    ''' </summary>
    Private Function ArrayToString(ByRef CenX As Double, ByRef CenY As Double, ByRef Direction As String, ByRef X() As Double, ByRef Y() As Double) As String
        Dim str As String = "{"
        ' For example, CenX 1.5, CenY 2, Direction "x", X {1,2} and Y {3} give
        ' "{1.5:2:x:(1,2):(3)}" in a culture that uses "." as the decimal sign.
        str = str & CenX & ":" & CenY & ":" & Direction & ":" & ArrayToString(X) & ":" & ArrayToString(Y) & "}"
        Return str
    End Function

    ''' <summary>
    ''' Inverse of the three-field StringToArray. For example, X {0,1,2}, Y {5,6} and Z(1,2) = 9
    ''' give "{(0,1,2):(5,6):(...,9)}", with 9 as the sixth Z value.
    ''' </summary>
    Private Function ArrayToString(ByRef X() As Double, ByRef Y() As Double, ByRef Z(,) As Double) As String
        Dim str As String = "{"
        str = str & ArrayToString(X) & ":" & ArrayToString(Y) & ":" & ArrayToString(Z) & "}"
        Return str
    End Function


    ''' <summary>
    ''' Each value is written in invariant culture and followed by a comma, and Mid then removes the
    ''' last comma. An empty array makes Mid receive a length of -1, which throws.
    ''' </summary>
    Private Function ArrayToString(ByRef Arr() As Double) As String
        Dim str As String = ""
        Dim i As Integer

        For i = 0 To Arr.Length - 1
            str = str & Arr(i).ToString(Globalization.CultureInfo.InvariantCulture) & ","
        Next
        str = Mid(str, 1, Len(str) - 1)
        str = "(" & str & ")"
        Return str
    End Function

    Private Function ArrayToString(ByRef Arr(,) As Double) As String
        Dim str As String = ""
        Dim i As Integer
        Dim j As Integer

        ' Dimension 1 is the outer loop, so values come out row by row. A Z of (Y count, X count)
        ' therefore parses back to the same cells.
        For i = 0 To UBound(Arr, 1)
            For j = 0 To UBound(Arr, 2)
                str = str & Arr(i, j).ToString(Globalization.CultureInfo.InvariantCulture) & ","
            Next
        Next

        str = Mid(str, 1, Len(str) - 1)
        str = "(" & str & ")"
        Return str
    End Function

    ''' <summary>
    ''' Append defaults to True, so this section is added after whatever the file already holds.
    ''' </summary>
    Public Sub SaveToFile(ByVal fnm As String, Optional ByVal append As Boolean = True)
        Dim sw As New IO.StreamWriter(fnm, append)
        sw.WriteLine("===Optimization Form===")
        ' The scheme text comes from the last column of the first row of dgvObject. It is written
        ' between start and end markers only when that cell is not empty.
        If dgvObject.Item(dgvObject.ColumnCount - 1, 0).Value IsNot Nothing AndAlso dgvObject.Item(dgvObject.ColumnCount - 1, 0).Value <> "" Then
            Dim str As String = dgvObject.Item(dgvObject.ColumnCount - 1, 0).Value.ToString
            sw.WriteLine("Pre-processor-afterscheme=")
            sw.WriteLine("<scheme-start>")
            sw.WriteLine(str)
            sw.WriteLine("<scheme-end>")
        End If
        Dim ctrl() As Control = GetAllControls(Me)
        Dim ctrl1 As Control
        For Each ctrl1 In ctrl
            ' Both grids are left out. Every other control that GetAllControls returns is passed
            ' to SaveControlData with the same writer.
            If ctrl1.Name <> "dgvVarList" And ctrl1.Name <> "dgvObject" Then
                SaveControlData(ctrl1, sw)
            End If
        Next
        ' The end marker closes the section that starts with "===Optimization Form===".
        sw.WriteLine("===Optimization form data end===")
        sw.Close()
    End Sub
End Class
