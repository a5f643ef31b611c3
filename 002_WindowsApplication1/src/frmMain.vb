' Converts the sheet named "Формат" in an Excel workbook into an XML package of assignment facts,
' writing one pac:fact per data row. The export button first checks that the chosen file can be
' opened. Export2XML then reopens it by path and finds the data block from a row that holds the
' column numbers 1 to 20. It streams each data row through one XmlTextWriter into an XML folder
' under the current directory. AddIdentityDoc and AddIdentityDocPrav write identity documents from
' the row the reader is on, so they are only called inside that row's fact. Every cell is read as
' FirstCol plus the column number printed in the numbering row.
Imports System.IO
Imports System.Xml
Imports System.Text

Public Class frmMain

    Dim package As Integer = 1
    Dim strCodeOrg As String = "0150"
    ''' <summary>
    ''' package and strCodeOrg only feed this starting value. Export2XML rebuilds XMLFile from the
    ''' two text boxes before it writes anything.
    ''' </summary>
    Dim XMLFile As String = strCodeOrg & "_10.06.S_" & str4Normal(CStr(package), 3) & "_Pers.xml"
    Dim sheetName As String = "Формат"
    ''' <summary>
    ''' A document type code n from 1 to 8 in the sheet picks element arrPassport(n - 1). For
    ''' example, type 1 gives smev:PassportRF and type 8 gives prsn:OtherDocument.
    ''' </summary>
    Dim arrPassport = {"smev:PassportRF", "smev:ForeignPassport", "smev:ResidencePermitRF", "smev:MilitaryPassport", "smev:BirthCertificate", "smev:TemporaryIdentityCardRF", "prsn:RefugeeCertificate", "prsn:OtherDocument"}
    ''' <summary>
    ''' Because FirstCol is -1, FirstCol + n is the zero-based index n - 1, which is the cell under
    ''' label n in the numbering row. For example, FirstCol + 2 reads index 1, the cell numbered
    ''' "2".
    ''' </summary>
    Dim FirstCol As Integer = -1
    Private Sub frmMain_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        Me.btnDePers.Visible = False
        Me.btnDePersMintrud.Visible = False
        Me.btnReNameMintrud.Visible = False

    End Sub

    Private Sub txtCodeOrg_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCodeOrg.KeyPress
        ' Only digits and backspace get through, and a digit is refused once the box already holds
        ' more than 3 characters. Typing stops at 4 digits: with 3 digits the check is 3 > 3,
        ' which is false, so the fourth digit is accepted; with 4 digits it is 4 > 3, so further
        ' digits are refused.
        If (Char.IsDigit(e.KeyChar) = False Or txtCodeOrg.Text.Length > 3) And e.KeyChar <> vbBack Then e.Handled = True

    End Sub

    Private Sub txtCodeOrg_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCodeOrg.LostFocus
        txtCodeOrg.ReadOnly = False

    End Sub

    Private Sub txtCodeOrg_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtCodeOrg.MouseDown
        ' A left click makes the box editable and any other button makes it read-only. It stays
        ' read-only until focus leaves, when LostFocus makes it editable again.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            txtCodeOrg.ReadOnly = False
        Else
            txtCodeOrg.ReadOnly = True
        End If

        ' The caret always moves to the end of the text, with nothing selected.
        txtCodeOrg.SelectionStart = txtCodeOrg.Text.Length
        txtCodeOrg.SelectionLength = 0

    End Sub

    Private Sub txtPackage_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPackage.KeyPress
        ' Same rule as the code box, but the limit is "more than 2", so at most 3 digits can be
        ' typed.
        If (Char.IsDigit(e.KeyChar) = False Or txtPackage.Text.Length > 2) And e.KeyChar <> vbBack Then e.Handled = True

    End Sub

    Private Sub txtPackage_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPackage.LostFocus
        txtPackage.ReadOnly = False
    End Sub

    Private Sub txtPackage_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtPackage.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            txtPackage.ReadOnly = False
        Else
            txtPackage.ReadOnly = True
        End If

        txtPackage.SelectionStart = txtPackage.Text.Length
        txtPackage.SelectionLength = 0

    End Sub


    Private Sub btnExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExport.Click

        'создаем поток
        Dim myStream As Stream = Nothing
        Dim openFileDialog As OpenFileDialog = New OpenFileDialog()
        openFileDialog.InitialDirectory = CurDir()
        openFileDialog.Filter = "Все файлы Excel |*.xls;*.xlsx|Все файлы|*.*"
        openFileDialog.FilterIndex = 1
        openFileDialog.RestoreDirectory = True

        If openFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Try
                ' The file is opened here only to prove it can be read. The stream is closed
                ' before Export2XML opens the same path again.
                myStream = openFileDialog.OpenFile()
                If (myStream IsNot Nothing) Then
                    'Вот здесь  работаем с потоком
                    myStream.Close()
                    ' Any exception thrown inside Export2XML is also caught below and shown in the
                    ' same message box.
                    Export2XML(openFileDialog.FileName)
                End If
            Catch Ex As Exception
                MessageBox.Show("Невозможно прочитать файл с диска." & (ControlChars.Lf & "Ошибка: " & Ex.Message))
            Finally
                If (myStream IsNot Nothing) Then
                    myStream.Close()
                End If
            End Try
        End If

    End Sub

    Private Sub Export2XML(ByVal filePath As String)

        Dim excelReader As Excel.IExcelDataReader
        ' Both stay 0 until the loop finds the numbering row and then the first row after the
        ' data. Zero means "not found yet".
        Dim firstDataRow As Integer
        Dim lastDataRow As Integer

        'создаем поток
        Dim stream As FileStream = File.Open(filePath, FileMode.Open, FileAccess.Read)
        'создаем реадер

        XMLFile = str4Normal(txtCodeOrg.Text, 4) & "_10.06.S_" & str4Normal(txtPackage.Text, 3) & "_Pers.xml"

        ' i is the 1-based sheet row number of the row that Read has just fetched.
        Dim i As Integer = 1

        ' The extension is matched in any case. Any other file is closed again and refused with a
        ' message.
        If filePath.EndsWith(".xls", StringComparison.OrdinalIgnoreCase) Then
            ' The FileStream is opened before the extension test. A file that is neither .xls nor
            ' .xlsx is closed in the Else branch.
            excelReader = Excel.ExcelReaderFactory.CreateBinaryReader(stream)
        ElseIf filePath.EndsWith(".xlsx", StringComparison.OrdinalIgnoreCase) Then
            excelReader = Excel.ExcelReaderFactory.CreateOpenXmlReader(stream)
        Else
            stream.Close()
            MsgBox("Файл не является книгой Excel (*.xls, *.xlsx)", vbExclamation)
            Exit Sub
        End If

        ' Only the name of the sheet the reader starts on is compared. On a mismatch the reader is
        ' closed and no XML file is created.
        If excelReader.Name <> sheetName Then
            excelReader.Close()
            MsgBox("Первый листом не найден с именем """ & sheetName & """", vbExclamation)
            Exit Sub
        End If

        Dim DateStart As Date = Now()
        Dim rowCount As Integer
        ' The row count of the first table is an upper bound for i, both in the export condition
        ' and in the loop's exit test.
        rowCount = excelReader.AsDataSet.Tables(0).Rows.Count
        Dim myData As String = ""
        If System.IO.Directory.Exists(CurDir() & "\XML") = False Then
            MkDir(CurDir() & "\XML")
        End If

        ' The file name comes from the text boxes, so a second export with the same code and
        ' package overwrites the earlier file.
        Dim myXml As New System.Xml.XmlTextWriter(CurDir() & "\XML\" & XMLFile, System.Text.Encoding.GetEncoding("UTF-8"))

        myXml.WriteStartDocument()
        myXml.Formatting = Xml.Formatting.Indented
        myXml.Indentation = 2
        myXml.WriteStartElement("data")

        ' These xmlns attributes declare the pac, smev, egisso, prsn and af prefixes that the
        ' element names written below rely on.
        myXml.WriteAttributeString("xmlns", "urn://egisso-ru/msg/10.06.S/1.0.0")
        myXml.WriteAttributeString("xmlns:pac", "urn://egisso-ru/types/package-RAF/1.0.1")
        myXml.WriteAttributeString("xmlns:smev", "urn://x-artefacts-smev-gov-ru/supplementary/commons/1.0.1")
        myXml.WriteAttributeString("xmlns:egisso", "urn://egisso-ru/types/basic/1.0.2")
        myXml.WriteAttributeString("xmlns:prsn", "urn://egisso-ru/types/prsn-info/1.0.1")
        myXml.WriteAttributeString("xmlns:af", "urn://egisso-ru/types/assignment-fact/1.0.1")


        myXml.WriteStartElement("pac:package")
        myXml.WriteStartElement("pac:packageID")
        ' A new GUID is generated on every run, so two exports of the same sheet never share a
        ' package ID.
        myXml.WriteString(Guid.NewGuid.ToString)
        myXml.WriteEndElement()

        myXml.WriteStartElement("pac:elements")

        Do

            Dim index As Integer
            excelReader.Read()
            myData = ""

            'быстрая пустая строка
            For index = 0 To 19
                ' The first 20 cells of the row are joined as text. A blank row gives an empty
                ' string, and the numbering row gives "1234567891011121314151617181920".
                myData = myData & excelReader.GetValue(index)
            Next

            ' The numbering row itself is not exported; the data starts on the next row.
            If myData = "1234567891011121314151617181920" Then
                firstDataRow = i + 1
            ElseIf Not (IsNumeric(excelReader.GetValue(0))) And firstDataRow > 0 Then
                lastDataRow = i - 1
            End If

            'Условие выгрузки 
            If firstDataRow > 0 And i >= firstDataRow And i <= rowCount And (i <= lastDataRow Or lastDataRow = 0) Then
                ' Worked example: with the numbering row on sheet row 5, firstDataRow is 6. If row
                ' 10 holds text in column 1, lastDataRow becomes 9, so rows 6 to 9 become facts.
                myXml.WriteStartElement("pac:fact")

                myXml.WriteStartElement("af:ID")
                myXml.WriteString(Guid.NewGuid.ToString)
                myXml.WriteEndElement()

                myXml.WriteStartElement("af:OSZCode")
                ' OSZCode comes from column 2 of the numbering row. The receiver then occupies
                ' columns 3 to 16.
                myXml.WriteString(excelReader.GetValue(FirstCol + 2))
                myXml.WriteEndElement()

                myXml.WriteStartElement("af:MSZ_receiver")

                ' A SNILS that fails the pattern is only reported to debug output, and the value
                ' is still written.
                If Not blnRegExp(excelReader.GetValue(FirstCol + 3), "\d{11}") Then
                    Debug.Print("В строке " & i & " столбца 3 значение не соответствует шаблону")
                End If
                myXml.WriteStartElement("prsn:SNILS")
                myXml.WriteString(excelReader.GetValue(FirstCol + 3))
                myXml.WriteEndElement()

                myXml.WriteStartElement("smev:FamilyName")
                myXml.WriteString(excelReader.GetValue(FirstCol + 4))
                myXml.WriteEndElement()

                myXml.WriteStartElement("smev:FirstName")
                myXml.WriteString(excelReader.GetValue(FirstCol + 5))
                myXml.WriteEndElement()

                XMLWriteElement(myXml, "smev:Patronymic", excelReader.GetValue(FirstCol + 6))

                myXml.WriteStartElement("prsn:Gender")
                myXml.WriteString(excelReader.GetValue(FirstCol + 7))
                myXml.WriteEndElement()

                myXml.WriteStartElement("prsn:BirthDate")
                myXml.WriteString(Date4Str(excelReader.GetValue(FirstCol + 8)))
                myXml.WriteEndElement()

                XMLWriteElement(myXml, "prsn:BirthPlace", excelReader.GetValue(FirstCol + 9))

                XMLWriteElement(myXml, "prsn:PhoneNumber", excelReader.GetValue(FirstCol + 10))

                XMLWriteElement(myXml, "prsn:Citizenship", excelReader.GetValue(FirstCol + 11))

                ' If the issuer in column 16 contains №, a parenthesis, a slash, a backslash, a
                ' bracket or a double quote, no IdentityDoc is written for the receiver.
                If blnRegExp(excelReader.GetValue(FirstCol + 16), ".*[\№\(\)\\\/\[\]""].*") = False Then
                    ' The type in column 12 decides whether the document is written. Types 1, 2, 6
                    ' and 8 are written without checking the series. Types 3, 4, 5 and 7 need a
                    ' series in column 13 that matches their pattern. Any other value writes
                    ' nothing.
                    Select Case CStr(excelReader.GetValue(FirstCol + 12))
                        Case "1"
                            AddIdentityDoc(excelReader, myXml)
                        Case "2", "6", "8"
                            AddIdentityDoc(excelReader, myXml)
                        Case "3", "7"
                            If blnRegExp(excelReader.GetValue(FirstCol + 13), "\d{2}") Then AddIdentityDoc(excelReader, myXml)
                        Case "4"
                            If blnRegExp(excelReader.GetValue(FirstCol + 13), "[А-Я]{2}") Then AddIdentityDoc(excelReader, myXml)
                        Case "5"
                            If blnRegExp(excelReader.GetValue(FirstCol + 13), "[IVXLCDM]{1,3}[\-][А-Я]{2}") Then AddIdentityDoc(excelReader, myXml)
                    End Select
                End If

                ' This closes af:MSZ_receiver, which was opened before SNILS.
                myXml.WriteEndElement()

                ' The reason person uses columns 17 to 30, the same layout as the receiver's
                ' columns 3 to 16 shifted by 14.
                myXml.WriteStartElement("af:reason_persons")
                myXml.WriteStartElement("prsn:prsnInfo")
                myXml.WriteStartElement("prsn:SNILS")
                myXml.WriteString(excelReader.GetValue(FirstCol + 17))
                myXml.WriteEndElement()

                myXml.WriteStartElement("smev:FamilyName")
                myXml.WriteString(excelReader.GetValue(FirstCol + 18))
                myXml.WriteEndElement()

                myXml.WriteStartElement("smev:FirstName")
                myXml.WriteString(excelReader.GetValue(FirstCol + 19))
                myXml.WriteEndElement()

                XMLWriteElement(myXml, "smev:Patronymic", excelReader.GetValue(FirstCol + 20))

                myXml.WriteStartElement("prsn:Gender")
                myXml.WriteString(excelReader.GetValue(FirstCol + 21))
                myXml.WriteEndElement()

                myXml.WriteStartElement("prsn:BirthDate")
                myXml.WriteString(Date4Str(excelReader.GetValue(FirstCol + 22)))
                myXml.WriteEndElement()

                XMLWriteElement(myXml, "prsn:BirthPlace", excelReader.GetValue(FirstCol + 23))

                XMLWriteElement(myXml, "prsn:PhoneNumber", excelReader.GetValue(FirstCol + 24))

                XMLWriteElement(myXml, "prsn:Citizenship", excelReader.GetValue(FirstCol + 25))

                If blnRegExp(excelReader.GetValue(FirstCol + 30), ".*[\№\(\)\\\/\[\]""].*") = False Then
                    ' Same type rules as the receiver, applied to type column 26 and series column
                    ' 27.
                    Select Case CStr(excelReader.GetValue(FirstCol + 26))
                        Case "1"
                            AddIdentityDocPrav(excelReader, myXml)
                        Case "2", "6", "8"
                            AddIdentityDocPrav(excelReader, myXml)
                        Case "3", "7"
                            If blnRegExp(excelReader.GetValue(FirstCol + 27), "\d{2}") Then AddIdentityDocPrav(excelReader, myXml)
                        Case "4"
                            If blnRegExp(excelReader.GetValue(FirstCol + 27), "[А-Я]{2}") Then AddIdentityDocPrav(excelReader, myXml)
                        Case "5"
                            If blnRegExp(excelReader.GetValue(FirstCol + 27), "[IVXLCDM]{1,3}[\-][А-Я]{2}") Then AddIdentityDocPrav(excelReader, myXml)
                    End Select
                End If

                ' The first call closes prsn:prsnInfo and the second closes af:reason_persons.
                myXml.WriteEndElement()
                myXml.WriteEndElement()

                myXml.WriteStartElement("af:LMSZID")
                myXml.WriteString(excelReader.GetValue(FirstCol + 31))
                myXml.WriteEndElement()

                myXml.WriteStartElement("af:categoryID")
                myXml.WriteString(excelReader.GetValue(FirstCol + 32))
                myXml.WriteEndElement()

                myXml.WriteStartElement("af:decision_date")
                myXml.WriteString(Date4Str(excelReader.GetValue(FirstCol + 33)))
                myXml.WriteEndElement()

                myXml.WriteStartElement("af:dateStart")
                myXml.WriteString(Date4Str(excelReader.GetValue(FirstCol + 34)))
                myXml.WriteEndElement()

                XMLWriteElement(myXml, "af:dateFinish", Date4Str(excelReader.GetValue(FirstCol + 35)))

                myXml.WriteStartElement("af:needsCriteria")
                myXml.WriteStartElement("af:usingSign")
                myXml.WriteString(excelReader.GetValue(FirstCol + 36))
                myXml.WriteEndElement()

                XMLWriteElement(myXml, "af:criteria", excelReader.GetValue(FirstCol + 37))

                ' This closes af:needsCriteria, which holds usingSign from column 36 and criteria
                ' from column 37.
                myXml.WriteEndElement()

                myXml.WriteStartElement("af:assignment_info")
                ' Exactly one form is written: the first non-empty value among column 38
                ' (monetary), 39 (natural), 44 (exemption) and 49 (service). A row with all four
                ' empty gets an empty af:assignment_info.
                If Len(excelReader.GetValue(FirstCol + 38)) <> 0 Then
                    myXml.WriteStartElement("af:monetary_form")
                    myXml.WriteStartElement("af:amount")
                    myXml.WriteString(excelReader.GetValue(FirstCol + 38))
                    myXml.WriteEndElement()
                    myXml.WriteEndElement()
                ElseIf CStr(excelReader.GetValue(FirstCol + 39)) <> "" Then
                    myXml.WriteStartElement("af:natural_form")
                    myXml.WriteStartElement("af:amount")
                    myXml.WriteString(excelReader.GetValue(FirstCol + 39))
                    myXml.WriteEndElement()
                    ' Within a form, the measure code column wins over the OKEI column. For
                    ' example, if column 40 is empty and column 41 holds 10, only af:OKEICode 10
                    ' is written.
                    If CStr(excelReader.GetValue(FirstCol + 40)) <> "" Then

                        myXml.WriteStartElement("af:measuryCode")
                        myXml.WriteString(excelReader.GetValue(FirstCol + 40))
                        myXml.WriteEndElement()
                    ElseIf CStr(excelReader.GetValue(FirstCol + 41)) <> "" Then
                        myXml.WriteStartElement("af:OKEICode")
                        myXml.WriteString(excelReader.GetValue(FirstCol + 41))
                        myXml.WriteEndElement()
                    Else
                        Debug.Print("В строке: " & i & " не заполнены measuryCode или OKEICode")
                    End If
                    XMLWriteElement(myXml, "af:content", excelReader.GetValue(FirstCol + 42))

                    XMLWriteElement(myXml, "af:comment", excelReader.GetValue(FirstCol + 43))

                    ' This closes af:natural_form. Its content and comment come from columns 42
                    ' and 43.
                    myXml.WriteEndElement()
                ElseIf CStr(excelReader.GetValue(FirstCol + 44)) <> "" Then
                    myXml.WriteStartElement("af:exemptionForm")
                    myXml.WriteStartElement("af:amount")
                    myXml.WriteString(excelReader.GetValue(FirstCol + 44))
                    myXml.WriteEndElement()
                    If CStr(excelReader.GetValue(FirstCol + 45)) <> "" Then
                        myXml.WriteStartElement("af:measuryCode")
                        myXml.WriteString(excelReader.GetValue(FirstCol + 45))
                        myXml.WriteEndElement()
                    ElseIf CStr(excelReader.GetValue(FirstCol + 46)) <> "" Then
                        myXml.WriteStartElement("af:OKEICode")
                        myXml.WriteString(excelReader.GetValue(FirstCol + 46))
                        myXml.WriteEndElement()
                    Else
                        Debug.Print("В строке: " & i & " не заполнены measuryCode или OKEICode")
                    End If

                    ' Unlike content and comment, monetization from column 47 is always written,
                    ' even when the cell is empty.
                    myXml.WriteStartElement("af:monetization")
                    myXml.WriteString(excelReader.GetValue(FirstCol + 47))
                    myXml.WriteEndElement()

                    XMLWriteElement(myXml, "af:comment", excelReader.GetValue(FirstCol + 48))

                    ' This closes af:exemptionForm.
                    myXml.WriteEndElement()
                ElseIf CStr(excelReader.GetValue(FirstCol + 49)) <> "" Then
                    myXml.WriteStartElement("af:serviceForm")
                    myXml.WriteStartElement("af:amount")
                    myXml.WriteString(excelReader.GetValue(FirstCol + 49))
                    myXml.WriteEndElement()
                    If CStr(excelReader.GetValue(FirstCol + 50)) <> "" Then
                        myXml.WriteStartElement("af:measuryCode")
                        myXml.WriteString(excelReader.GetValue(FirstCol + 50))
                        myXml.WriteEndElement()
                    ElseIf CStr(excelReader.GetValue(FirstCol + 51)) <> "" Then
                        myXml.WriteStartElement("af:OKEICode")
                        myXml.WriteString(excelReader.GetValue(FirstCol + 51))
                        myXml.WriteEndElement()
                    Else
                        Debug.Print("В строке: " & i & " не заполнены measuryCode или OKEICode")
                    End If
                    XMLWriteElement(myXml, "af:content", excelReader.GetValue(FirstCol + 52))
                    XMLWriteElement(myXml, "af:comment", excelReader.GetValue(FirstCol + 53))
                    ' This closes af:serviceForm. Its content and comment come from columns 52 and
                    ' 53.
                    myXml.WriteEndElement()
                Else
                    Debug.Print("В строке: " & i & " не заполнены сведения о факте назначения")
                End If

                ' This closes af:assignment_info. The fact then gets its lastChanging stamp.
                myXml.WriteEndElement()

                myXml.WriteStartElement("pac:lastChanging")
                ' Local time is written without a time zone, and each fact gets its own stamp as
                ' it is written.
                myXml.WriteString(DateTime.Now.ToString("yyyy-MM-ddTHH:mm:ss"))
                myXml.WriteEndElement()

                ' This closes pac:fact.
                myXml.WriteEndElement()
            End If

            ' The loop ends on a blank row after the data has started, when i passes rowCount, or
            ' once lastDataRow is set. And binds tighter than Or, so the blank-row test only
            ' applies after firstDataRow is known.
            i = i + 1

        Loop Until Len(myData) = 0 And firstDataRow <> 0 Or i > rowCount Or lastDataRow <> 0

        ' Only the fact elements are closed explicitly. The data, pac:package and pac:elements
        ' elements are still open here, and closing the writer ends them.
        excelReader.Close()

        myXml.Flush()
        myXml.Close()

        Dim DateEnd As Date = Now()
        ' The elapsed time covers the work from just after the sheet check up to the writer being
        ' closed, rounded to two decimal places.
        MsgBox("Время выполнения выгрузки: " & Math.Round((DateEnd - DateStart).TotalSeconds, 2) & " сек.")

    End Sub


    ''' <summary>
    ''' Writes the receiver's prsn:IdentityDoc from columns 12 to 16 of the current row. It is
    ''' called only after the type and series checks in Export2XML have passed, so column 12 holds a
    ''' type from 1 to 8.
    ''' </summary>
    Private Sub AddIdentityDoc(ByVal excelReader As Excel.IExcelDataReader, ByVal myXml As XmlTextWriter)
        myXml.WriteStartElement("prsn:IdentityDoc")
        ' The type value minus one indexes arrPassport; for example, type 3 selects
        ' smev:ResidencePermitRF.
        myXml.WriteStartElement(arrPassport(excelReader.GetValue(FirstCol + 12) - 1))
        ' Types 3, 4 and 7 use a 2-character series and a 7-character number. The others use a
        ' 6-character number and a 4-character series, but type 5 writes its series whole.
        Select Case excelReader.GetValue(FirstCol + 12)
            Case "3", "4", "7"
                myXml.WriteStartElement("smev:Series")
                myXml.WriteString(str4Normal(excelReader.GetValue(FirstCol + 13), 2))
                myXml.WriteEndElement()
                myXml.WriteStartElement("smev:Number")
                myXml.WriteString(str4Normal(excelReader.GetValue(FirstCol + 14), 7))
                myXml.WriteEndElement()

            Case Else
                myXml.WriteStartElement("smev:Series")
                If CStr(excelReader.GetValue(FirstCol + 12)) = "5" Then myXml.WriteString(excelReader.GetValue(FirstCol + 13)) Else myXml.WriteString(str4Normal(excelReader.GetValue(FirstCol + 13), 4))
                myXml.WriteEndElement()
                myXml.WriteStartElement("smev:Number")
                myXml.WriteString(str4Normal(excelReader.GetValue(FirstCol + 14), 6))
                myXml.WriteEndElement()
        End Select
        ' The issue date is taken from column 15 and the issuer from column 16.
        myXml.WriteStartElement("smev:IssueDate")
        myXml.WriteString(Date4Str(excelReader.GetValue(FirstCol + 15)))
        myXml.WriteEndElement()

        myXml.WriteStartElement("smev:Issuer")
        myXml.WriteString(excelReader.GetValue(FirstCol + 16))
        myXml.WriteEndElement()
        ' The first call closes the typed document element and the second closes prsn:IdentityDoc.
        myXml.WriteEndElement()
        myXml.WriteEndElement()
    End Sub


    ''' <summary>
    ''' Writes the reason person's identity document the same way as AddIdentityDoc. It reads type,
    ''' series, number, issue date and issuer from columns 26 to 30 instead of 12 to 16.
    ''' </summary>
    Private Sub AddIdentityDocPrav(ByVal excelReader As Excel.IExcelDataReader, ByVal myXml As XmlTextWriter)
        myXml.WriteStartElement("prsn:IdentityDoc")
        ' The type in column 26 selects the element name through arrPassport, as it does for the
        ' receiver.
        myXml.WriteStartElement(arrPassport(excelReader.GetValue(FirstCol + 26) - 1))
        ' Types 3, 4 and 7 get a 2-character series and a 7-character number. The others get a
        ' 4-character series, except type 5, whose series is written whole, and a 6-character
        ' number.
        Select Case excelReader.GetValue(FirstCol + 26)
            Case "3", "4", "7"
                myXml.WriteStartElement("smev:Series")
                myXml.WriteString(str4Normal(excelReader.GetValue(FirstCol + 27), 2))
                myXml.WriteEndElement()
                myXml.WriteStartElement("smev:Number")
                myXml.WriteString(str4Normal(excelReader.GetValue(FirstCol + 28), 7))
                myXml.WriteEndElement()

            Case Else
                myXml.WriteStartElement("smev:Series")
                If CStr(excelReader.GetValue(FirstCol + 26)) = "5" Then myXml.WriteString(excelReader.GetValue(FirstCol + 27)) Else myXml.WriteString(str4Normal(excelReader.GetValue(FirstCol + 27), 4))
                myXml.WriteEndElement()
                myXml.WriteStartElement("smev:Number")
                myXml.WriteString(str4Normal(excelReader.GetValue(FirstCol + 28), 6))
                myXml.WriteEndElement()
        End Select
        myXml.WriteStartElement("smev:IssueDate")
        myXml.WriteString(Date4Str(excelReader.GetValue(FirstCol + 29)))
        myXml.WriteEndElement()

        myXml.WriteStartElement("smev:Issuer")
        myXml.WriteString(excelReader.GetValue(FirstCol + 30))
        myXml.WriteEndElement()
        myXml.WriteEndElement()
        myXml.WriteEndElement()
    End Sub

End Class
