Imports Excel
Imports System.Xml
Imports System.IO
Imports System.Text

''' <summary>
''' ЕГИССО Реестр местных мер социальной защиты (MSZ10010051)
''' </summary>
Public Class frmMain
    Dim package As Integer = 1
    Dim strCodeOrg As String = "0150"
    ''' <summary>
    ''' Runs when the form is built, so it only sees the field defaults. Export2XML rebuilds the
    ''' name from the text boxes before any file is written.
    ''' </summary>
    Dim XMLFile As String = strCodeOrg & "_10.05.I_" & str4Normal(package, 3) & ".xml"
    Dim cRALMERIX As Integer
    Dim cKMSZ As Integer
    Dim cFinance As Integer
    Dim cOKTMO As Integer
    Dim cNPA As Integer
    Dim sheetName As String = "Реестр МСЗ"
    ''' <summary>
    ''' The record ID, code and title columns are read at FirstCol + k, so the table column is k - 1
    ''' here. With -1, FirstCol + 1 is column 0 (Guid), FirstCol + 2 is column 1 (CODE), FirstCol +
    ''' 11 is column 10 (KBKCode).
    ''' </summary>
    Dim FirstCol As Integer = -1   '0 Если включена первая колонка "Сервис-напоминание"
    Dim tblRALMERIX As New DataTable("RALMERIX")
    Dim tblKMSZ As New DataTable("KMSZ")
    Dim tblFINANCE As New DataTable("FINANCE")
    Dim tblOKTMO As New DataTable("OKTMO")
    Dim tblNPA As New DataTable("NPA")
    Dim tblKMSZs As New DataTable("KMSZs")
    Dim drRow As DataRow

#Region "Допуск ввода в текстовые поля"
    'Номер организации'
    Private Sub txtCodeOrg_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtCodeOrg.KeyPress
        ' Only digits and backspace pass, and a fifth digit is blocked, so the organisation code
        ' is at most 4 characters.
        If (Not Char.IsDigit(e.KeyChar) Or txtCodeOrg.Text.Length > 3) And e.KeyChar <> vbBack Then e.Handled = True
    End Sub
    Private Sub txtCodeOrg_LostFocus(sender As Object, e As System.EventArgs) Handles txtCodeOrg.LostFocus
        txtCodeOrg.ReadOnly = False
    End Sub
    Private Sub txtCodeOrg_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txtCodeOrg.MouseDown
        ' Any button other than the left one makes the box read-only until it loses focus. The
        ' caret always moves to the end.
        If e.Button = MouseButtons.Left Then
            txtCodeOrg.ReadOnly = False
        Else
            txtCodeOrg.ReadOnly = True
        End If
        txtCodeOrg.SelectionStart = txtCodeOrg.Text.Length
        txtCodeOrg.SelectionLength = 0
    End Sub
    'Номер пакета'
    Private Sub txtPackage_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtPackage.KeyPress
        ' Same rule as the organisation code, but with at most 3 digits.
        If (Not Char.IsDigit(e.KeyChar) Or txtPackage.Text.Length > 2) And e.KeyChar <> vbBack Then e.Handled = True
    End Sub
    Private Sub txtPackage_LostFocus(sender As Object, e As System.EventArgs) Handles txtPackage.LostFocus
        txtPackage.ReadOnly = False
    End Sub
    Private Sub txtPackage_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txtPackage.MouseDown
        If e.Button = MouseButtons.Left Then
            txtPackage.ReadOnly = False
        Else
            txtPackage.ReadOnly = True
        End If
        txtPackage.SelectionStart = txtPackage.Text.Length
        txtPackage.SelectionLength = 0
    End Sub
