<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Helpers
    ''' <summary>Makes a new empty folder the current one, so that an export writes under it.</summary>
    Function EnterNewFolder() As String
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(folder)
        ChDir(folder)
        Return folder
    End Function

    ''' <summary>Calls a method that obj hides: a form's Private handler or a control's On... method.</summary>
    Function CallHidden(ByVal obj As Object, ByVal name As String, ParamArray args() As Object) As Object
        Return obj.GetType().GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(obj, args)
    End Function

    ''' <summary>
    ''' Runs the loaded form's export on a new workbook, in a new current folder, with organisation
    ''' 77 and package 5; returns the texts of the message boxes it showed.
    ''' </summary>
    Function Export(ByVal sheetName As String, ParamArray rows As String()()) As List(Of String)
        Dim path As String = IO.Path.Combine(EnterNewFolder(), "book.xlsx")
        SaveXlsx(path, sheetName, rows)
        Using form As New frmMain()
            CallHidden(form, "OnLoad", EventArgs.Empty)
            Return ExportFile(form, path)
        End Using
    End Function

    ''' <summary>Runs the loaded form's export on the file at path, as Export does.</summary>
    Function ExportFile(ByVal form As frmMain, ByVal path As String) As List(Of String)
        form.Controls("txtCodeOrg").Text = "77"
        form.Controls("txtPackage").Text = "5"
        Return ClosingMessages(Sub() CallHidden(form, "Export2XML", path))
    End Function

    ''' <summary>
    ''' Runs action while a timer closes every modal window that it opens, and returns the texts of
    ''' its message boxes (Mono's message box keeps its text in the field msgbox_text).
    ''' </summary>
    Function ClosingMessages(ByVal action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                            Dim field = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                            If field IsNot Nothing Then texts.Add(CStr(field.GetValue(box)))
                                            box.Close()
                                        Next
                                    End Sub
            closer.Start()
            action()
        End Using
        Return texts
    End Function

    ''' <summary>
    ''' Writes a small .xlsx workbook: one sheet, each filled cell as text, or as a number where
    ''' its text starts with "#". Row r of the sheet is rows(r - 1); Nothing or "" leaves it empty.
    ''' </summary>
    Sub SaveXlsx(ByVal path As String, ByVal sheetName As String, ByVal rows As String()())
        Const Main As String = "http://schemas.openxmlformats.org/spreadsheetml/2006/main"
        Const Rels As String = "http://schemas.openxmlformats.org/package/2006/relationships"
        Const Doc As String = "http://schemas.openxmlformats.org/officeDocument/2006/relationships"
        Dim sheet As New System.Text.StringBuilder("<worksheet xmlns=""" & Main & """><sheetData>")
        For r As Integer = 0 To rows.Length - 1
            sheet.Append("<row r=""" & (r + 1) & """>")
            For c As Integer = 0 To rows(r).Length - 1
                If Len(rows(r)(c)) > 0 Then
                    Dim ref As String = If(c >= 26, ChrW(64 + c \ 26), "") & ChrW(65 + c Mod 26) & (r + 1)
                    If rows(r)(c).StartsWith("#") Then
                        sheet.Append("<c r=""" & ref & """><v>" & rows(r)(c).Substring(1) & "</v></c>")
                    Else
                        sheet.Append("<c r=""" & ref & """ t=""inlineStr""><is><t>" & System.Security.SecurityElement.Escape(rows(r)(c)) & "</t></is></c>")
                    End If
                End If
            Next
            sheet.Append("</row>")
        Next
        Using zip As New System.IO.Compression.ZipArchive(System.IO.File.Create(path), System.IO.Compression.ZipArchiveMode.Create)
            Put(zip, "[Content_Types].xml", "<Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types""><Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/><Default Extension=""xml"" ContentType=""application/xml""/><Override PartName=""/xl/workbook.xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml""/><Override PartName=""/xl/worksheets/sheet1.xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml""/></Types>")
            Put(zip, "_rels/.rels", "<Relationships xmlns=""" & Rels & """><Relationship Id=""rId1"" Type=""" & Doc & "/officeDocument"" Target=""xl/workbook.xml""/></Relationships>")
            Put(zip, "xl/workbook.xml", "<workbook xmlns=""" & Main & """ xmlns:r=""" & Doc & """><sheets><sheet name=""" & sheetName & """ sheetId=""1"" r:id=""rId1""/></sheets></workbook>")
            Put(zip, "xl/_rels/workbook.xml.rels", "<Relationships xmlns=""" & Rels & """><Relationship Id=""rId1"" Type=""" & Doc & "/worksheet"" Target=""worksheets/sheet1.xml""/></Relationships>")
            Put(zip, "xl/worksheets/sheet1.xml", sheet.ToString() & "</sheetData></worksheet>")
        End Using
    End Sub

    Private Sub Put(ByVal zip As System.IO.Compression.ZipArchive, ByVal name As String, ByVal text As String)
        Using writer As New System.IO.StreamWriter(zip.CreateEntry(name).Open())
            writer.Write(text)
        End Using
    End Sub
End Module
