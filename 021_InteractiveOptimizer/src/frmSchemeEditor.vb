''' <summary>
''' Lets the user edit a scheme as text and hands the result back through the public FinalScheme
''' field. The caller sets FinalScheme before showing the form, and the Shown handler copies it into
''' the text box. Apply writes the edited text back before closing, while Discard closes and leaves
''' FinalScheme as it was. Every text change recolors every line: first all black, then each matched
''' pair of parentheses red.
''' </summary>
Public Class frmSchemeEditor

    Public FinalScheme As String = ""
    Dim mLnID As Integer = -1
    Private mLastKey As Char
    Private Sub btnDiscard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDiscard.Click
        Me.Close()
    End Sub


    Private Sub frmSchemeEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        FinalScheme = RichTextBox1.Text
        Me.Close()
    End Sub

    Private Sub frmSchemeEditor_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        RichTextBox1.Font = New Font("Tahoma", 12, FontStyle.Regular)
        ' Assigning the text raises TextChanged, so the loaded scheme gets its parentheses colored
        ' straight away.
        RichTextBox1.Text = FinalScheme
    End Sub

   
    Private Sub RichTextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles RichTextBox1.KeyPress
        mLastKey = e.KeyChar
    End Sub

    Private Sub RichTextBox1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RichTextBox1.SelectionChanged
        mLnID = RichTextBox1.GetLineFromCharIndex(RichTextBox1.SelectionStart)
    End Sub

    Private Sub RichTextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RichTextBox1.TextChanged
        If RichTextBox1.Lines.Length = 0 Then Exit Sub
        For LnID As Integer = 0 To RichTextBox1.Lines.Length - 1
            MarkParenthesis(LnID)
        Next
    End Sub

    ''' <summary>
    ''' Pairs parentheses within one line only, using a stack of 1-based positions: in "a(b(c)d)"
    ''' the ")" at 6 pops 4 and the ")" at 8 pops 2. An unmatched ")" and any "(" left on the stack
    ''' stay black.
    ''' </summary>
    Private Sub MarkParenthesis(ByVal LnID As Integer)
        Dim SelStart0 As Integer = RichTextBox1.SelectionStart
        If RichTextBox1.Lines.Length = 0 Then Exit Sub
        Dim ln As String = RichTextBox1.Lines(LnID)
        Dim charID As Integer = 0
        For i As Integer = 0 To LnID - 1
            charID += RichTextBox1.Lines(i).Length + 1
        Next
        RichTextBox1.SelectionStart = charID
        RichTextBox1.SelectionLength = ln.Length
        RichTextBox1.SelectionColor = Color.Black
        Dim myStack As New Stack
        For j As Integer = 1 To ln.Length
            If Mid(ln, j, 1) = "(" Then
                myStack.Push(j)
            ElseIf Mid(ln, j, 1) = ")" Then
                If myStack.Count > 0 Then
                    Dim v0 As Integer = CInt(myStack.Pop)
                    ' Positions from Mid are 1-based, hence the minus one to get the box's 0-based
                    ' index.
                    RichTextBox1.SelectionStart = charID + v0 - 1
                    RichTextBox1.SelectionLength = 1
                    RichTextBox1.SelectionColor = Color.Red
                    RichTextBox1.SelectionStart = charID + j - 1
                    RichTextBox1.SelectionLength = 1
                    RichTextBox1.SelectionColor = Color.Red
                End If
            End If
        Next
        ' Coloring moved the selection, so the caret is put back and the typing color reset to
        ' black.
        RichTextBox1.SelectionStart = SelStart0
        RichTextBox1.SelectionLength = 0
        RichTextBox1.SelectionColor = Color.Black

    End Sub
    
End Class
