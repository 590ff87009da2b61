' Converts a JSON token holding Unix-epoch milliseconds into a local Date. The text "ASAP", or any
' value that cannot be converted, yields the current time, and failures are logged.
Imports System.Globalization
Imports IntraSell_DLL

Public Class DateTimeUtils

    Public Shared Function TimestampToDate(ByVal jToken) As Date
        Try
            If jToken.ToString() = "ASAP" Then
                Return Now
            End If
            Dim origin As DateTime = DateTime.ParseExact("19700101", "yyyyMMdd", CultureInfo.InvariantCulture)
            ' Braces are stripped before the string-to-Double conversion. For example, "{1000}"
            ' gives 1970-01-01 00:00:01 UTC, which is then shifted to local time.
            Return DateTime.SpecifyKind(origin, DateTimeKind.Utc).AddMilliseconds(Clean(jToken)).ToLocalTime()
        Catch ex As Exception
            ModuleLog.WriteLog("TimestampToDate kann den jtoken  " & jToken & " nicht konvertieren. Error:  " & ex.Message)
            Return Now
        End Try

    End Function

    Public Shared Function Clean(s As String)
        Return s.Replace("{", "").Replace("}", "")
    End Function
End Class
