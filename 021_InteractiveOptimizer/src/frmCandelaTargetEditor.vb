Imports clsTPBasicClass.TPBasicClass

''' <summary>
''' Candela target profile: the curve over the polar angle in CtlChartClicker1 and the plane
''' (azimuth) picked in InteractiveAngularSelector1. Apply hands the sorted points back in
''' ControlPoint; Discard leaves it Nothing.
''' </summary>
Public Class frmCandelaTargetEditor
    Inherits System.Windows.Forms.Form

    Public ControlPoint() As PointF
    Friend WithEvents CtlChartClicker1 As ctlChartClicker.ctlChartClicker
    Friend WithEvents InteractiveAngularSelector1 As ctrlAngularCompass.InteractiveAngularSelector
    Friend WithEvents btnApply As Button
    Friend WithEvents btnDiscard As Button

    Public Sub New()
        CtlChartClicker1 = New ctlChartClicker.ctlChartClicker With {.Location = New Point(236, 13), .Size = New Size(329, 326),
            .ChartType = ctlChartClicker.ctlChartClicker.ChartMode.Rect, .EditableArea = ctlChartClicker.ctlChartClicker.EditableAreas.Whole,
            .AutoAddBoundaryPnt = True, .BorderStyle = BorderStyle.FixedSingle}
        InteractiveAngularSelector1 = New ctrlAngularCompass.InteractiveAngularSelector With {.Location = New Point(12, 13), .Size = New Size(208, 208)}
        ' One plane per whole degree, so a plane's ID is its azimuth, as the callers read it.
        For ang As Integer = 1 To 359
            InteractiveAngularSelector1.AddAngle(ang)
        Next
        btnDiscard = New Button With {.Text = "Discard", .Location = New Point(354, 360), .Size = New Size(94, 33)}
        btnApply = New Button With {.Text = "Apply", .Location = New Point(471, 360), .Size = New Size(94, 33)}
        Controls.AddRange(New Control() {CtlChartClicker1, InteractiveAngularSelector1, btnDiscard, btnApply})
        ClientSize = New Size(579, 405)
        Text = "Candela target profile definer"
    End Sub

    Private Sub btnApply_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnApply.Click
        ControlPoint = SortPointF(CtlChartClicker1.GetCtrlPnt())
        Close()
    End Sub

    Private Sub btnDiscard_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDiscard.Click
        ControlPoint = Nothing
        Close()
    End Sub
End Class
