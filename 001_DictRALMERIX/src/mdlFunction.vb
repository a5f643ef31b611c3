''' <summary>
''' Shared text helpers for output: they turn dates into yyyy-MM-dd, make codes fixed-width with
''' leading zeros, collapse line breaks and repeated spaces, and write XML elements only when their
''' text is non-empty.
''' </summary>
Module mdlFunction
    Public Function Date4Str(ByVal str As String) As String
        ' A non-date gives an empty string, so XMLWriteElement then writes no element.
        If Len(str) <> 0 And IsDate(str) Then
            Return CDate(str).ToString("yyyy-MM-dd")
        Else
            Return ""
        End If
    End Function

    Public Sub XMLWriteElement(ByVal myXml As System.Xml.XmlTextWriter, ByVal strName As String, ByVal str As String)
        If Len(str) <> 0 Then
            myXml.WriteStartElement(strName)
            myXml.WriteString(str)
            myXml.WriteEndElement()
        End If
    End Sub

    Private Function blnRegExp(ByVal str As String, ByVal strRegExp As String) As Boolean
        ' The group with anchors makes every alternative in the pattern match the whole string,
        ' not a part of it.
        Dim objRegExp As New System.Text.RegularExpressions.Regex("^(?:" & strRegExp & ")$")
        blnRegExp = objRegExp.IsMatch(str)
    End Function

   
    Public Function str4Normal(ByVal str As String, ByVal Lng As Integer) As String
        str = Replace(Trim(str), " ", "")
        str = Replace(str, ".", "")
        ' For example, " 12.3" with width 5 becomes "123", then "00000123", then "00123". Longer
        ' input keeps only its last Lng characters.
        str4Normal = Right(New String("0"c, Lng) & str, Lng)
    End Function
    Public Function strDelvbLf(ByVal str As String)
        If (str Is Nothing) Then
            Return ""
        End If
        ' CR and LF are removed rather than replaced, so words on adjacent lines join.
        Return System.Text.RegularExpressions.Regex.Replace(str.Replace(vbCr, "").Replace(vbLf, ""), "[ ]+", " ")
    End Function
    Public Function CuteStr(ByVal str As String, ByVal Lng As Integer)
        CuteStr = Left(str, Lng)
    End Function
End Module
