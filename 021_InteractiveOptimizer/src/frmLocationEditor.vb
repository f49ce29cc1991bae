''' <summary>
''' The region of a map an operand is scored on: a rectangle given as fractions of the map
''' width and height from its top-left corner, kept in SelectedRegion as "left,top,right,bottom".
''' "" is the whole map. OperationMode 1 sums the flux in it, 0 averages the colour.
''' </summary>
Public Class frmLocationEditor
    Inherits System.Windows.Forms.Form

    Public SelectedRegion As String = ""
    Private mOperationMode As Integer = 0
    Private txtEdge(3) As TextBox
    Friend WithEvents btnWhole As Button
    Friend WithEvents btnOK As Button

    Public Sub New()
        Dim names() As String = {"Left", "Top", "Right", "Bottom"}
        For i As Integer = 0 To 3
            Controls.Add(New Label With {.Text = names(i), .Location = New Point(12, 15 + 28 * i), .AutoSize = True})
            txtEdge(i) = New TextBox With {.Location = New Point(70, 12 + 28 * i), .Width = 80}
            Controls.Add(txtEdge(i))
        Next
        btnWhole = New Button With {.Text = "Whole map", .Location = New Point(12, 128), .Size = New Size(80, 26)}
        btnOK = New Button With {.Text = "OK", .Location = New Point(100, 128), .Size = New Size(80, 26)}
        Controls.AddRange(New Control() {btnWhole, btnOK})
        ClientSize = New Size(192, 166)
        Reset()
    End Sub

    Public Property OperationMode() As Integer
        Get
            Return mOperationMode
        End Get
        Set(ByVal value As Integer)
            mOperationMode = value
            Text = If(value = 1, "Flux region", "Colour region")
        End Set
    End Property

    ''' <summary>
    ''' Back to the whole map.
    ''' </summary>
    Public Sub Reset()
        SelectedRegion = ""
        Dim v() As String = {"0", "0", "1", "1"}
        For i As Integer = 0 To 3
            txtEdge(i).Text = v(i)
        Next
    End Sub

    Private Sub frmLocationEditor_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        Dim v() As String = SelectedRegion.Split(","c)
        If v.Length <> 4 Then Exit Sub
        For i As Integer = 0 To 3
            txtEdge(i).Text = CStr(Val(v(i)))
        Next
    End Sub

    Private Sub btnWhole_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnWhole.Click
        Reset()
        Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Dim v(3) As String
        For i As Integer = 0 To 3
            If Not IsNumeric(txtEdge(i).Text) Then
                MsgBox("Enter four numbers between 0 and 1.", MsgBoxStyle.OkOnly, "Error")
                Exit Sub
            End If
            v(i) = CDbl(txtEdge(i).Text).ToString(Globalization.CultureInfo.InvariantCulture)
        Next
        SelectedRegion = String.Join(",", v)
        Close()
    End Sub
End Class
