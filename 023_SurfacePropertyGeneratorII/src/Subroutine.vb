Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Partial Module Subroutine
    ''' <summary>
    ''' Writes the design as a .spg file: gData (all slices), the spectrum points, the spectral type
    ''' and the angular type, in that order, through one BinaryFormatter stream.
    ''' </summary>
    Public Sub SaveFile(ByVal fName As String)
        Using fs As New FileStream(fName, FileMode.Create)
            Dim bf As New BinaryFormatter
            bf.Serialize(fs, gData)
            bf.Serialize(fs, frmWavelengthList.ctrlSpectrum.GetAllData())
            bf.Serialize(fs, frmWavelengthList.mSpectralType)
            bf.Serialize(fs, frmAngularEditor.mAngularType)
        End Using
    End Sub

    ''' <summary>
    ''' Reads a .spg file written by SaveFile and shows it: azimuth 0 in the editor, the slices on the
    ''' compass, the spectrum in the list, and the candela preview.
    ''' </summary>
    Public Sub LoadFile(ByVal fName As String)
        Dim spectrum() As PointF
        Using fs As New FileStream(fName, FileMode.Open, FileAccess.Read)
            Dim bf As New BinaryFormatter
            bf.Binder = New SpgBinder
            gData = CType(bf.Deserialize(fs), clsSphereData)
            spectrum = CType(bf.Deserialize(fs), PointF())
            frmWavelengthList.mSpectralType = CType(bf.Deserialize(fs), ctrlSpectrumDisplay.ctrlSpectrumDisplay.SpectrumType)
            frmAngularEditor.mAngularType = CType(bf.Deserialize(fs), frmAngularEditor.AngularType)
        End Using
        gCurrentAzimuth = 0
        With frmAngSelector
            .ctrlAngSelector.ClearAngles()
            For Each a As Double In gData.GetAzimuth()
                .ctrlAngSelector.AddAngle(CSng(a))
            Next
            .UpdateCBoxSelector()
        End With
        frmAngularEditor.UpdateAngEditor()
        ' The combo boxes show the loaded types. Their handlers find the type already set and run no
        ' preset; the editor is locked as a preset locks it.
        With frmAngularEditor
            .cboAngularType.SelectedItem = .mAngularType.ToString()
            Dim editable As Boolean = (.mAngularType = frmAngularEditor.AngularType.Table)
            .AngEditor.Enabled = editable
            .GroupBox1.Enabled = editable
            frmAngSelector.Enabled = editable
        End With
        With frmWavelengthList
            .cboSpectrumType.SelectedIndex = CInt(.mSpectralType)
            ' Labels and layout of the type. The points its preset makes are replaced just below.
            .SpectralTypeChange(.mSpectralType)
            .ctrlSpectrum.ClearData()
            If spectrum IsNot Nothing Then
                For Each p As PointF In spectrum
                    .ctrlSpectrum.AddData(p)
                Next
            End If
            .mdgvEventEnabled = False
            .UpdatedgvWVs()
            .mdgvEventEnabled = True
            .UpdatePBcolor()
        End With
        frmAngularEditor.UpdateFrm3DViewer()
    End Sub

    ''' <summary>
    ''' Lets LoadFile read only the types a saved .spg holds: the slices with their points,
    ''' pictures and candela table, the spectrum, the two types, and the culture that a VB
    ''' Collection keeps with its items. A file holding any other type is refused with a
    ''' SerializationException.
    ''' </summary>
    Private Class SpgBinder
        Inherits System.Runtime.Serialization.SerializationBinder

        Private Shared ReadOnly Allowed() As Type = {GetType(clsSphereData), GetType(clsSliceData), GetType(MathTool.clsCandelaDistribute), _
            GetType(Collection), GetType(ctlChartClicker.ctlChartClicker.clsDataPnt), GetType(ctlChartClicker.ctlChartClicker.ChartMode), _
            GetType(ctrlSpectrumDisplay.ctrlSpectrumDisplay.SpectrumType), GetType(frmAngularEditor.AngularType), GetType(Bitmap), GetType(PointF)}

        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            For Each t As Type In Allowed
                If t.FullName = typeName Then Return t
            Next
            If typeName.StartsWith("System.Globalization.") Then
                Dim g As Type = GetType(Globalization.CultureInfo).Assembly.GetType(typeName)
                If g IsNot Nothing Then Return g
            End If
            Throw New System.Runtime.Serialization.SerializationException("A .spg file does not hold " & typeName)
        End Function
    End Class
End Module
