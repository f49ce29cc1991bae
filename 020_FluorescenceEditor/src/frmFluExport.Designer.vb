<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFluExport
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtCatalog = New System.Windows.Forms.TextBox
        Me.txtName = New System.Windows.Forms.TextBox
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.txtPeakExt = New System.Windows.Forms.TextBox
        Me.txtQE = New System.Windows.Forms.TextBox
        Me.txtTemperature = New System.Windows.Forms.TextBox
        Me.btnExport = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.SuspendLayout()
        Dim Labels() As String = {"Catalog:", "Property Name:", "Description:", "Peak Molar Extinction:", "Quantum Efficiency:", "Temperature:"}
        Dim Boxes() As System.Windows.Forms.TextBox = {Me.txtCatalog, Me.txtName, Me.txtDescription, Me.txtPeakExt, Me.txtQE, Me.txtTemperature}
        Dim Texts() As String = {"Fluorescence", "", "", "1", "1", "25"}
        For i As Integer = 0 To 5
            Dim lbl As New System.Windows.Forms.Label
            lbl.AutoSize = True
            lbl.Location = New System.Drawing.Point(12, 15 + 28 * i)
            lbl.Text = Labels(i)
            Me.Controls.Add(lbl)
            Boxes(i).Location = New System.Drawing.Point(150, 12 + 28 * i)
            Boxes(i).Size = New System.Drawing.Size(220, 21)
            Boxes(i).Text = Texts(i)
            Me.Controls.Add(Boxes(i))
        Next
        '
        'btnExport
        '
        Me.btnExport.Location = New System.Drawing.Point(214, 186)
        Me.btnExport.Size = New System.Drawing.Size(75, 25)
        Me.btnExport.Text = "Export"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(295, 186)
        Me.btnCancel.Size = New System.Drawing.Size(75, 25)
        Me.btnCancel.Text = "Cancel"
        '
        'frmFluExport
        '
        Me.AcceptButton = Me.btnExport
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(384, 223)
        Me.Controls.Add(Me.btnExport)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFluExport"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Export to SollaTor"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents txtCatalog As System.Windows.Forms.TextBox
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents txtPeakExt As System.Windows.Forms.TextBox
    Friend WithEvents txtQE As System.Windows.Forms.TextBox
    Friend WithEvents txtTemperature As System.Windows.Forms.TextBox
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
End Class
