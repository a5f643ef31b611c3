Imports System.Xml.Linq

''' <summary>Job 6: the assignment facts, from sheet "Формат" to XML.</summary>
Public Class ExportTests
    ''' <summary>
    ''' The heading row, 53 cells wide, matching the width of a fact row.
    ''' </summary>
    Private Shared Function Headings() As String()
        Return Enumerable.Range(1, 53).Select(Function(n) "Графа " & n).ToArray()
    End Function

    ''' <summary>
    ''' Only twenty numbers, although a fact row spans 53 columns.
    ''' </summary>
    Private Shared Function Numbering() As String()
        Return Enumerable.Range(1, 20).Select(Function(n) CStr(n)).ToArray()
    End Function

    ''' <summary>
    ''' A fact row with a money form; changes come in pairs of a sheet column (counted from 1, as
    ''' in the code's FirstCol + n) and its new text.
    ''' </summary>
    Private Shared Function Fact(ByVal number As String, ParamArray changes() As Object) As String()
        ' The base row, by 1-based column: 1 number; 2 OSZ code; 3–16 the receiver (SNILS, names,
        ' gender, birth, document type 12, series 13, number 14, date, issuer 16); 17–30 the
        ' reason person, with document columns 26–30; 31–36 the LMSZ and category IDs, dates and
        ' usingSign; 38 the money amount; 39–53 empty.
        Dim row As String() = {number, "0150", "12345678901", "Иванов", "Иван", "Иванович", "Male", "1980-05-01", "Москва", "", "1",
                               "1", "45 01", "123456", "2005-06-01", "ОВД района",
                               "10987654321", "Иванова", "Мария", "", "Female", "2010-02-03", "", "", "1",
                               "5", "IV-АБ", "654321", "2010-03-01", "ЗАГС",
                               "lmsz-guid", "category-guid", "2020-01-10", "2020-02-01", "", "false", "",
                               "1500.50", "", "", "", "", "", "", "", "", "", "", "", "", "", "", ""}
        ' The changes must come in pairs. Each column number is turned into a 0-based index before
        ' its text is written.
        For i As Integer = 0 To changes.Length - 1 Step 2
            row(CInt(changes(i)) - 1) = CStr(changes(i + 1))
        Next
        Return row
    End Function

    Private Shared ReadOnly Smev As XNamespace = "urn://x-artefacts-smev-gov-ru/supplementary/commons/1.0.1"
    Private Shared ReadOnly Prsn As XNamespace = "urn://egisso-ru/types/prsn-info/1.0.1"
    Private Shared ReadOnly Af As XNamespace = "urn://egisso-ru/types/assignment-fact/1.0.1"

    Private Shared Function Facts() As List(Of XElement)
        Return XDocument.Load(CurDir() & "/XML/0077_10.06.S_005_Pers.xml").Descendants(XName.Get("fact", "urn://egisso-ru/types/package-RAF/1.0.1")).ToList()
    End Function

    ''' <summary>The document inside the IdentityDoc under person, with series/number, or "none".</summary>
    Private Shared Function DocumentOf(ByVal person As XElement) As String
        Dim doc = person.Element(Prsn + "IdentityDoc")
        If doc Is Nothing Then Return "none"
        ' Gives the local name of the only document element, then the series and number. For
        ' example: "PassportRF 4501/123456".
        Return doc.Elements().Single().Name.LocalName & " " & doc.Descendants(Smev + "Series").Single().Value & "/" & doc.Descendants(Smev + "Number").Single().Value
    End Function

    <Fact>
    Public Sub ExportWritesOneFactPerNumberedRowAndReportsTime()
        ' The "Итого" row has only its first cell filled. Two facts are expected from the three
        ' fact rows, in order, and the Fact after "Итого" is not among them.
        Dim messages = Export("Формат", Headings(), Numbering(), Fact("1"), Fact("2", 3, "98765432100", 4, "Петров"), {"Итого"}, Fact("3"))

        Assert.Single(messages)
        ' Unlike the register export, success shows exactly one box, which reports the run time in
        ' seconds.
        Assert.Matches("^Время выполнения выгрузки: [0-9.,]+ сек\.$", messages(0))
        Dim found = Facts()
        Assert.Equal(2, found.Count)
        Dim receiver = found(0).Element(Af + "MSZ_receiver")
        Assert.Equal({"0150", "12345678901", "Иванов", "1980-05-01"}, {found(0).Element(Af + "OSZCode").Value, receiver.Element(Prsn + "SNILS").Value, receiver.Element(Smev + "FamilyName").Value, receiver.Element(Prsn + "BirthDate").Value})
        ' Series "45 01" loses its space, so type 1 gives "PassportRF 4501/123456".
        Assert.Equal("PassportRF 4501/123456", DocumentOf(receiver))
        Dim person = found(0).Element(Af + "reason_persons").Element(Prsn + "prsnInfo")
        Assert.Equal({"10987654321", "Мария"}, {person.Element(Prsn + "SNILS").Value, person.Element(Smev + "FirstName").Value})
        Assert.Equal({"lmsz-guid", "category-guid", "2020-01-10", "2020-02-01", "false", "1500.50"}, {"LMSZID", "categoryID", "decision_date", "dateStart", "usingSign", "amount"}.Select(Function(n) found(0).Descendants(Af + n).Single().Value))
        ' An empty column 35 leaves dateFinish out rather than writing it empty.
        Assert.Null(found(0).Element(Af + "dateFinish"))
        Assert.Equal("Петров", found(1).Element(Af + "MSZ_receiver").Element(Smev + "FamilyName").Value)
    End Sub

    <Fact>
    Public Sub IdentityDocumentFollowsTypeCodeSeriesAndIssuer()
        ' The receiver's type (12), series (13) or issuer (16) varies in facts 1–10. The reason
        ' person's type (26), series (27) or issuer (30) varies in facts 11–13.
        Export("Формат", Headings(), Numbering(),
               Fact("1", 12, "4", 13, "АБ"), Fact("2", 12, "4", 13, "12"),
               Fact("3", 12, "3", 13, "82"), Fact("4", 12, "7", 13, "АБ"),
               Fact("5", 12, "5", 13, "IV-МЮ"), Fact("6", 12, "5", 13, "45"),
               Fact("7", 12, "8"), Fact("8", 12, "9"), Fact("9", 16, "ОВД №5"), Fact("10", 16, "ОВД (район)"),
               Fact("11", 26, "4", 27, "12"), Fact("12", 26, "7", 27, "12"), Fact("13", 30, "ЗАГС/1"))

        Dim found = Facts()
        ' Type 4 with "АБ" is a military passport, but with "12" there is none. A number is padded
        ' to seven digits for types 4, 3 and 8 but not type 5. Issuers "ОВД №5" and "ОВД (район)"
        ' drop the document.
        Assert.Equal({"MilitaryPassport АБ/0123456", "none", "ResidencePermitRF 82/0123456", "none", "BirthCertificate IV-МЮ/123456", "none",
                      "OtherDocument 4501/123456", "none", "none", "none"},
                     found.Take(10).Select(Function(f) DocumentOf(f.Element(Af + "MSZ_receiver"))))
        ' Fact 10 keeps the base birth certificate. Type 7 with series "12" gives a refugee
        ' certificate whose number is padded to seven digits, and issuer "ЗАГС/1" drops it.
        Assert.Equal({"BirthCertificate IV-АБ/654321", "none", "RefugeeCertificate 12/0654321", "none"},
                     found.Skip(9).Select(Function(f) DocumentOf(f.Element(Af + "reason_persons").Element(Prsn + "prsnInfo"))))
    End Sub

    <Fact>
    Public Sub FirstFilledAssignmentFormIsWritten()
        ' Each fact fills a different group of form columns: money 38; natural 39–42; exemption
        ' 44–47; service 49–53. Cells given with "#" are stored as numbers.
        Export("Формат", Headings(), Numbering(),
               Fact("1", 39, "10"),
               Fact("2", 38, "", 39, "10", 40, "#12", 41, "166", 42, "Уголь"),
               Fact("3", 38, "", 39, "10", 41, "166"),
               Fact("4", 38, "", 44, "#50", 46, "#744", 47, "true"),
               Fact("5", 38, "", 49, "#2", 50, "усл", 53, "Уход"),
               Fact("6", 38, "", 44, "#7", 45, "#12", 47, "false"),
               Fact("7", 38, "", 49, "#3", 51, "#796"),
               Fact("8", 38, ""))

        ' Flattens each assignment_info into names, with values on leaf elements. Fact 8 expects
        ' an empty string, so its assignment_info exists but is empty.
        Dim forms = Facts().Select(Function(f) String.Join(" ", f.Element(Af + "assignment_info").Descendants().Select(Function(e) e.Name.LocalName & If(e.HasElements, "", "=" & e.Value))))
        ' Fact 1 has both 38 and 39 filled and gives the money form. Fact 2's measure code 12
        ' leaves out its OKEI 166, which fact 3 keeps.
        Assert.Equal({"monetary_form amount=1500.50",
                      "natural_form amount=10 measuryCode=12 content=Уголь",
                      "natural_form amount=10 OKEICode=166",
                      "exemptionForm amount=50 OKEICode=744 monetization=true",
                      "serviceForm amount=2 measuryCode=усл comment=Уход",
                      "exemptionForm amount=7 measuryCode=12 monetization=false",
                      "serviceForm amount=3 OKEICode=796",
                      ""}, forms)
    End Sub

    <Fact>
    Public Sub ExportStopsWithMessageOnOtherSheetName()
        Assert.Equal({"Первый листом не найден с именем ""Формат"""}, Export("Лист1", Headings(), Numbering(), Fact("1")))
        ' As in the register export, the wrong sheet name stops the run before the XML folder is
        ' created.
        Assert.False(IO.Directory.Exists(CurDir() & "/XML"))
    End Sub
End Class
