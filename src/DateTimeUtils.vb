' Turns JSON timestamp tokens holding epoch milliseconds into local DateTime values. Clean strips
' braces and parses the number, and TimestampToDate logs any failure and returns the current time.
Option Strict On
Imports System.Globalization
Imports IntraSell_DLL

Public Class DateTimeUtils
    ''' <summary>
    ''' Wandelt einen Timestamp in ein Datum um.
    ''' </summary>
    ''' <param name="jToken">Beispiel "{/Date(1568382600000+0200)/}"</param>
    ''' <returns></returns>
    Public Shared Function TimestampToDate(ByVal jToken As Object) As DateTime
        Try
            If jToken.ToString() = "ASAP" Then Return Now()
            Dim d1970 As DateTime = DateTime.ParseExact("19700101", "yyyyMMdd", CultureInfo.InvariantCulture)
            ' The epoch is marked UTC so ToLocalTime shifts it; "{1000}" becomes one second past
            ' the epoch, then local time.
            Return DateTime.SpecifyKind(d1970, DateTimeKind.Utc).AddMilliseconds(Clean(jToken.ToString())).ToLocalTime()
        Catch ex As Exception
            WriteLog("TimestampToDate kann den jtoken  " & jToken.ToString() & " nicht konvertieren. Error:  " & ex.Message)
            Return Now()
        End Try
    End Function

    Public Shared Function Clean(s As String) As Double
        ' Parses with the current culture; only braces are stripped, so other non-numeric text
        ' throws.
        Return Double.Parse(s.Replace("{", "").Replace("}", ""))
    End Function

End Class
