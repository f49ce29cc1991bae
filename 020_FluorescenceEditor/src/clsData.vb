''' <summary>
''' The four curves of a fluorescence file (.flu): excitation "ex", emission "em", absorption "ab"
''' and the source "src", each kept as a clsSliceData.
''' </summary>
<Serializable()> _
Public Class clsData
    Private mEx As New clsSliceData("ex")
    Private mEm As New clsSliceData("em")
    Private mAb As New clsSliceData("ab")
    Private mSrc As New clsSliceData("src")

    Public Function Slice(ByVal id As String) As clsSliceData
        Select Case id
            Case "ex" : Return mEx
            Case "em" : Return mEm
            Case "ab" : Return mAb
            Case "src" : Return mSrc
        End Select
        Return Nothing
    End Function
End Class
