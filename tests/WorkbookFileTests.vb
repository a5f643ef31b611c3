''' <summary>Jobs 3 and 6: which files the export takes as workbooks.</summary>
Public Class WorkbookFileTests
    <Fact>
    Public Sub WorkbookIsTakenWhateverTheCaseOfItsExtensionAndAnyOtherFileIsRefusedWithMessage()
        ' An upper-case extension is still accepted.
        Dim workbook As String = IO.Path.Combine(EnterNewFolder(), "book.XLSX")
        SaveXlsx(workbook, "Лист1", {({"1"})})
        Dim other As String = IO.Path.Combine(CurDir(), "book.txt")
        IO.File.WriteAllText(other, "1")
        Using form As New frmMain()
            CallHidden(form, "OnLoad", EventArgs.Empty)
            ' Reaching the sheet-name message shows the .XLSX file was opened as a workbook.
            Assert.StartsWith("Первый листом не найден с именем", ExportFile(form, workbook).Single())
            ' Any other extension gets this single message instead.
            Assert.Equal({"Файл не является книгой Excel (*.xls, *.xlsx)"}, ExportFile(form, other))
        End Using
    End Sub
End Class
