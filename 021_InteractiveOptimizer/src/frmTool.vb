''' <summary>
''' Tool palette that drives the drawing control on the editor form's default instance, pushing each
''' setting straight into CtrlDrawer1. The radio buttons pick its interface mode, the check boxes
''' toggle the ray and bitmap layers, the track bar sets bitmap opacity and the combo box sets the
''' unit. Ray-adding mode forces rays on and locks that check box, while the other modes unlock it
''' and bitmap mode also turns rays off. Some handlers then call ReTrace or Invalidate to redraw.
''' </summary>
Public Class frmTool
    Private Sub chkShowRays_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowRays.CheckedChanged
        My.Forms.frmEditor2.CtrlDrawer1.ShowRays = chkShowRays.Checked
        My.Forms.frmEditor2.CtrlDrawer1.ReTrace()
    End Sub

    Private Sub rbEditRays_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbEditRays.CheckedChanged
        If (rbEditRays.Checked() = True) Then
            ' Setting Checked raises chkShowRays_CheckedChanged, which passes ShowRays to the
            ' drawer and retraces, so rays are visible while adding them.
            chkShowRays.Checked = True
            chkShowRays.Enabled = False
            My.Forms.frmEditor2.CtrlDrawer1.InterfaceMode = ctrlDrawer.ctrlDrawer.InterfaceModes.RayAdder
        End If
    End Sub

    Private Sub rbEditSegment_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbEditSegment.CheckedChanged
        If (rbEditSegment.Checked() = True) Then
            chkShowRays.Enabled = True
            My.Forms.frmEditor2.CtrlDrawer1.InterfaceMode = ctrlDrawer.ctrlDrawer.InterfaceModes.EditSeg
            My.Forms.frmEditor2.CtrlDrawer1.Invalidate()
        End If
    End Sub

    Private Sub rbEditObject_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbEditObject.CheckedChanged
        If (rbEditObject.Checked() = True) Then
            chkShowRays.Enabled = True
            My.Forms.frmEditor2.CtrlDrawer1.InterfaceMode = ctrlDrawer.ctrlDrawer.InterfaceModes.EditObj
        End If
    End Sub


    Private Sub rbBitmap_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbBitmap.CheckedChanged
        If rbBitmap.Checked Then
            ' This also goes through chkShowRays_CheckedChanged, so turning rays off retraces
            ' before the mode change retraces again below.
            chkShowRays.Checked = False
            chkShowRays.Enabled = True
            My.Forms.frmEditor2.CtrlDrawer1.InterfaceMode = ctrlDrawer.ctrlDrawer.InterfaceModes.EditBitmap
            My.Forms.frmEditor2.CtrlDrawer1.ReTrace()
        End If
    End Sub

    Private Sub chkShowbitmap_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowbitmap.CheckedChanged
        My.Forms.frmEditor2.CtrlDrawer1.ShowBitmapLayer = chkShowbitmap.Checked
    End Sub

   
    Private Sub TrackBar1_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBar1.Scroll
        ' The track bar value is divided by 100, so a value of 75 gives an opacity of 0.75.
        My.Forms.frmEditor2.CtrlDrawer1.SetBitmapOpacity(CSng(TrackBar1.Value / 100))
    End Sub

    Private Sub frmTool_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Closing by the user only minimizes the form, so this instance and its settings stay alive.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.WindowState = FormWindowState.Minimized
        End If
    End Sub

   
    Private Sub frmTool_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With (Me.cboUnit)
            .Items.AddRange(New String() {"mm", "cm", "m"})
            ' Selecting the first item raises SelectedIndexChanged, so the drawer starts out with
            ' "mm" as its unit.
            .SelectedItem = .Items(0)
        End With
    End Sub

    Private Sub cboUnit_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboUnit.SelectedIndexChanged
        My.Forms.frmEditor2.CtrlDrawer1.Unit = cboUnit.SelectedItem.ToString
    End Sub
End Class
