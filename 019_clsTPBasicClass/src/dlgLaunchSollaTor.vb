''' <summary>
''' Lets the user choose an executable whose name contains "sollator", either from a grid of
''' installs or by browsing to a file, and leaves the choice in TPPath. On load, the grid is filled
''' from GetSollaTorInstallInfo and the row with the highest version is pre-checked. Clicks in the
''' first column move the check from row to row. OK reads the checked row's path or the text box,
''' depending on RadioButton1, while Cancel clears TPPath; both set DialogResult and
''' TPSelectorClosed before closing. Deactivate and LostFocus pull focus back to the dialog.
''' </summary>
Public Class dlgLaunchSollaTor

    ''' <summary>
    ''' Result of the dialog: the chosen executable path after OK, or an empty string after Cancel
    ''' or after a load with too little install data.
    ''' </summary>
    Public TPPath As String

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        Dim chkBx As DataGridViewCheckBoxCell
        Dim RwIdx As Integer

        If RadioButton1.Checked = True Then
            With DataGridView1
                ' With no rows, TPPath is emptied; with rows but none checked, it keeps whatever
                ' value it held before.
                If .RowCount > 0 Then
                    For RwIdx = 0 To .RowCount - 1
                        chkBx = .Item(0, RwIdx)
                        If chkBx.Value = True Then
                            ' Convert.ToString turns an empty Path cell, left so when no matching
                            ' exe was found in that folder, into an empty string.
                            TPPath = Convert.ToString(.Item(3, RwIdx).Value)
                            Exit For
                        End If
                    Next
                Else
                    TPPath = ""
                End If
            End With
        Else
            TPPath = TextBox1.Text
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
        ' Set here and in Cancel_Button_Click, so the flag is raised whichever button closes the
        ' dialog.
        TPSelectorClosed = True
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click

        TPPath = ""
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        TPSelectorClosed = True
        Me.Close()

    End Sub

    Private Sub dlgLaunchSollaTor_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate

        ' Together with the LostFocus handler, this tries to keep focus on the dialog while it is
        ' open.
        Me.Focus()

    End Sub

    Private Sub dlgLaunchSollaTor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim TPInfo() As String = GetSollaTorInstallInfo()

        ' Entries come in groups of four, so fewer than four means no complete install; the dialog
        ' cancels itself before TPInfo(1) is read below.
        If TPInfo.Length < 4 Then
            Call Cancel_Button.PerformClick()
            Exit Sub
        End If

        Dim chkBx As DataGridViewCheckBoxCell

        With DataGridView1
            .RowHeadersVisible = False
            .MultiSelect = False ' only allow single selection
            .AllowUserToAddRows = False ' don't allow adding rows
            .Columns.Clear()
            .Columns.AddRange(New DataGridViewColumn() { _
                                                           New DataGridViewCheckBoxColumn(), _
                                                           New DataGridViewTextBoxColumn(), _
                                                           New DataGridViewTextBoxColumn(), _
                                                           New DataGridViewTextBoxColumn})
            .Columns(0).Name = "Select"
            .Columns(0).Width = 60
            ' Every column is read-only, so the check boxes change only through
            ' DataGridView1_CellMouseClick.
            .Columns(0).ReadOnly = True
            .Columns(1).Name = "Version"
            .Columns(1).Width = 120
            .Columns(1).ReadOnly = True
            .Columns(2).Name = "Platform"
            .Columns(2).Width = 100
            .Columns(2).ReadOnly = True
            .Columns(3).Name = "Path"
            .Columns(3).Width = 250
            .Columns(3).ReadOnly = True

            Dim RwIdx As Integer
            Dim TPMaxIdx As Integer = 0
            ' Starts from the first group's version, so row 0 is the default pick when no later
            ' row is newer.
            Dim TPMaxVer As New Version(TPInfo(1))
            Dim TPExeFiles As String()
            Dim FileIdx As Integer
            Dim TPFile As String
            ' Each group of four holds the version, platform and install folder at offsets 1 to 3;
            ' offset 0 is not read. For example, 8 entries give 8 / 4 - 1 = 1, so rows 0 and 1 are
            ' built.
            For RwIdx = 0 To (TPInfo.Length / 4) - 1
                .Rows.Add()
                .Item(1, RwIdx).Value = TPInfo(RwIdx * 4 + 1)
                .Item(2, RwIdx).Value = TPInfo(RwIdx * 4 + 2)
                TPExeFiles = System.IO.Directory.GetFiles(TPInfo(RwIdx * 4 + 3), "*.exe")
                If Not TPExeFiles Is Nothing Then
                    For FileIdx = 0 To TPExeFiles.Length - 1
                        TPFile = My.Computer.FileSystem.GetName(TPExeFiles(FileIdx))
                        If InStr(LCase(TPFile), "sollator") > 0 Then
                            ' The folder is joined directly to the file name, so it must end with
                            ' a separator. If several exe names contain "sollator", the last one
                            ' wins.
                            .Item(3, RwIdx).Value = TPInfo(RwIdx * 4 + 3) + TPFile
                        End If
                    Next
                    Dim CurrentVer As New Version(TPInfo(RwIdx * 4 + 1))
                    ' Version compares component by component, so 1.10 beats 1.9; the strict test
                    ' keeps the earlier row on ties.
                    If CurrentVer > TPMaxVer Then
                        TPMaxVer = CurrentVer.Clone
                        TPMaxIdx = RwIdx
                    End If
                End If

            Next
            ' Pre-checks the newest install so OK yields a path without any click in the grid.
            chkBx = .Item(0, TPMaxIdx)
            chkBx.Value = True
        End With

    End Sub

    Private Sub dlgLaunchSollaTor_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus

        Me.Focus()

    End Sub

    Private Sub dlgLaunchSollaTor_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        OpenFileDialog1.Filter = "Executable | *.exe"
        Dim result As DialogResult = OpenFileDialog1.ShowDialog()
        ' On cancel, the text box keeps its previous path.
        If result = Windows.Forms.DialogResult.Cancel Then Exit Sub
        TextBox1.Text = OpenFileDialog1.FileName

    End Sub

    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged


        ' Only one source is editable at a time, matching the branch that OK_Button_Click reads.
        If RadioButton1.Checked = True Then
            DataGridView1.Enabled = True
            TextBox1.Enabled = False
            Button1.Enabled = False
        Else
            DataGridView1.Enabled = False
            TextBox1.Enabled = True
            Button1.Enabled = True
        End If

    End Sub

    Private Sub DataGridView1_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseClick

        ' Only clicks on a data row's Select cell act; the clicked row becomes the only checked
        ' one.
        If e.ColumnIndex = 0 AndAlso e.RowIndex >= 0 Then
            Dim RwIdx As Integer
            Dim chkbx As DataGridViewCheckBoxCell

            For RwIdx = 0 To DataGridView1.RowCount - 1
                chkbx = DataGridView1.Item(0, RwIdx)
                ' A header click has row index -1 and is ignored, so one box always stays checked.
                If RwIdx = e.RowIndex Then
                    chkbx.Value = True
                Else
                    chkbx.Value = False
                End If
            Next
        End If

    End Sub

End Class
