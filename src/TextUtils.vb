Imports System.Text

Public Class TextUtils

    Public Shared Function StripUnicodeCharactersFromString(inputValue As String) As String
        Dim sb = New StringBuilder()
        ' Compatibility decomposition turns, for example, the "ﬁ" ligature into "fi"; every
        ' character with code 1024 or above, such as Cyrillic, is then dropped.
        sb.Append(inputValue.Normalize(NormalizationForm.FormKD).Where(Function(x) Convert.ToInt32(x) < 1024).ToArray())
        Return sb.ToString()
    End Function

End Class
