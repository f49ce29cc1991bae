''' <summary>
''' Dialog that loads a bmp or jpg, previews it and gathers a normalization maximum and an invert
''' flag, which the caller reads from the public fields after the dialog closes. Browse only fills
''' the file name box; Load checks that the file exists, builds a Bitmap, shows a clone in the
''' preview, and disposes the previous bitmap and preview only after the new ones are set. It then
''' lists width, height, pixel format without its first six characters (Format24bppRgb shows as
''' 24bppRgb) and file size in bytes. OK keeps the dialog open if the maximum doesn't parse, else
''' sets DialogResult OK; OK never checks that an image was loaded.
''' </summary>
Public Class dlgImportBMP

    Public LoadedBitmap As Bitmap
    Public MaxValue As Double = 1.0#
    Public Invert As Boolean = False

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            MaxValue = Double.Parse(Me.txtMaxValue.Text)
        Catch ex As Exception
            MsgBox("The normalization value is not a valid number, please re-input", MsgBoxStyle.OkOnly, "Error")
            Exit Sub
        End Try
        Invert = Me.chkInvert.Checked
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Me.OpenFileDialog1.Filter = "Image files|*.bmp;*.jpg"
        Me.OpenFileDialog1.Multiselect = False
        If Me.OpenFileDialog1.ShowDialog = DialogResult.Cancel Then Exit Sub
        Me.txtFileName.Text = OpenFileDialog1.FileName
    End Sub

    Private Sub btnLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoad.Click
        If Not My.Computer.FileSystem.FileExists(Me.txtFileName.Text) Then
            MsgBox("The assigned file is not existing, please check it", MsgBoxStyle.OkOnly, "Error")
            Exit Sub
        End If

        Dim NewBitmap As Bitmap
        Try
            NewBitmap = New System.Drawing.Bitmap(Me.txtFileName.Text)
        Catch ex As Exception
            MsgBox("The assigned file is not a valid image, please check it", MsgBoxStyle.OkOnly, "Error")
            Exit Sub
        End Try
        Dim OldBitmap As Bitmap = Me.LoadedBitmap
        Dim OldPreview As Image = Me.picPreview.Image
        Me.LoadedBitmap = NewBitmap
        Me.picPreview.Image = LoadedBitmap.Clone
        If OldPreview IsNot Nothing Then OldPreview.Dispose()
        If OldBitmap IsNot Nothing Then OldBitmap.Dispose()

        Dim FileInfo As String = ""
        Dim strReturn As String = vbCrLf
        FileInfo &= "Width:" & Me.LoadedBitmap.Width.ToString & strReturn
        FileInfo &= "Height:" & Me.LoadedBitmap.Height.ToString & strReturn
        FileInfo &= "PixelFormat:" & Mid(Me.LoadedBitmap.PixelFormat.ToString, 7) & strReturn
        FileInfo &= "File Size:" & My.Computer.FileSystem.GetFileInfo(Me.txtFileName.Text).Length.ToString
        Me.txtFileInfo.Text = FileInfo

    End Sub
End Class
