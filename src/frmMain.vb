''' <summary>
''' Hauptformular, das der Dienst erstellt und startet.
''' </summary>
Public Class frmMain
    Inherits System.Windows.Forms.Form

    Public bIsService As Boolean
    Public bNoStartDelay As Boolean
    Public bUseLog As Boolean
    Public bStopService As Boolean

    Public Sub StartUp()
        Try
            'Startverzögerung, die der Schalter -nostartdelay überspringt
            If Not bNoStartDelay Then
                WriteLog("Startverzögerung 30 Sekunden")
                Threading.Thread.Sleep(30000)
            End If

            WriteLog("selnoTor TAPI wird gestartet.")
        Catch ex As Exception
            cLog.WriteEventLog("selnoTor TAPI konnte nicht gestartet werden." & vbNewLine & ex.Message, EventLogEntryType.Error, 200)

            'Protokoll abschalten, damit der folgende Stopp nicht erneut daran scheitert
            bUseLog = False
            bStopService = True
        End Try
    End Sub

    Public Sub CloseApplication()
        WriteLog("selnoTor TAPI wird beendet.")
        Me.Close()
    End Sub

    Private Sub WriteLog(ByVal sText As String)
        If bUseLog Then cLog.WriteLog(sText)
    End Sub

End Class
