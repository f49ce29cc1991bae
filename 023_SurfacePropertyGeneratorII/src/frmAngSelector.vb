''' <summary>
''' Lists the azimuth slices of gData on the compass: add, remove and select the slice that the
''' beam-shape editor shows.
''' </summary>
Public Class frmAngSelector
    ''' <summary>
    ''' While False, CBox_AziAngle_SelectedIndexChanged ignores index changes, so filling or syncing
    ''' the combo box from the compass does not push the index back to ctrlAngSelector.
    ''' </summary>
    Private mCBOEVENT As Boolean = True

    Private Sub frmAngSelector_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Subroutine.DisableCloseButton(Me.Handle)
        ctrlAngSelector.ClearAngles()
        For Each a As Double In gData.GetAzimuth()
            ctrlAngSelector.AddAngle(CSng(a))
        Next
        UpdateCBoxSelector()
    End Sub

    Public Sub UpdateCBoxSelector()
        ' The flag is saved and restored rather than set to True, so a call made while a caller
        ' already has it off leaves it off.
        Dim mTempEvent As Boolean = mCBOEVENT
        mCBOEVENT = False
        CBox_AziAngle.Items.Clear()
        For Each a As Single In ctrlAngSelector.GetAngles()
            CBox_AziAngle.Items.Add(CStr(a))
        Next
        ' Math.Min keeps the index inside the list. For example, SelectedID 3 with three entries
        ' gives index 2, and an empty list gives -1, which clears the selection.
        CBox_AziAngle.SelectedIndex = Math.Min(ctrlAngSelector.SelectedID, CBox_AziAngle.Items.Count - 1)
        mCBOEVENT = mTempEvent
    End Sub

    ''' <summary>
    ''' A new azimuth starts as a copy of the slice being edited, still linked to azimuth 0. An
    ''' azimuth that already has a slice (ClearAngles then AddAngle(0) after a reset) keeps it.
    ''' </summary>
    Private Sub ctrlAngSelector_NewAngleAdded(ByVal angle As Single) Handles ctrlAngSelector.NewAngleAdded
        If gData.Slice(CDbl(angle)) IsNot Nothing Then Exit Sub
        Dim cur As clsSliceData = gData.Slice(gCurrentAzimuth)
        Dim newSlice As New clsSliceData(angle)
        If cur IsNot Nothing Then
            newSlice.ChartType = cur.ChartType
            newSlice.OriginBitmap = cur.OriginBitmap
            newSlice.RefPnt0 = cur.RefPnt0
            newSlice.RefPnt1 = cur.RefPnt1
            newSlice.RefPnt2 = cur.RefPnt2
            newSlice.RefPntValue1 = cur.RefPntValue1
            newSlice.RefPntValue2 = cur.RefPntValue2
            newSlice.CtrlPntCollection = cur.CtrlPntCollection
        End If
        gData.AddSlice(newSlice)
    End Sub

    Private Sub ctrlAngSelector_AngleRemoved(ByVal angle As Single) Handles ctrlAngSelector.AngleRemoved
        gData.RemoveSlice(angle)
        ' After the slice is dropped, the angle the compass now selects becomes the current
        ' azimuth.
        SelectCurrent()
    End Sub

    Private Sub ctrlAngSelector_SelectedAzimuthAngleChanged() Handles ctrlAngSelector.SelectedAzimuthAngleChanged
        mCBOEVENT = False
        ' The index is copied only when the combo box has that many entries. The flag is then set
        ' to True outright, not restored.
        If ctrlAngSelector.SelectedID < CBox_AziAngle.Items.Count Then CBox_AziAngle.SelectedIndex = ctrlAngSelector.SelectedID
        mCBOEVENT = True
        SelectCurrent()
    End Sub

    Private Sub SelectCurrent()
        ' gCurrentAzimuth is set before the editor and preview refresh, and a later NewAngleAdded
        ' copies the slice at this azimuth.
        gCurrentAzimuth = CDbl(ctrlAngSelector.GetSelectAngle())
        frmAngularEditor.UpdateAngEditor()
        frmAngularEditor.UpdateFrm3DViewer()
    End Sub

    Private Sub CBox_AziAngle_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBox_AziAngle.SelectedIndexChanged
        If mCBOEVENT = False Then Exit Sub
        ' Combo index and compass ID match by position, because UpdateCBoxSelector lists GetAngles
        ' in order.
        ctrlAngSelector.SelectedID = CBox_AziAngle.SelectedIndex
    End Sub

    Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim ang As Single
        ' Only angles strictly between 0 and 180 are taken. Text that does not parse, or 0 or 180,
        ' leaves everything unchanged.
        If Not Single.TryParse(txtNewAngle.Text, ang) OrElse ang <= 0 OrElse ang >= 180 Then Exit Sub
        ctrlAngSelector.AddAngle(ang)
        UpdateCBoxSelector()
        ' The new angle is found by its position in GetAngles, so the compass selects it wherever
        ' it is sorted.
        ctrlAngSelector.SelectedID = Array.IndexOf(ctrlAngSelector.GetAngles(), ang)
    End Sub

    ''' <summary>
    ''' Azimuth 0, the first entry, is never removed.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If ctrlAngSelector.SelectedID = 0 Then Exit Sub
        ' The angle to delete is read back from the combo box text with CSng.
        ctrlAngSelector.DeleteAngle(CSng(CBox_AziAngle.Text))
        UpdateCBoxSelector()
    End Sub
End Class
