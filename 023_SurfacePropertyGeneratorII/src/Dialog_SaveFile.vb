Imports System.IO

''' <summary>
''' Exports the design as the host's surface-source property text file: tabulated spectrum
''' (spectral type 3) and tabulated angular data (angular type 4), one row per wavelength, polar
''' and azimuth angle in degrees, valued candela times the spectral weight.
''' </summary>
Public Class Dialog_SaveFile

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        gData.MakeCandela()
        If gData.Candela Is Nothing Then
            MsgBox("The beam shape profile needs at least three control points.", MsgBoxStyle.OkOnly, "Export")
            Exit Sub
        End If
        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub
        WriteSourceFile(SaveFileDialog1.FileName, txtCatalog.Text, txtName.Text, txtDescription.Text, frmWavelengthList.ctrlSpectrum.GetAllData())
        Me.Hide()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Hide()
    End Sub

    Public Sub WriteSourceFile(ByVal fName As String, ByVal CatalogName As String, ByVal PropertyName As String, ByVal Description As String, ByVal Spectrum() As PointF)
        Dim c As MathTool.clsCandelaDistribute = gData.Candela
        Using sw As New StreamWriter(fName)
            sw.WriteLine("SollaTor Surface Source Property Data")
            sw.WriteLine("Data generated at " & Now.ToString)
            sw.WriteLine("Name" & vbTab & PropertyName)
            sw.WriteLine("Catalog" & vbTab & CatalogName)
            sw.WriteLine("Description" & vbTab & Description)
            sw.WriteLine("Spectral Type 3")
            sw.WriteLine("Angular Type 4")
            sw.WriteLine("")
            sw.WriteLine("Temperature" & vbTab & "Wavelength" & vbTab & "Polar" & vbTab & "Azimuth" & vbTab & "Value")
            For Each p As PointF In Spectrum
                For i As Integer = 0 To c.AxisTheta.Length - 1
                    For j As Integer = 0 To c.AxisPhi.Length - 1
                        ' A dot is the decimal separator whatever the current culture.
                        sw.WriteLine(Replace("300" & vbTab & CStr(p.X) & vbTab & CStr(c.AxisTheta(i) * 180 / Math.PI) & vbTab & _
                                             CStr(c.AxisPhi(j) * 180 / Math.PI) & vbTab & CStr(p.Y * c.AngularTable(i, j)), ",", "."))
                    Next
                Next
            Next
        End Using
    End Sub
End Class
