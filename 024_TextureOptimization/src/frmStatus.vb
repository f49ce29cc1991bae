' Shows the progress of an optimization run in a status window that is hidden rather than closed.
' TurnOnRealTimer fills the start and target labels and starts a half-second timer. Each tick
' refreshes the elapsed times and the iteration count, and, when ShowMessage asked for it, reveals
' the status message one more character at a time; TurnOffRealTimer stops the timer.
' UpdateBestSoFarPicture draws the best map with its error, flux and iteration number, and a
' checked menu item on the parent form mirrors the window's visibility.
Imports IrradianceMapDrawer
Imports TextureOptimization.Subroutines
Imports TextureOptimization.Declarations

Public Class frmStatus
    Dim mRunningMessage As Boolean = False
    Dim mMessage As String
    Dim mRunningCnt As Integer = 0

    ''' <summary>
    ''' Every close request ends cancelled with the form merely hidden, so the same instance and its
    ''' labels survive to be shown again.
    ''' </summary>
    Private Sub frmStatus_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If OptimizationIsRunning Then
            e.Cancel = True
        End If
        Me.Visible = False
        e.Cancel = True
    End Sub

    Private Sub frmStatus_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ShowMessage("", False)
    End Sub

    Public Sub ShowMessage(ByVal msg As String, Optional ByVal RunningMessage As Boolean = False)
        mMessage = msg
        mRunningMessage = RunningMessage
        StatusStrip1.Items(0).Text = msg
        ' Starting the counter at the full length makes the first tick show the whole message. For
        ' "Running" (7 chars), tick 1 shows all 7, the counter becomes 8, and tick 2 wraps to "R",
        ' then "Ru", and so on.
        mRunningCnt = Len(msg)
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As System.EventArgs) Handles Timer1.Tick
        lblTotalTime.Text = "Total Process Time:" & TickToHMS(My.Computer.Clock.TickCount - StartTime)
        lblCurrentSimTime.Text = "Current Running Time:" & TickToHMS(My.Computer.Clock.TickCount - LastDoneTime)
        lblIteCnt.Text = "Iteration Count:" & IteCnt

        If mRunningMessage Then
            ' Once the whole text has been shown, the reveal restarts from a single character.
            If mRunningCnt > Len(mMessage) Then mRunningCnt = 1
            StatusStrip1.Items(0).Text = Mid(mMessage, 1, mRunningCnt)
            mRunningCnt += 1
        End If
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        frmMDI.ToolStripButton6.PerformClick()
    End Sub

    Public Sub UpdateBestSoFarPicture(ByVal mapdata(,) As Double)
        If mapdata Is Nothing Then
            ' A 1x1 zero map clears the picture when there is no best design to show.
            Dim dummy(0, 0) As Double
            dummy(0, 0) = 0
            BestSoFarDrawer._ShowMap(dummy)
            lblBestSoFar.Text = ""
            lblBestSoFarID.Text = ""
            Exit Sub
        End If

        ' Drawing errors are swallowed so the labels below are still updated.
        Try
            BestSoFarDrawer._ShowMap(mapdata)
        Catch ex As Exception

        End Try

        lblIteCnt.Text = "Iteration Count:" & IteCnt
        lblBestSoFar.Text = "Err Value of The Best Design:" & Format(BestSoFar, "0.00000")
        lblBestSoFarTotalFlux.Text = "Total Flux of The Best Design:" & Format(BestSoFarTotalFlux, "0.00000") & " " & FluxUnit
        lblBestSoFarID.Text = "Obtained in the " & ValueToNth(BestSoFarID) & " iteration."
    End Sub

    ''' <summary>
    ''' The suffix comes from the last digit, with 11 to 13 overridden, so 1 gives 1st, 22 gives
    ''' 22nd and 112 gives 112th.
    ''' </summary>
    Private Function ValueToNth(ByVal IntValue As Integer) As String
        Dim Remainder As Integer = IntValue Mod 10
        Dim str As String = ""

        Select Case Remainder
            Case 1
                str = "st"
            Case 2
                str = "nd"
            Case 3
                str = "rd"
            Case Else
                str = "th"
        End Select

        If IntValue Mod 100 >= 11 And IntValue Mod 100 <= 13 Then
            str = "th"
        End If

        Return IntValue & str
    End Function

    Public Sub TurnOnRealTimer()
        lblStartTime.Text = "Start Time:" & My.Computer.Clock.LocalTime.ToString
        lblTotalTime.Text = "Total Process Time:" & TickToHMS(My.Computer.Clock.TickCount - StartTime)
        lblCurrentSimTime.Text = "Current Running Time: 0"
        lblBestSoFar.Text = "Err Value of The Best Design:"
        lblTargetErrValue.Text = "Target Err Value:" & TargetErr

        ' The flux target is shown only for uniformity targets with flux optimization on, and it
        ' reads as undetermined when it is taken from the first iteration.
        If SYSTargetMapType = TargetMapTypes.Uniformity And SYSOptimizeTargetFlux = True Then
            lblTargetFlux.Visible = True
            If SYSTargetFluxObtainedBy1stIteration = True Then
                lblTargetFlux.Text = "Target Total Flux: Undetermined"
            Else
                lblTargetFlux.Text = "Target Total Flux:" & Format(SYSTargetFlux, "0.00000") & " " & FluxUnit
            End If
        Else
            lblTargetFlux.Visible = False
        End If

        Timer1.Interval = 500
        Timer1.Enabled = True
    End Sub

    Public Sub TurnOffRealTimer()
        Timer1.Enabled = False
    End Sub

    Private Sub frmStatus_VisibleChanged(sender As Object, e As System.EventArgs) Handles Me.VisibleChanged
        Dim tsmi As ToolStripMenuItem
        ' The sixth drop-down item (index 5) of the parent's button is cast to a menu item, and
        ' its check mark follows this form's visibility.
        tsmi = CType(frmMDI.ToolStripDropDownButton1.DropDownItems(5), ToolStripMenuItem)
        If Me.Visible = True Then
            tsmi.Checked = True
        Else
            tsmi.Checked = False
        End If
    End Sub
End Class