#End Region


    Private Sub btnExport_Click(sender As Object, e As EventArgs) Handles btnExport.Click
        Dim myStream As System.IO.Stream = Nothing
        Dim openFileDialog1 As New OpenFileDialog()

        openFileDialog1.InitialDirectory = CurDir()
        openFileDialog1.Filter = "Все файлы Excel |*.xls;*.xlsx|Все файлы|*.*"
        openFileDialog1.FilterIndex = 1
        openFileDialog1.RestoreDirectory = True

        If openFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Try
                ' The file is opened only to check that it can be read. It is closed again before
                ' Export2XML opens it by path. Any exception from the export is shown in the same
                ' message box.
                myStream = openFileDialog1.OpenFile()
                If (myStream IsNot Nothing) Then
                    myStream.Close()
                    Call Export2XML(openFileDialog1.FileName)
                End If
            Catch Ex As Exception
                MessageBox.Show("Невозможно прочитать файл с диска." & vbLf & "Ошибка: " & Ex.Message)
            Finally
                ' Проверяет, чтобы было правильно закрыто:
                If (myStream IsNot Nothing) Then
                    myStream.Close()
                End If
            End Try
        End If
    End Sub

    Private Sub Export2XML(ByVal filePath As String)
        Dim myFile1 As IO.FileStream = File.Open(filePath, FileMode.Open, FileAccess.Read)
        Dim excelReader As Excel.IExcelDataReader
        XMLFile = str4Normal(txtCodeOrg.Text, 4) & "_10.05.I_" & str4Normal(txtPackage.Text, 3) & ".xml"
        Dim rowcounter As Integer = 1
        Dim hasHeaders As Boolean

        '1. Reading Excel file
        If filePath.EndsWith(".xls", StringComparison.OrdinalIgnoreCase) Then
            ' The extension is matched in any case. Any other file is closed again and refused with
            ' a message.
            excelReader = ExcelReaderFactory.CreateBinaryReader(myFile1)
        ElseIf filePath.EndsWith(".xlsx", StringComparison.OrdinalIgnoreCase) Then
            excelReader = ExcelReaderFactory.CreateOpenXmlReader(myFile1)
        Else
            myFile1.Close()
            MsgBox("Файл не является книгой Excel (*.xls, *.xlsx)", vbExclamation)
            Exit Sub
        End If
        ' Name is checked against the first sheet only, and the export stops if it differs. Both
        ' the row count and the data come from that sheet.
        If excelReader.Name <> sheetName Then
            excelReader.Close()
            MsgBox("Первый листом не найден с именем """ & sheetName & """", vbExclamation)
            Exit Sub
        End If
        ' maxCount is the number of rows in the first sheet and caps the loop below.
        Dim maxCount As Integer = excelReader.AsDataSet.Tables(0).Rows.Count

        '2. DataSet - The result of each spreadsheet will be created in the result.Tables
        Dim strLine As String = ""
        Dim NoEmptyLine As Integer
        Dim arrOKTMO(), arrFinance(), arrKMSZ(), arrNPA() As String

        ReDim arrKMSZ(-1), arrFinance(-1), arrOKTMO(-1), arrNPA(-1)
        ' The counters and tables are reset before reading, so each export starts again from CODE 1
        ' and new GUIDs, even after one that failed midway.
        cRALMERIX = 0
        cKMSZ = 0
        cFinance = 0
        cOKTMO = 0
        cNPA = 0
        tblRALMERIX.Clear()
        tblKMSZ.Clear()
        tblFINANCE.Clear()
        tblOKTMO.Clear()
        tblNPA.Clear()
        tblKMSZs.Clear()
        Do
            excelReader.Read()
            strLine = ""
            For i As Integer = 0 To 19
                strLine = strLine & excelReader.GetValue(i)
            Next
            'Сравнение с шаблоном'
            If strLine = "123456789.19.210.110.210.31112.112.212.312.412.513" Then hasHeaders = True : NoEmptyLine = rowcounter + 1
            ' Only rows after the header row and within maxCount are used. A non-empty column 0
            ' starts a new measure. A row with column 0 empty is a continuation row: it adds extra
            ' categories, funding sources, territories or legal grounds to the current measure.
            If NoEmptyLine > 0 And rowcounter >= NoEmptyLine And rowcounter <= maxCount Then
                '3. Export DATA to XML'
                If Len(excelReader.GetValue(0)) > 0 Then
                    '3.1 Добавим в таблицы'
                    AddRALMERIXRow(excelReader)             ' Главная таблица МЗС
                    ' AddRALMERIXRow runs first because it raises cRALMERIX and resets the child counters.
                    ' The child rows below take that cRALMERIX as CODELMSZ.

                    '3.2 Добавим во временные таблицы
                    ReDim Preserve arrKMSZ(cKMSZ)
                    ' The arrays keep codes already recorded, so a continuation row that repeats a
                    ' code adds no duplicate child row.
                    arrKMSZ(cKMSZ) = excelReader.GetValue(9)        'Код категории'
                    ReDim Preserve arrFinance(cFinance)
                    arrFinance(cFinance) = excelReader.GetValue(10) 'Код источника финансирования'
                    ReDim Preserve arrOKTMO(cOKTMO)
                    arrOKTMO(cOKTMO) = excelReader.GetValue(13)
                    ReDim Preserve arrNPA(cNPA)
                    arrNPA(cNPA) = excelReader.GetValue(14)
                    AddKMSZRow(excelReader)             ' Таблица категорий
                    AddFinanceRow(excelReader)          ' Таблица кофинансирования
                    AddOKTMORow(excelReader)            ' Таблица территорий (ОКТМО)
                    AddNPARow(excelReader)              ' Таблица оснований

                Else    'Исправления в Журнал вроде пустой строки'
                    'Добавление Дополнительных категорий МСЗ  '9
                    If Len(excelReader.GetValue(9)) And Not (arrKMSZ.Contains(excelReader.GetValue(9))) Then
                        ' Len returns an Integer, so And is bitwise here and Not (...) becomes -1
                        ' or 0. For example, 5 And -1 = 5 is true and 5 And 0 = 0 is false. So the
                        ' value is added only when it is non-empty and not already in the array.
                        ReDim Preserve arrKMSZ(cKMSZ)
                        arrKMSZ(cKMSZ) = excelReader.GetValue(9)
                        AddKMSZRow(excelReader)
                    End If
                    '10
                    If Len(excelReader.GetValue(10)) And Not (arrFinance.Contains(excelReader.GetValue(10))) Then
                        ReDim Preserve arrFinance(cFinance)
                        arrFinance(cFinance) = excelReader.GetValue(10)
                        AddFinanceRow(excelReader)
                    End If
                    '13
                    If Len(excelReader.GetValue(13)) And Not (arrOKTMO.Contains(excelReader.GetValue(13))) Then
                        ReDim Preserve arrOKTMO(cOKTMO)
                        arrOKTMO(cOKTMO) = excelReader.GetValue(13)
                        AddOKTMORow(excelReader)
                    End If
                    '14
                    If Len(excelReader.GetValue(14)) And Not (arrNPA.Contains(excelReader.GetValue(14))) Then
                        ReDim Preserve arrNPA(cNPA)
                        arrNPA(cNPA) = excelReader.GetValue(14)
                        AddNPARow(excelReader)
                    End If
                End If
            End If
            ' And binds tighter than Or. The loop stops on an empty row (all 20 cells blank) once
            ' the header row has been seen, or after maxCount rows, whichever comes first.
            rowcounter += 1
        Loop Until Len(strLine) = 0 And Not NoEmptyLine = 0 Or rowcounter > maxCount
        excelReader.Close()

        If Not hasHeaders Then
            MsgBox("Структура таблицы не соответствует шаблону", vbExclamation)
            Exit Sub
        End If
        '4. Output to XML data
        If Not IO.Directory.Exists(CurDir() & "\XML") Then MkDir(CurDir() & "\XML")
        '4.1 Начало XML
        Dim myXML As New XmlTextWriter(CurDir() & "\XML\" & XMLFile, System.Text.Encoding.GetEncoding("UTF-8"))
        ' The file name depends only on the organisation code and package number, so re-exporting
        ' with the same values overwrites the earlier XML.
        Try
            myXML.WriteStartDocument()                          ' Начало XML
            myXML.Formatting = Formatting.Indented              'Формат отображения xml файла'
            myXML.Indentation = 2                               'Отступ'
            '4.2 Заполняем XML'
            AddPackage(myXML, excelReader)

            ' Elements stay open across calls, so the call order below must stay the same. AddRALMERIX
            ' opens localMSZ and classificationKMSZ. AddFinance closes classificationKMSZ. AddNPA
            ' leaves reasons open until the WriteEndElement after it. AddKBK closes localMSZ.
            Dim strRow As String
            Dim foundRows() As DataRow
            ' Measures are numbered 1 to cRALMERIX in the CODE column, so each number finds exactly one
            ' RALMERIX row and its child rows by CODELMSZ. The columns hold strings, so the filters
            ' compare text.
            For i As Integer = 1 To cRALMERIX
                '4.2.2 Данные для одной строки 4.2.2
                strRow = tblRALMERIX.Columns(1).ColumnName
                For j = 0 To tblRALMERIX.Columns.Count - 1
                    strRow = strRow & "; " & tblRALMERIX.Rows(i - 1)(j)
                Next
                Debug.Print(strRow)
                '4.2.3 Элемент пакета  4.2.3'
                Dim strSearch As String = "CODE = '" & i & "'"
                foundRows = tblRALMERIX.Select(strSearch)
                AddRALMERIX(myXML, foundRows(0))
                '4.2.6. Дополнительные категории МСЗ'
                strSearch = "CODELMSZ = '" & i & "'"
                foundRows = tblKMSZ.Select(strSearch)
                AddKMSZ(myXML, foundRows)

                '4.2.7. Столбец Источники финансирования'
                strSearch = "CODELMSZ = '" & i & "'"
                foundRows = tblFINANCE.Select(strSearch)
                AddFinance(myXML, foundRows)

                '4.2.8 Таблица ОКТМО' 
                strSearch = "CODELMSZ = '" & i & "'"
                foundRows = tblOKTMO.Select(strSearch)
                AddOKTMO(myXML, foundRows)

                '4.2.9 Таблица оснований'
                strSearch = "CODELMSZ = '" & i & "'"
                foundRows = tblNPA.Select(strSearch)
                AddNPA(myXML, foundRows)
                myXML.WriteEndElement()                         'Конец nslmsz:reasons'
                'End RALMERIX
                strSearch = "CODE = '" & i & "'"
                foundRows = tblRALMERIX.Select(strSearch)
                AddKBK(myXML, foundRows(0))
            Next
            '4.3 Конец 4.3'
            myXML.WriteEndElement()
            myXML.WriteEndElement()
            Call Export_CSV()
        Finally
            ' The XML file is completed only here, after the CSV files are written, and is closed
            ' even when writing it or them fails, so that the next export can replace it.
            myXML.Flush()
            myXML.Close()
        End Try

    End Sub

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Call CreateTbl()
    End Sub
    ''' <summary>
    ''' The rows are filled and read by column index, so the order of these names must match the
    ''' Add*Row and Add* methods.
    ''' </summary>
    Private Sub CreateTbl()
        Dim strColumns() As String
        ReDim strColumns(10)
        strColumns(0) = "Guid"              ' 0 - GUID
        strColumns(1) = "CODE"              ' 1 - Идентификатор
        strColumns(2) = "title"             ' 8 - Код МСЗ
        strColumns(3) = "dateEnact"         '12- Действует с
        strColumns(4) = "dateExpiration"    '13- Действует по
        strColumns(5) = "periodicityCode"   '14- Код периодичности
        strColumns(6) = "codePartKMSZ"      '15- Код прикладной части ККМСЗ
        strColumns(7) = "codeMSZ"           '16- Код МСЗ
        strColumns(8) = "codeProvisionForm" '18- Код формы предоставления
        strColumns(9) = "codeLevelNPA"      '19- Код уровня НПА
        strColumns(10) = "KBKCode"          '- Код КБК
        For i = 0 To strColumns.Length - 1
            tblRALMERIX.Columns.Add(strColumns(i))
        Next
        ReDim strColumns(4)
        strColumns(0) = "CODELMSZ"          '0 - Код МЗС
        strColumns(1) = "GUIDKMSZ"          '0 - GUID
        strColumns(2) = "CODEKMSZ"          '6 - Код категории'
        strColumns(3) = "title"             '7 - Категория МСЗ'
        strColumns(4) = "codeCategoryKMSZ"  '21- Категории КМСЗ'
        For i = 0 To strColumns.Length - 1
            tblKMSZ.Columns.Add(strColumns(i))
        Next
        ReDim strColumns(3)
        strColumns(0) = "CODELMSZ"          '0 - Код МЗС
        strColumns(1) = "codeFundingSource" '10- Код источника'
        strColumns(2) = "quota"             '11- Кол-во источников финанс'
        strColumns(3) = "estimation"        '12- Уровень финансирования'
        For i = 0 To strColumns.Length - 1
            tblFINANCE.Columns.Add(strColumns(i))
        Next
        ReDim strColumns(1)
        strColumns(0) = "CODELMSZ"          '0 - Код МЗС
        strColumns(1) = "codeOKTMO"         '13- Код ОКТМО'
        For i = 0 To strColumns.Length - 1
            tblOKTMO.Columns.Add(strColumns(i))
        Next
        ReDim strColumns(5)
        strColumns(0) = "CODELMSZ"          '0 - Код МЗС
        strColumns(1) = "number"            '14- Номер 'Основания для действий'
        strColumns(2) = "date"              '15- Дата'
        strColumns(3) = "title"             '16- Название'
        strColumns(4) = "authority"         '17- Издавший орган'
        strColumns(5) = "URL"               '18- Ссылка на текст'
        For i = 0 To strColumns.Length - 1
            tblNPA.Columns.Add(strColumns(i))
        Next
        ReDim strColumns(2)
        strColumns(0) = "GUIDKMSZ"  'GUID'
        strColumns(1) = "title"     'Категория (Название)'
        strColumns(2) = "codeCategoryKMSZ"  'Код категории'
        For i = 0 To strColumns.Length - 1
            tblKMSZs.Columns.Add(strColumns(i))
        Next
    End Sub

    Private Sub AddRALMERIXRow(ByVal excelReader As Excel.IExcelDataReader)
        drRow = tblRALMERIX.NewRow
        drRow(0) = Guid.NewGuid.ToString        ' "Guid"              Уникальный идентификатор
        ' CODE is 1-based and matches the loop number used when writing the XML.
        drRow(1) = cRALMERIX + 1                    ' "CODE"              Код МЗС

        'Код МЗС (Перенос с п.8)'
        For j As Integer = 0 To 7
            ' Spreadsheet columns 0-7 go to table columns 2-9. Column 19 goes to column 10, which
            ' AddKBK writes as KBKCode.
            drRow(j + 2) = strDelvbLf(excelReader.GetValue(j))
        Next
        'Код уровня НПА '
        drRow(10) = strDelvbLf(excelReader.GetValue(19))
        tblRALMERIX.Rows.Add(drRow)

        cRALMERIX += 1
        ' The child counters restart for each measure, so category codes are numbered 1, 2, 3
        ' within each measure.
        cKMSZ = 0
        cFinance = 0
        cOKTMO = 0
        cNPA = 0
    End Sub
    Private Sub AddKMSZRow(ByVal excelReader As Excel.IExcelDataReader)
        drRow = tblKMSZ.NewRow
        Dim KMSZAdd As DataRow = tblKMSZs.NewRow
        Dim codeKMSZ As String
        ' GetValue, as in the other methods: a code typed as a number comes as a Double.
        codeKMSZ = str4Normal(strDelvbLf(excelReader.GetValue(9)), 8)
        drRow(0) = cRALMERIX                    ' 1 - Код ссылка на строку'
        drRow(2) = cKMSZ + 1                ' 6 - Код категории'
        drRow(3) = strDelvbLf(excelReader.GetString(8))   ' 7 - Категория МСЗ'
        drRow(4) = codeKMSZ                 '21 - Коды категорий КМСЗ'

        'Добавление в таблицу наименований'
        Dim strSearch = "codeCategoryKMSZ = '" & codeKMSZ & "'"
        Dim foundRows() As DataRow
        ' A category code seen before, even under another measure, reuses its first GUID. Only the
        ' first title for a code is kept in tblKMSZs and in the KMSZ CSV.
        foundRows = tblKMSZs.Select(strSearch)
        If foundRows.Length <> 0 Then
            drRow(1) = foundRows(0)(0)
        Else
            drRow(1) = Guid.NewGuid.ToString    '0 - GUID
            KMSZAdd(0) = drRow(1)
            KMSZAdd(1) = drRow(3)
            KMSZAdd(2) = drRow(4)
            tblKMSZs.Rows.Add(KMSZAdd)
        End If
        cKMSZ = cKMSZ + 1
        tblKMSZ.Rows.Add(drRow)
    End Sub
    Private Sub AddFinanceRow(ByVal excelReader As Excel.IExcelDataReader)
        drRow = tblFINANCE.NewRow
        drRow(0) = cRALMERIX                    '0 - Код МЗС'
        '10 - Источники финансирования'
        drRow(1) = strDelvbLf(excelReader.GetValue(10))
        '11 - Кол-во источников финансирования'
        drRow(2) = strDelvbLf(excelReader.GetValue(11))
        '12 - Уровень финансирования списка'
        drRow(3) = strDelvbLf(excelReader.GetValue(12))
        tblFINANCE.Rows.Add(drRow)
        cFinance = cFinance + 1
    End Sub
    Private Sub AddOKTMORow(ByVal excelReader As Excel.IExcelDataReader)
        drRow = tblOKTMO.NewRow
        drRow(0) = cRALMERIX                    '0 - Код МЗС'
        'ОКТМО списка'
        drRow(1) = strDelvbLf(excelReader.GetValue(13))
        tblOKTMO.Rows.Add(drRow)
        cOKTMO = cOKTMO + 1
    End Sub
    Private Sub AddNPARow(ByVal excelReader As Excel.IExcelDataReader)
        drRow = tblNPA.NewRow
        drRow(0) = cRALMERIX                    '0 - Код МЗС'
        '14 - Номер'
        drRow(1) = strDelvbLf(excelReader.GetValue(14))
        '15 - Дата'
        drRow(2) = strDelvbLf(excelReader.GetValue(15))
        '16 - Название'
        drRow(3) = strDelvbLf(excelReader.GetValue(16))
        '17 - Издавший орган'
        drRow(4) = strDelvbLf(excelReader.GetValue(17))
        '18 - Ссылка на текст'
        drRow(5) = strDelvbLf(excelReader.GetValue(18))
        tblNPA.Rows.Add(drRow)
        cNPA = cNPA + 1
    End Sub

    'Элемент пакета'
    Private Sub AddPackage(ByVal myXML As XmlTextWriter, ByVal excelReader As Excel.IExcelDataReader)
        myXML.WriteStartElement("request")
        myXML.WriteAttributeString("xmlns", "urn://egisso-ru/msg/10.05.I/1.0.2")
        myXML.WriteAttributeString("xmlns:pac", "urn://egisso-ru/types/package-RALMERIX/1.0.2")
        myXML.WriteAttributeString("xmlns:nslmsz", "urn://egisso-ru/types/local-MSZ/1.0.2")
        'Элемент пакет'
        myXML.WriteStartElement("pac:package")
        myXML.WriteStartElement("pac:packageID")
        myXML.WriteString(Guid.NewGuid.ToString)
        myXML.WriteEndElement()                                                         'Конец pac:packageID
        myXML.WriteStartElement("pac:elements")                         'Список элементов
    End Sub
    'Элемент'
    Private Sub AddRALMERIX(ByVal myXML As XmlTextWriter, ByVal foundRow As DataRow)
        myXML.WriteStartElement("pac:localMSZ")                                     'Начало элемента Собравшийся пакет'
        myXML.WriteStartElement("nslmsz:ID")                     ' Уникальный номер реестровой записи локальной МСЗ в МИС'
        ' With FirstCol = -1, ID is the row Guid and code is the sequence number from CODE.
        myXML.WriteString(foundRow(FirstCol + 1))
        myXML.WriteEndElement()                                                         'Конец nslmsz:ID
        myXML.WriteStartElement("nslmsz:code")                                      ' Код МСЗ'
        myXML.WriteString(foundRow(FirstCol + 2))
        myXML.WriteEndElement()                                                         'Конец nslmsz:code
        myXML.WriteStartElement("nslmsz:title")                                     ' Название МСЗ'
        myXML.WriteString(foundRow(FirstCol + 3))
        myXML.WriteEndElement()                                                         'Конец nslmsz:title

        myXML.WriteStartElement("nslmsz:dateEnact")                                 ' Действует с'
        myXML.WriteString(Date4Str(foundRow(FirstCol + 4)))
        myXML.WriteEndElement()                                                         'Конец nslmsz:dateEnact
        ' XMLWriteElement is used for dateExpiration, while the other elements here are written
        ' directly.
        XMLWriteElement(myXML, "nslmsz:dateExpiration", Date4Str(foundRow(FirstCol + 5)))  ' Действует по'

        myXML.WriteStartElement("nslmsz:periodicityCode")                           ' Код периодичности'
        myXML.WriteString(str4Normal(foundRow(FirstCol + 6), 2))
        myXML.WriteEndElement()                                                         'Конец nslmsz:periodicityCode

        myXML.WriteStartElement("nslmsz:classificationKMSZ")                        ' Классификация локальной МЗС '
        myXML.WriteStartElement("nslmsz:codePartKMSZ")                              ' Код прикладной части ККМСЗ'
        myXML.WriteString(str4Normal(foundRow(FirstCol + 7), 6))
        myXML.WriteEndElement()                                                         'Конец nslmsz:codePartKMSZ
        myXML.WriteStartElement("nslmsz:codeMSZ")                                   ' Код МЗС'
        myXML.WriteString(str4Normal(foundRow(FirstCol + 8), 4))
        myXML.WriteEndElement()                                                         'Конец nslmsz:codeMSZ
        myXML.WriteStartElement("nslmsz:codeProvisionForm")                         ' Код формы предоставления '
        myXML.WriteString(str4Normal(foundRow(FirstCol + 9), 2))
        myXML.WriteEndElement()                                                         'Конец nslmsz:codeProvisionForm
        myXML.WriteStartElement("nslmsz:codeLevelNPA")                              ' Код уровня НПА '
        myXML.WriteString(str4Normal(foundRow(FirstCol + 10), 2))
        myXML.WriteEndElement()                                                         'Конец nslmsz:codeLevelNPA

    End Sub
    Private Sub AddKMSZ(ByVal myXML As XmlTextWriter, ByVal foundRows() As DataRow)
        myXML.WriteStartElement("nslmsz:localCategories")
        For i As Integer = 0 To foundRows.GetUpperBound(0)
            myXML.WriteStartElement("nslmsz:localCategory")
            myXML.WriteStartElement("nslmsz:ID")
            myXML.WriteString(foundRows(i)(1))      '1 - GUID'
            myXML.WriteEndElement()                 'Конец nslmsz:ID'
            myXML.WriteStartElement("nslmsz:code")
            myXML.WriteString(foundRows(i)(2))
            myXML.WriteEndElement()                 'Конец nslmsz:code'
            myXML.WriteStartElement("nslmsz:title")
            myXML.WriteString(CuteStr(foundRows(i)(3), 500))
            myXML.WriteEndElement()                 'Конец nslmsz:title'
            myXML.WriteStartElement("nslmsz:codeCategoryKMSZ")
            myXML.WriteString(foundRows(i)(4))
            myXML.WriteEndElement()                 'Конец nslmsz:codeCategoryKMSZ
            myXML.WriteEndElement()                 '</nslmsz:localCategory>
        Next
        myXML.WriteEndElement()                 '</nslmsz:localCategories>
    End Sub
    Private Sub AddFinance(ByVal myXML As XmlTextWriter, ByVal foundRows() As DataRow)
        myXML.WriteStartElement("nslmsz:cofinancing")
        For i As Integer = 0 To foundRows.GetUpperBound(0)
            myXML.WriteStartElement("nslmsz:fundingSource")
            myXML.WriteStartElement("nslmsz:codeFundingSource")
            myXML.WriteString(str4Normal(foundRows(i)(1), 4))
            myXML.WriteEndElement()                 'Конец nslmsz:codeFundingSource'
            myXML.WriteStartElement("nslmsz:quota")
            myXML.WriteString(foundRows(i)(2))
            myXML.WriteEndElement()                 'Конец nslmsz:quota'
            myXML.WriteEndElement()                 'Конец nslmsz:fundingSource
        Next
        myXML.WriteEndElement()                 'Конец nslmsz:cofinancing'
        ' Closes the classificationKMSZ element that AddRALMERIX opened, so AddFinance must follow
        ' AddKMSZ and come before AddOKTMO.
        myXML.WriteEndElement()                 'Конец nslmsz:classificationKMSZ'
    End Sub
    Private Sub AddOKTMO(ByVal myXML As XmlTextWriter, ByVal foundRows() As DataRow)
        myXML.WriteStartElement("nslmsz:territories")
        For i As Integer = 0 To foundRows.GetUpperBound(0)
            myXML.WriteStartElement("nslmsz:codeOKTMO")
            myXML.WriteString(str4Normal(foundRows(i)(1), 8))       '1 - контент'
            myXML.WriteEndElement()
        Next
        myXML.WriteEndElement()
    End Sub
    Private Sub AddNPA(ByVal myXML As XmlTextWriter, ByVal foundRows() As DataRow)
        ' reasons is left open here. The caller closes it after this returns.
        myXML.WriteStartElement("nslmsz:reasons")
        For i As Integer = 0 To foundRows.GetUpperBound(0)
            myXML.WriteStartElement("nslmsz:NPA")
            myXML.WriteStartElement("nslmsz:number")
            myXML.WriteString(foundRows(i)(1))                  '1 -контент'
            myXML.WriteEndElement()                             'Конец nslmsz:number'
            myXML.WriteStartElement("nslmsz:date")
            myXML.WriteString(Date4Str(foundRows(i)(2)))        '2 - контент'
            myXML.WriteEndElement()                             'Конец nslmsz:date'
            myXML.WriteStartElement("nslmsz:title")
            myXML.WriteString(CuteStr(foundRows(i)(3), 100))    '3 - контент'
            myXML.WriteEndElement()                             'Конец nslmsz:title'
            myXML.WriteStartElement("nslmsz:authority")
            myXML.WriteString(foundRows(i)(4))                  '4 - контент'
            myXML.WriteEndElement()                             'Конец nslmsz:authority'
            myXML.WriteStartElement("nslmsz:URL")
            myXML.WriteString(CuteStr(foundRows(i)(5), 100))    '5 - контент
            myXML.WriteEndElement()                             'Конец nslmsz:URL'
            myXML.WriteEndElement()                             'Конец nslmsz:Основания для действий'
        Next
    End Sub
    'Конец элемента'
    Private Sub AddKBK(ByVal myXML As XmlTextWriter, ByVal foundRow As DataRow)
        myXML.WriteStartElement("nslmsz:KBKCode")
        myXML.WriteString(str4Normal(foundRow(FirstCol + 11), 20))
        myXML.WriteEndElement()
        myXML.WriteStartElement("pac:lastChanging")
        ' T is not a format specifier, so it is written literally between date and time. The time
        ' is local with no offset.
        myXML.WriteString(DateTime.Now.ToString("yyyy-MM-ddTHH:mm:ss"))
        myXML.WriteEndElement()
        ' Closes pac:localMSZ opened in AddRALMERIX, so this must be the last call for each measure.
        myXML.WriteEndElement()                         '</nslmsz:localMSZ> Конец документа'
    End Sub

    Private Sub Export_CSV()
        ' Both lists use code page 1251 and semicolons, and are overwritten on each export. Their
        ' names depend only on the organisation code.
        Dim file1 As New System.IO.StreamWriter(CurDir() & "\XML\" & str4Normal(txtCodeOrg.Text, 4) & "_GUID_RALMERIX.csv", False, System.Text.Encoding.GetEncoding(1251))
        Dim file2 As System.IO.StreamWriter = Nothing
        Try
            file2 = New System.IO.StreamWriter(CurDir() & "\XML\" & str4Normal(txtCodeOrg.Text, 4) & "_GUID_KMSZ.csv", False, System.Text.Encoding.GetEncoding(1251))
            Dim strHeader, strRow As String
            strHeader = tblRALMERIX.Columns(0).ColumnName
            For j = 1 To tblRALMERIX.Columns.Count - 1
                strHeader = strHeader & ";" & tblRALMERIX.Columns(j).ColumnName
            Next
            file1.WriteLine(strHeader)
            ' One header line of column names, then one line per row in table order.
            For Each dRow As DataRow In tblRALMERIX.Rows
                strRow = dRow(0)
                For j = 1 To tblRALMERIX.Columns.Count - 1
                    strRow = strRow & ";" & dRow(j)
                Next
                file1.WriteLine(strRow)
            Next
            file1.Close()

            strHeader = tblKMSZs.Columns(0).ColumnName
            For j = 1 To tblKMSZs.Columns.Count - 1
                strHeader = strHeader & ";" & tblKMSZs.Columns(j).ColumnName
            Next
            file2.WriteLine(strHeader)
            For Each dRow As DataRow In tblKMSZs.Rows
                strRow = dRow(0)
                For j = 1 To tblKMSZs.Columns.Count - 1
                    strRow = strRow & ";" & dRow(j)
                Next
                file2.WriteLine(strRow)
            Next
            file2.Close()
        Finally
            ' Both lists are closed even when opening or writing one of them fails.
            file1.Close()
            If file2 IsNot Nothing Then file2.Close()
        End Try
    End Sub

End Class
