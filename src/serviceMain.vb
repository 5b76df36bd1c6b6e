<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class serviceMain
    Inherits System.ServiceProcess.ServiceBase

    Private frm As frmMain
    Private bNoStartDelay As Boolean
    Private bUseLog As Boolean
    Private sFile As String

    ''' <summary>
    ''' The event log is set up here so that OnStart and OnStop can write to it.
    ''' </summary>
    Public Sub New(ByVal cmdArgs() As String)
        InitializeComponent()

        'Initialisiere Logging
        cLog.InitEventLog()
    End Sub

    'UserService overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main(ByVal cmdArgs() As String)
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ServicesToRun = New System.ServiceProcess.ServiceBase() {New serviceMain(cmdArgs)}

        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'serviceMain
        '
        Me.ServiceName = "selnoTor TAPI"

    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        'Check Command Line Arguments
        Dim sCheckCmdArgs As String = ""

        If args.Count > 0 Then
            For i As Integer = 0 To args.Count - 1
                sCheckCmdArgs = args(i).ToLower
                ' Switches match case-insensitively and by substring, so any argument containing
                ' "-p" turns on logging. One argument sets at most one flag.
                If sCheckCmdArgs.IndexOf("-nostartdelay") > -1 Then
                    bNoStartDelay = True
                ElseIf sCheckCmdArgs.IndexOf("-p") > -1 Then
                    bUseLog = True
                End If
            Next
        End If

        'Write Event Log (Start)
        cLog.WriteEventLog("selnoTor TAPI wurde gestartet." & vbNewLine & "Version " & cDefaultFunctions.GetVersion, EventLogEntryType.Information, 100)

        'Warte 3 Sekunden, bis der Start erfolgen kann
        Threading.Thread.Sleep(3000)

        'Starte den Main Thread
        Dim thServiceStart As New System.Threading.Thread(AddressOf StartService)
        ' StartUp runs on its own thread so OnStart can return without waiting for it. The
        ' 3-second wait above runs even with -nostartdelay.
        thServiceStart.Start()

    End Sub

    Private Sub StartService()
        sFile = "talreDex_Checker.exe"
        sFile = System.Windows.Forms.Application.StartupPath & "\" & sFile

        'Kill old checker process
        If IO.File.Exists(sFile) Then
            Try
                cDefaultFunctions.KillProcess(sFile, False)
                ' Polls up to 11 times, 500 ms apart (about 5.5 s at most), stopping once
                ' CloseProcess returns False.
                For i As Integer = 0 To 10
                    If cDefaultFunctions.CloseProcess(sFile, True) = False Then
                        Exit For
                    Else
                        Threading.Thread.Sleep(500)
                    End If
                Next
                ' The checker is started only if this last check returns False. Any exception here
                ' is written to the event log (event 300) so the form still starts.
                If cDefaultFunctions.CloseProcess(sFile, True) = False Then
                    Process.Start(sFile, "FROM_SERVICE")
                End If
            Catch ex As Exception
                cLog.WriteEventLog("talreDex_Checker konnte nicht neu gestartet werden." & vbNewLine & ex.Message, EventLogEntryType.Error, 300)
            End Try
        End If

        frm = New frmMain
        frm.bIsService = True
        frm.bNoStartDelay = bNoStartDelay
        frm.bUseLog = bUseLog

        'Starte den Service
        frm.StartUp()

        'Check if Service stop is requested
        If frm.bStopService = True Then
            'Request Stop Service
            Me.Stop()
        End If

    End Sub

    ''' <summary>
    ''' frm is Nothing and sFile is unset if the stop comes before StartService has run.
    ''' </summary>
    Protected Overrides Sub OnStop()
        'Kill Process
        cDefaultFunctions.KillProcess(sFile, False)

        If Not frm Is Nothing Then
            frm.CloseApplication()
            frm.Dispose()
        End If

        'Write Event Log (Stop)
        cLog.WriteEventLog("selnoTor TAPI wurde beendet.", EventLogEntryType.Information, 400)
    End Sub

End Class
