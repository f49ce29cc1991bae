' Stand-in for the COM servers Excel.Application and ADODB.Connection (001 BSDFDataConverter's
' PIDC import): only the members 001 calls, reading the workbook with ExcelDataReader.

Namespace Excel

    Public Class Application
        Public Property Visible As Boolean
        Public ReadOnly Property Workbooks As New Workbooks
        Public Sub Quit()
        End Sub
    End Class

    Public Class Workbooks
        Public Function Open(ByVal FileName As String, Optional ByVal UpdateLinks As Object = Nothing) As Workbook
            Return New Workbook(FileName)
        End Function
    End Class

    Public Class Workbook
        Public ReadOnly Property Sheets As New Sheets

        Friend Sub New(ByVal FileName As String)
            Using s As Stream = File.Open(FileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Using r = ExcelDataReader.ExcelReaderFactory.CreateReader(s)
                    Do
                        Dim Rows As New List(Of Object())
                        While r.Read()
                            Dim v(r.FieldCount - 1) As Object
                            r.GetValues(v)
                            Rows.Add(v)
                        End While
                        Sheets.List.Add(New Worksheet(r.Name, Rows))
                    Loop While r.NextResult()
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' Nothing is saved whatever SaveChanges holds, unlike Excel, which saves when it is True.
        ''' </summary>
        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
        End Sub
    End Class

    Public Class Sheets
        Friend ReadOnly List As New List(Of Worksheet)

        ''' <summary>1-based, in workbook order.</summary>
        Public Function Item(ByVal Index As Integer) As Worksheet
            Return List(Index - 1)
        End Function
    End Class

    Public Class Worksheet
        Public ReadOnly Property Name As String
        Private ReadOnly mRows As List(Of Object())

        Friend Sub New(ByVal Name As String, ByVal Rows As List(Of Object()))
            Me.Name = Name
            mRows = Rows
        End Sub

        ''' <summary>1-based row and column; an empty cell holds Nothing, as in Excel.</summary>
        Public Function Cells(ByVal Row As Integer, ByVal Column As Integer) As Range
            Dim v As Object = Nothing
            If Row <= mRows.Count AndAlso Column <= mRows(Row - 1).Length Then v = mRows(Row - 1)(Column - 1)
            Return New Range With {.Value = If(TypeOf v Is DBNull, Nothing, v)}
        End Function
    End Class

    Public Class Range
        Public Property Value As Object
    End Class

End Namespace

Namespace ADODB

    Public Class Connection
        Private mFile As String

        ''' <summary>Only the DBQ= (workbook path) part of the connection string is used.</summary>
        Public Sub Open(ByVal ConnectionString As String)
            For Each part As String In ConnectionString.Split(";"c)
                If part.Trim().StartsWith("DBQ=", StringComparison.OrdinalIgnoreCase) Then mFile = part.Trim().Substring(4)
            Next
        End Sub

        ''' <summary>The tables schema (adSchemaTables = 20): one table per worksheet, named "sheet$".</summary>
        Public Function OpenSchema(ByVal Schema As Integer) As Recordset
            Return New Recordset(New Excel.Workbook(mFile).Sheets.List.Select(Function(w) CObj(w.Name & "$")).ToArray())
        End Function
    End Class

    Public Class Recordset
        Private ReadOnly mNames() As Object

        Friend Sub New(ByVal Names() As Object)
            mNames = Names
        End Sub

        ''' <summary>The TABLE_NAME field of every row.</summary>
        Public Function GetRows(Optional ByVal Rows As Integer = -1, Optional ByVal Start As Object = Nothing, Optional ByVal Fields As Object = Nothing) As Object()
            ' The arguments are ignored and the result is one-dimensional, whereas ADO's GetRows
            ' returns a two-dimensional array indexed by field, then row.
            Return mNames
        End Function
    End Class

End Namespace
