Imports System.IO
Imports MathTool.clsFitting

''' <summary>
''' Export to SollaTor: writes the Ex, A and Em curves of frmMain as a fluorescence property file
''' (the host's property-file layout: a header of name/value lines, then one tab table per data
''' table of its database, excitation rows with absorption and excitation relative to the peak
''' molar extinction, emission rows relative to their peak) and has the host import it.
''' </summary>
Public Class frmFluExport

    Private Sub frmFluExport_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim x() As Double = Nothing, y() As Double = Nothing
        frmMain.wbA.ExportSplinePntXYArray(x, y, -1)
        If y IsNot Nothing Then txtPeakExt.Text = y.Max().ToString(Globalization.CultureInfo.InvariantCulture)
    End Sub

    Private Sub btnExport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnExport.Click
        SaveFileDialog1.Filter = "Fluorescence Property File(*.txt)|*.txt"
        If SaveFileDialog1.ShowDialog() = DialogResult.Cancel Then Exit Sub
        WritePropertyFile(SaveFileDialog1.FileName)
        If ImportToSollaTor(SaveFileDialog1.FileName) Then Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Friend Sub WritePropertyFile(ByVal fName As String)
        Dim xEx() As Double = Nothing, yEx() As Double = Nothing, xAb() As Double = Nothing, yAb() As Double = Nothing
        Dim xEm() As Double = Nothing, yEm() As Double = Nothing
        frmMain.wbEx.ExportSplinePntXYArray(xEx, yEx, -1)
        frmMain.wbA.ExportSplinePntXYArray(xAb, yAb, -1)
        frmMain.wbEm.ExportSplinePntXYArray(xEm, yEm, -1)

        Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        Dim Peak As Double = MathTool.GeneralTool._CDbl(txtPeakExt.Text)
        Dim EmPeak As Double = yEm.Max()
        Dim T As String = txtTemperature.Text
        Using sw As New StreamWriter(fName)
            sw.WriteLine("SollaTor Fluorescence Property Data")
            sw.WriteLine("Data generated at " & Now.ToString)
            sw.WriteLine("")
            sw.WriteLine("Name" & vbTab & txtName.Text)
            sw.WriteLine("Catalog" & vbTab & txtCatalog.Text)
            sw.WriteLine("Description" & vbTab & txtDescription.Text)
            sw.WriteLine("PeakExtinction" & vbTab & txtPeakExt.Text)
            sw.WriteLine("QuantumEfficiency" & vbTab & txtQE.Text)
            sw.WriteLine("")
            sw.WriteLine("Table_Excitation_Data")
            sw.WriteLine("Temperature" & vbTab & "Wavelength" & vbTab & "RelativeAbsorption" & vbTab & "RelativeExcitation")
            For i As Integer = 0 To UBound(xEx)
                Dim ab As Double = Math.Max(Interpolation(xAb, yAb, xEx(i)), 0)
                sw.WriteLine(String.Format(inv, "{0}{1}{2}{1}{3}{1}{4}", T, vbTab, xEx(i), ab / Peak, Math.Max(yEx(i), 0) / Peak))
            Next
            sw.WriteLine("")
            sw.WriteLine("Table_Emission_Data")
            sw.WriteLine("Temperature" & vbTab & "Wavelength" & vbTab & "RelativeEmission")
            For i As Integer = 0 To UBound(xEm)
                sw.WriteLine(String.Format(inv, "{0}{1}{2}{1}{3}", T, vbTab, xEm(i), Math.Max(yEm(i), 0) / EmPeak))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Has SollaTor (launched or attached) import the property file into its database.
    ''' </summary>
    Friend Function ImportToSollaTor(ByVal fName As String) As Boolean
        Dim TP As clsTPBasicClass.clsTPBasicClass
        Try
            TP = New clsTPBasicClass.clsTPBasicClass(True, True)
        Catch ex As Exception
            MsgBox("Unable to launch SollaTor, exporting terminated!", , "Error")
            Return False
        End Try
        Dim st As Long = My.Computer.Clock.TickCount
        Do Until clsTPBasicClass.clsTPBasicClass.IsSimulatorExist() Or (My.Computer.Clock.TickCount - st > 5000)
            My.Application.DoEvents()
        Loop
        TP.ImportDataBase(fName)
        Return True
    End Function
End Class
