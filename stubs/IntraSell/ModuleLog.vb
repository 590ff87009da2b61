' Stand-in for the maker's IntraSell_DLL library (ModuleLog, ModuleMessages), which can't be had.
Namespace IntraSell_DLL
    Public Module ModuleLog
        Private logFile As String = "intrasell.log"
        Private ReadOnly lockObj As New Object

        ''' <summary>Raised with each line written, newline included.</summary>
        Public Event LogEvent(logline As String)

        Public Sub Init(fileName As String)
            logFile = fileName
        End Sub

        Public Sub WriteLog(message As String)
            Dim line = Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & message & vbCrLf
            SyncLock lockObj
                Try
                    File.AppendAllText(logFile, line)
                Catch
                End Try
            End SyncLock
            RaiseEvent LogEvent(line)
        End Sub

        Public Sub WriteLog(ex As Exception)
            WriteLog(ex.GetType().Name & ": " & ex.Message & vbCrLf & ex.StackTrace)
        End Sub

        Public Sub WriteDebug(message As String)
            WriteLog("DEBUG " & message)
        End Sub
    End Module

    Public Module ModuleMessages
        ''' <summary>Logs the error; shows it in a notice window (not modal, so the timers go on) when show is True.</summary>
        Public Sub HandleAppError(ex As Exception, Optional context As String = Nothing, Optional show As Boolean = False)
            WriteLog(If(context Is Nothing, "", context & ": ") & ex.Message)
            WriteLog(ex)
            If show Then IntraSell_Net_Base.OnUiThread(Sub()
                                                           Dim notice As New Achtung
                                                           notice.ShowError(If(context, "Fehler"), ex.Message, Nothing)
                                                           notice.Show()
                                                       End Sub)
        End Sub
    End Module
End Namespace
