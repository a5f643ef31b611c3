' Stand-in for the package ExcelDataReader.DataSet, which no registry here serves. It holds only
' AsDataSet, the one member that both programs call, and is compiled into each of them.
Namespace Global.ExcelDataReader
    Module ExcelDataReaderDataSet
        ''' <summary>
        ''' Copies every sheet into a DataTable named after it, then seeks the reader back to the
        ''' first row of the first sheet.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Function AsDataSet(ByVal reader As IExcelDataReader) As DataSet
            Dim result As New DataSet()
            Do
                Dim table As DataTable = result.Tables.Add(reader.Name)
                For i As Integer = 1 To reader.FieldCount
                    table.Columns.Add(Nothing, GetType(Object))
                Next
                While reader.Read()
                    Dim values(reader.FieldCount - 1) As Object
                    For i As Integer = 0 To values.Length - 1
                        values(i) = reader.GetValue(i)
                    Next
                    table.Rows.Add(values)
                End While
            Loop While reader.NextResult()
            reader.Reset()
            Return result
        End Function
    End Module
End Namespace
