''' <summary>
''' Allgemeine Funktionen: Version des Programms, Beenden und Prüfen von Prozessen.
''' </summary>
Public Class cDefaultFunctions

    Public Shared Function GetVersion() As String
        Return Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString
    End Function

    'Beendet alle laufenden Prozesse der Programmdatei sFile (gesucht über den Prozessnamen)
    Public Shared Sub KillProcess(ByVal sFile As String, ByVal bWaitForExit As Boolean)
        'Ohne Datei (Stopp vor dem Start) gibt es nichts zu beenden
        If sFile Is Nothing Then Exit Sub

        For Each oProcess As Process In GetProcesses(sFile)
            oProcess.Kill()
            If bWaitForExit Then oProcess.WaitForExit()
        Next
    End Sub

    'True, solange ein Prozess der Programmdatei sFile läuft; ohne bCheckOnly wird jeder zuerst zum Schließen aufgefordert
    Public Shared Function CloseProcess(ByVal sFile As String, ByVal bCheckOnly As Boolean) As Boolean
        If Not bCheckOnly Then
            For Each oProcess As Process In GetProcesses(sFile)
                oProcess.CloseMainWindow()
            Next
        End If

        Return GetProcesses(sFile).Length > 0
    End Function

    Private Shared Function GetProcesses(ByVal sFile As String) As Process()
        Return Process.GetProcessesByName(IO.Path.GetFileNameWithoutExtension(sFile))
    End Function

End Class
