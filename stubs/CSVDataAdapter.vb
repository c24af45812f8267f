' Stand-in for OpenNETCF.Data.CSV.CSVDataAdapter: Update writes one table of a DataSet to the file
' as CSV, one line a row in table order.
Imports System.IO
Imports System.Text

Namespace OpenNETCF.Data.CSV
    Public Class CSVDataAdapter
        Private ReadOnly FileName As String

        Public Sub New(ByVal fileName As String)
            Me.FileName = fileName
        End Sub

        Public Function Update(ByVal dataSet As DataSet, ByVal tableName As String) As Integer
            Dim table As DataTable = dataSet.Tables(tableName)
            Using writer As New StreamWriter(FileName, False, New UTF8Encoding(False))
                For Each row As DataRow In table.Rows
                    Dim fields(table.Columns.Count - 1) As String
                    For i As Integer = 0 To table.Columns.Count - 1
                        fields(i) = Field(row(i))
                    Next
                    writer.WriteLine(String.Join(",", fields))
                Next
            End Using
            Return table.Rows.Count
        End Function

        ' DBNull is an empty field; a field holding a comma, a quote or a line break is quoted.
        Private Shared Function Field(ByVal value As Object) As String
            If IsDBNull(value) OrElse value Is Nothing Then Return ""
            Dim text As String = Convert.ToString(value)
            If text.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
                Return """" & text.Replace("""", """""") & """"
            End If
            Return text
        End Function
    End Class
End Namespace
