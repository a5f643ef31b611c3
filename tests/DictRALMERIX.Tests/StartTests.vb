''' <summary>Job 1: the start.</summary>
Public Class StartTests
    <Fact>
    Public Sub StartShowsMainFormAndEndsWhenItCloses()
        Dim shown As Form = Nothing
        Dim texts As String() = Nothing
        Using closer As New Timer With {.Interval = 300}
            AddHandler closer.Tick, Sub()
                                        closer.Stop()
                                        shown = Application.OpenForms.OfType(Of frmMain)().Single(Function(f) f.Visible)
                                        texts = {shown.Text, shown.Controls("txtCodeOrg").Text, shown.Controls("txtPackage").Text, shown.Controls("btnExport").Text}
                                        shown.Close()
                                    End Sub
            closer.Start()
            GetType(frmMain).Assembly.EntryPoint.Invoke(Nothing, {New String() {}})
        End Using

        Assert.Equal({"EGISSO RALMERIX", "0150", "001", "Экспортировать в XML"}, texts)
        Assert.True(shown.IsDisposed)
    End Sub
End Class
