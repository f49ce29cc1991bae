''' <summary>
''' File > Preference: edits the fitting and import preferences kept in GlobalVariables.
''' </summary>
Public Class frmPreference
    Inherits Form

    ''' <summary>
    ''' Holds gPrefBetaSampleNumber while the dialog is open; its label gives 0 as "all".
    ''' </summary>
    Friend WithEvents NUD_BetaSample As NumericUpDown
    ''' <summary>
    ''' Stands for gPrefABgErrorScale, which is kept as a number rather than a flag.
    ''' </summary>
    Friend WithEvents CB_LogError As CheckBox
    Friend WithEvents NUD_Scaling As NumericUpDown
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button

    Public Sub New()
        ' DecimalPlaces is left at its default of 0, so only whole sample counts from 0 to
        ' 1,000,000 can be entered.
        NUD_BetaSample = New NumericUpDown With {.Minimum = 0, .Maximum = 1000000, .Location = New Point(210, 10), .Width = 100}
        CB_LogError = New CheckBox With {.Text = "ABg fitting error in log scale", .AutoSize = True, .Location = New Point(10, 42)}
        ' The minimum of 0.000001 keeps the scaling factor above zero, and six decimal places let
        ' the smallest step reach that minimum.
        NUD_Scaling = New NumericUpDown With {.Minimum = 0.000001D, .Maximum = 1000000, .DecimalPlaces = 6, .Location = New Point(210, 70), .Width = 100}
        OK_Button = New Button With {.Text = "OK", .Location = New Point(154, 104), .DialogResult = DialogResult.OK}
        ' Cancel runs no handler of this form, so the globals keep the values they had when the
        ' dialog opened.
        Cancel_Button = New Button With {.Text = "Cancel", .Location = New Point(235, 104), .DialogResult = DialogResult.Cancel}
        Controls.AddRange(New Control() {New Label With {.Text = "Beta sample number (0 = all):", .AutoSize = True, .Location = New Point(10, 12)}, NUD_BetaSample, CB_LogError,
                          New Label With {.Text = "Data scaling factor (LTW):", .AutoSize = True, .Location = New Point(10, 72)}, NUD_Scaling, OK_Button, Cancel_Button})
        AcceptButton = OK_Button
        CancelButton = Cancel_Button
        ClientSize = New Size(320, 136)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False : MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        Text = "Preference"
    End Sub

    Private Sub frmPreference_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        NUD_BetaSample.Value = gPrefBetaSampleNumber
        ' Any nonzero stored scale shows as checked, so a stored 2 also reads as log scale.
        CB_LogError.Checked = (gPrefABgErrorScale <> 0)
        NUD_Scaling.Value = CDec(gData_ScalingFactor)
    End Sub

    ''' <summary>
    ''' The globals change only here, so edits take effect only when OK is pressed.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
        gPrefBetaSampleNumber = CInt(NUD_BetaSample.Value)
        ' Log scale is written back as 1 and linear as 0, whatever nonzero value was stored
        ' before.
        gPrefABgErrorScale = If(CB_LogError.Checked, 1, 0)
        gData_ScalingFactor = CDbl(NUD_Scaling.Value)
        Close()
    End Sub
End Class
