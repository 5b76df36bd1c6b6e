''' <summary>
''' Ereignisprotokoll (Quelle "selnoTor TAPI") und das Protokoll, das der Schalter -p anfordert.
''' </summary>
Public Class cLog

    Private Const sSource As String = "selnoTor TAPI"

    'Registriert die Ereignisquelle im Anwendungsprotokoll, falls sie fehlt
    Public Shared Sub InitEventLog()
        If Not EventLog.SourceExists(sSource) Then
            EventLog.CreateEventSource(sSource, "Application")
        End If
    End Sub

    Public Shared Sub WriteEventLog(ByVal sText As String, ByVal eType As EventLogEntryType, ByVal iEventID As Integer)
        EventLog.WriteEntry(sSource, sText, eType, iEventID)
    End Sub

    'Hängt eine Zeile mit Datum und Uhrzeit an "selnoTor TAPI.log" im Programmordner an
    Public Shared Sub WriteLog(ByVal sText As String)
        Dim sLogFile As String = System.Windows.Forms.Application.StartupPath & "\" & sSource & ".log"
        IO.File.AppendAllText(sLogFile, Now.ToString("dd.MM.yyyy HH:mm:ss") & " " & sText & vbNewLine)
    End Sub

End Class
