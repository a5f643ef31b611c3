''' <summary>
''' Jobs 1 and 4: the start through the program's own entry point (My.Application's Sub Main), with
''' only the export button shown. This file is compiled into both test projects.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub StartShowsMainFormWithOnlyExportButtonAndEndsWhenItCloses()
        Dim shown As Form = Nothing
        Dim texts As String() = Nothing
        Dim buttons As String() = Nothing
        Using closer As New Timer With {.Interval = 300}
            AddHandler closer.Tick, Sub()
                                        closer.Stop()
                                        shown = Application.OpenForms.OfType(Of frmMain)().Single(Function(f) f.Visible)
                                        texts = {shown.Text, shown.Controls("txtCodeOrg").Text, shown.Controls("txtPackage").Text, shown.Controls("btnExport").Text}
                                        buttons = shown.Controls.OfType(Of Button)().Where(Function(b) b.Visible).Select(Function(b) b.Name).ToArray()
                                        shown.Close()
                                    End Sub
            closer.Start()
            GetType(frmMain).Assembly.EntryPoint.Invoke(Nothing, {New String() {}})
        End Using

        Dim title As String = If(GetType(frmMain).Assembly.GetName().Name = "DictRALMERIX", "EGISSO RALMERIX", "EGISSO FaktNazn")
        Assert.Equal({title, "0150", "001", "Экспортировать в XML"}, texts)
        Assert.Equal({"btnExport"}, buttons)
        Assert.True(shown.IsDisposed)
    End Sub
End Class
