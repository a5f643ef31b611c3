Imports System.Xml.Linq

''' <summary>Job 3: the register of local measures, from sheet "Реестр МСЗ" to XML and two CSV lists.</summary>
Public Class ExportTests
    ''' <summary>
    ''' The numbering row the sheet must carry after any title rows. Its twenty entries line up with
    ''' the twenty cells of Measure. A row of only "1", "2" and "3" is refused as not matching the
    ''' template, as the last test shows.
    ''' </summary>
    Private Shared ReadOnly Numbering As String() = {"1", "2", "3", "4", "5", "6", "7", "8", "9.1", "9.2", "10.1", "10.2", "10.3", "11", "12.1", "12.2", "12.3", "12.4", "12.5", "13"}
    Private Shared ReadOnly Nslmsz As XNamespace = "urn://egisso-ru/types/local-MSZ/1.0.2"
    Private Shared ReadOnly Pac As XNamespace = "urn://egisso-ru/types/package-RALMERIX/1.0.2"

    ''' <summary>
    ''' Cells of a measure's first row, by column: title, enactment date, an empty cell,
    ''' periodicity, part code, measure code, provision form, NPA level, category name, category
    ''' code, funding source, two numbers, OKTMO, NPA number, date, kind, issuer, a link and the KBK
    ''' code.
    ''' </summary>
    Private Shared Function Measure(ByVal title As String, ByVal categoryCode As String) As String()
        Return {title, "2020-01-15", "", "1", "12.3", "45", "1", "3", "Инвалиды", categoryCode, "1", "100", "0", "12345678", "15-п", "2019-12-01", "Постановление", "Администрация", "http://example.org/npa", "90210030000000000000"}
    End Function

    ''' <summary>A continuation row: column 1 empty, a category, funding source, territory and legal ground.</summary>
    Private Shared Function Continuation(ByVal categoryCode As String, ByVal funding As String, ByVal oktmo As String, ByVal npa As String) As String()
        ' Nineteen cells, so the last column stays empty. Column 1 is empty, which makes the row
        ' extend the measure above it instead of starting a new one.
        Return {"", "", "", "", "", "", "", "", "Категория " & categoryCode, categoryCode, funding, "50", "", oktmo, npa, "2019-12-02", "Решение", "Дума", ""}
    End Function

    ''' <summary>
    ''' Reads back the XML written under the current folder; "0077" and "_005" follow organisation
    ''' 77 and package 5 set by ExportFile. The measures come in document order.
    ''' </summary>
    Private Shared Function Measures() As List(Of XElement)
        Return XDocument.Load(CurDir() & "/XML/0077_10.05.I_005.xml").Descendants(Pac + "localMSZ").ToList()
    End Function

    <Fact>
    Public Sub ExportWritesRegisterAndGuidLists()
        ' A title row comes before the numbering row here, and the second test starts straight
        ' with numbering. A continuation row sits between the two measures.
        Dim messages = Export("Реестр МСЗ", {"Реестр местных мер"}, Numbering, Measure("Мера 1", "0101"), Continuation("0202", "", "", ""), Measure("Мера 2", "0303"))

        ' A successful run of this export shows no message box at all.
        Assert.Empty(messages)
        Dim found = Measures()
        Assert.Equal(2, found.Count)
        Dim first = found(0)
        ' The codes come out zero-padded. Periodicity "1" becomes "01", part "12.3" loses its dot
        ' and becomes "000123", and measure code "45" becomes "0045". The measure codes 1 and 2
        ' follow the order of the measure rows, not any cell.
        Assert.Equal({"1", "Мера 1", "2020-01-15", "01", "000123", "0045", "01", "03", "90210030000000000000"},
                     {"code", "title", "dateEnact", "periodicityCode", "codePartKMSZ", "codeMSZ", "codeProvisionForm", "codeLevelNPA", "KBKCode"}.Select(Function(n) first.Descendants(Nslmsz + n).First().Value))
        ' Category codes are padded to eight digits, so "0101" becomes "00000101". The
        ' continuation's category follows the measure's own.
        Assert.Equal({"00000101", "00000202"}, first.Descendants(Nslmsz + "codeCategoryKMSZ").Select(Function(e) e.Value))
        ' Funding "1" becomes "0001". The element is Single because the continuation's empty
        ' funding cell adds nothing.
        Assert.Equal("0001", first.Descendants(Nslmsz + "codeFundingSource").Single().Value)
        Assert.Equal("12345678", first.Descendants(Nslmsz + "codeOKTMO").Single().Value)
        ' The continuation's date 2019-12-02 is not added, because its NPA number cell is empty.
        Assert.Equal("2019-12-01", first.Descendants(Nslmsz + "date").Single().Value)
        Assert.Equal({"2", "Мера 2"}, {found(1).Element(Nslmsz + "code").Value, found(1).Element(Nslmsz + "title").Value})

        ' Both CSV lists are written in code page 1251, so they must be read back with it for the
        ' Cyrillic text to compare.
        Dim win1251 = Text.Encoding.GetEncoding(1251)
        Dim register = IO.File.ReadAllLines(CurDir() & "/XML/0077_GUID_RALMERIX.csv", win1251)
        ' One header line plus one line per measure.
        Assert.Equal(3, register.Length)
        Assert.StartsWith("Guid;CODE;title;", register(0))
        ' Each register line starts with the measure's ID from the XML, followed by code, title
        ' and date. This ties the CSV back to the XML.
        Assert.StartsWith(first.Element(Nslmsz + "ID").Value & ";1;Мера 1;2020-01-15;", register(1))
        Dim categories = IO.File.ReadAllLines(CurDir() & "/XML/0077_GUID_KMSZ.csv", win1251)
        ' The header plus categories 0101, 0202 and 0303, each listed once.
        Assert.Equal(4, categories.Length)
        Assert.Equal(first.Descendants(Nslmsz + "localCategory").First().Element(Nslmsz + "ID").Value & ";Инвалиды;00000101", categories(1))
    End Sub

    <Fact>
    Public Sub ContinuationRowsAddOnlyNewCodesAndCategoryCodesKeepTheirGuidEvenAsNumbers()
        ' The 0202 continuation brings new funding, OKTMO and NPA values. The 0101 continuation
        ' repeats the measure's own values and adds nothing. "#101" stores the category as the
        ' number 101.
        Export("Реестр МСЗ", Numbering, Measure("Мера 1", "0101"),
               Continuation("0202", "2", "87654321", "16-п"),
               Continuation("0101", "1", "12345678", "15-п"),
               Measure("Мера 2", "#101"))

        Dim found = Measures()
        For Each name In {"localCategory", "fundingSource", "codeOKTMO", "NPA"}
            ' Each group holds exactly the measure's values plus those of the 0202 row.
            Assert.Equal(2, found(0).Descendants(Nslmsz + name).Count())
        Next
        ' Categories inside a measure are numbered 1, 2 in order.
        Assert.Equal({"1", "2"}, found(0).Descendants(Nslmsz + "localCategory").Select(Function(e) e.Element(Nslmsz + "code").Value))
        Dim guidOf = Function(m As XElement) m.Descendants(Nslmsz + "localCategory").First().Element(Nslmsz + "ID").Value
        ' 101 pads to "00000101", the same as "0101", so both measures share one category GUID.
        Assert.Equal(guidOf(found(0)), guidOf(found(1)))
        ' The header plus only two distinct categories.
        Assert.Equal(3, IO.File.ReadAllLines(CurDir() & "/XML/0077_GUID_KMSZ.csv").Length)
    End Sub

    <Fact>
    Public Sub ExportAfterOneThatFailedMidwayWritesOnlyItsOwnMeasures()
        Dim path As String = IO.Path.Combine(EnterNewFolder(), "book.xlsx")
        SaveXlsx(path, "Реестр МСЗ", {Numbering, Measure("Мера 1", "0101")})
        ' The folder must exist before the category list can be created and held open.
        IO.Directory.CreateDirectory(CurDir() & "/XML")
        Using form As New frmMain()
            ' OnLoad is invoked directly because the form is never shown.
            CallHidden(form, "OnLoad", EventArgs.Empty)
            ' FileShare.None keeps the export from writing the category list, so that run fails
            ' partway through.
            Using IO.File.Open(CurDir() & "/XML/0077_GUID_KMSZ.csv", IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.None)
                Assert.ThrowsAny(Of Exception)(Function() ExportFile(form, path))
            End Using
            ' A second run on the same form, after the lock is released, succeeds without a
            ' message.
            Assert.Empty(ExportFile(form, path))
        End Using
        ' Only code "1" is expected. Nothing left over from the failed run is repeated or
        ' renumbered.
        Assert.Equal({"1"}, Measures().Select(Function(m) m.Element(Nslmsz + "code").Value))
        Assert.Equal(2, IO.File.ReadAllLines(CurDir() & "/XML/0077_GUID_RALMERIX.csv").Length)
    End Sub

    <Fact>
    Public Sub ExportStopsWithMessageOnOtherSheetNameOrMissingNumberingRow()
        Assert.Equal({"Первый листом не найден с именем ""Реестр МСЗ"""}, Export("Лист1", Numbering, Measure("Мера 1", "0101")))
        ' The sheet-name check happens before anything is written, so no XML folder appears.
        Assert.False(IO.Directory.Exists(CurDir() & "/XML"))

        ' A three-entry numbering row fails the template check.
        Assert.Equal({"Структура таблицы не соответствует шаблону"}, Export("Реестр МСЗ", {"1", "2", "3"}, Measure("Мера 1", "0101")))
        Assert.False(IO.Directory.Exists(CurDir() & "/XML"))
    End Sub
End Class
