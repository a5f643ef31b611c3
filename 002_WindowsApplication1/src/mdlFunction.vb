' String helpers that format dates, write optional XML elements, test whole-string regex matches,
' zero-pad, join lines, truncate and strip characters; the functions share no state.
Imports System.Text.RegularExpressions
Module mdlFunction
    Public Function Date4Str(ByVal str As String) As String
        ' Empty or unparseable input yields an empty string instead of an exception.
        If Len(str) <> 0 And IsDate(str) Then
            Return CDate(str).ToString("yyyy-MM-dd")
        Else
            Return ""
        End If
    End Function
    Sub XMLWriteElement(ByVal myXml As System.Xml.XmlTextWriter, _
            ByVal strName As String, ByVal str As String)
        ' A nonzero length converts to True, so an empty value writes no element at all.
        If Len(str) Then
            myXml.WriteStartElement(strName)
            myXml.WriteString(str)
            myXml.WriteEndElement()
        End If
    End Sub
    Function blnRegExp(ByVal str As String, ByVal strRegExp As String) As Boolean
        '<summary>  
        'Regular expression   -- 2009/04/28  
        '</summary>  
        If str Is Nothing Then
            str = ""
        End If
        Dim Result As Boolean = False
        ' Anchors make the pattern test the whole string, not a substring, even one with
        ' alternatives.
        Dim rgx As Regex = New Regex("^(?:" & strRegExp & ")$")
        Result = rgx.IsMatch(str)
        Return Result
    End Function
    Function str4Normal(ByVal str As String, ByVal Lng As Integer) As String
        str = Replace(Replace(Trim(str), " ", ""), ".", "")
        ' Example: " 12.3 " with Lng 5 becomes "123", then "00123"; longer input keeps only its
        ' rightmost Lng characters.
        str4Normal = Right(New String("0", Lng) & str, Lng)
    End Function
    Function strDelvbLf(ByVal str As String)
        If str Is Nothing Then
            strDelvbLf = ""
        Else
            ' Line breaks are dropped without a space, so adjacent lines join directly.
            strDelvbLf = Regex.Replace(str.Replace(vbCr, "").Replace(vbLf, ""), "[ ]+", " ")
        End If
    End Function

    Function CuteStr(ByVal str As String, ByVal Lng As Integer)
        CuteStr = Left(str, Lng)
    End Function
    Function ReplaceStr(ByVal strText As String)
        'Gets pattern and replacement.
        Dim strPattern As String = "(.*)[ДО](.*)"
        Dim strReplace As String = "${1}${2}"
        'Replaces the substrings of strText that match strPattern
        'with strReplace.
        ReplaceStr = Regex.Replace(strText, strPattern, strReplace, RegexOptions.IgnoreCase)
    End Function
End Module
