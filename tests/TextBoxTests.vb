''' <summary>
''' Jobs 2 and 5: the rules of the two text boxes, the same in both programs; this file is
''' compiled into both test projects, each with its own frmMain.
''' </summary>
Public Class TextBoxTests
    ''' <summary>Raises KeyPress on box with text already in it and tells whether the key was refused.</summary>
    Private Shared Function Refused(ByVal box As Control, ByVal text As String, ByVal key As Char) As Boolean
        box.Text = text
        Dim args As New KeyPressEventArgs(key)
        CallHidden(box, "OnKeyPress", args)
        Return args.Handled
    End Function

    <Fact>
    Public Sub TextBoxesTakeOnlyDigitsAndBackspaceUpToTheirLength()
        Using form As New frmMain()
            For Each pair In {Tuple.Create("txtCodeOrg", "015"), Tuple.Create("txtPackage", "01")}
                Dim box = form.Controls(pair.Item1)
                Assert.False(Refused(box, pair.Item2, "7"c))
                Assert.True(Refused(box, pair.Item2, "a"c))
                Assert.True(Refused(box, pair.Item2 & "0", "7"c))
                Assert.False(Refused(box, pair.Item2 & "0", ControlChars.Back))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub MouseButtonOtherThanLeftMakesBoxReadOnlyUntilItLosesFocus()
        Using form As New frmMain()
            For Each box As TextBox In {form.Controls("txtCodeOrg"), form.Controls("txtPackage")}
                CallHidden(box, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))
                Assert.True(box.ReadOnly)
                CallHidden(box, "OnLostFocus", EventArgs.Empty)
                Assert.False(box.ReadOnly)
                box.ReadOnly = True
                CallHidden(box, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
                Assert.False(box.ReadOnly)
            Next
        End Using
    End Sub
End Class
