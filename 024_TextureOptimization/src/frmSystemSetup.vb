''' <summary>
''' Settings dialog that loads TPCopyNum and two multithreading flags from values held outside the
''' form into its controls on load, then writes each control change straight back to those values,
''' with no separate apply step.
''' </summary>
Public Class frmSystemSetup
    ''' <summary>
    ''' Replaced on load by the processor count; serves as the trackbar ceiling and as the
    ''' denominator shown in the text box.
    ''' </summary>
    Dim MaxTPNum As Integer = 1

    Private Sub frmSystemSetup_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Hide()
    End Sub

    Private Sub frmSystemSetup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MaxTPNum = System.Environment.ProcessorCount

        TrackBar1.Maximum = MaxTPNum
        ' TPCopyNum must lie between the trackbar Minimum and the processor count, or this
        ' assignment throws ArgumentOutOfRangeException.
        TrackBar1.Value = TPCopyNum
        ' Needed because ValueChanged does not fire when TPCopyNum equals the trackbar's existing
        ' value.
        TextBox1.Text = CStr(TrackBar1.Value) & "/" & CStr(MaxTPNum)

        chkMTinGeneratingDots.Checked = SYSMTinGeneratingDot
        chkMTinMDSmooth.Checked = SYSMTinMDSmooth
    End Sub

    Private Sub TrackBar1_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBar1.Scroll

    End Sub

    ''' <summary>
    ''' Runs for both dragging and code assignments; value 4 on an 8-processor machine shows "4/8".
    ''' </summary>
    Private Sub TrackBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBar1.ValueChanged
        TextBox1.Text = CStr(TrackBar1.Value) & "/" & CStr(MaxTPNum)
        TPCopyNum = TrackBar1.Value
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        OpenFileDialog1.Filter = "Execution file (*.exe) | *.exe"
        ' Cancelling keeps the path already in the text box.
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        Else
            txtSollaTorPath.Text = OpenFileDialog1.FileName
        End If
    End Sub

    Private Sub chkMTinGeneratingDots_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMTinGeneratingDots.CheckedChanged
        ' The load-time assignment also raises this handler, which stores the same value back.
        SYSMTinGeneratingDot = chkMTinGeneratingDots.Checked
    End Sub

    Private Sub chkMTinMDSmooth_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMTinMDSmooth.CheckedChanged
        SYSMTinMDSmooth = chkMTinMDSmooth.Checked
    End Sub
End Class
