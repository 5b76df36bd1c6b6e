Imports System.ComponentModel
Imports System.Configuration.Install

''' <summary>
''' RunInstaller(True) makes the install tools run this class. It registers the service to start
''' automatically under the LocalSystem account.
''' </summary>
<RunInstaller(True)> Public Class ProjectInstaller
    Inherits System.Configuration.Install.Installer

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungscode nach dem InitializeComponent()-Aufruf ein.

    End Sub

    'Die Installer überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Komponenten-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Komponenten-Designer erforderlich.
    'Das Bearbeiten ist mit dem Komponenten-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.serviceProcessInstaller = New System.ServiceProcess.ServiceProcessInstaller()
        Me.serviceInstaller = New System.ServiceProcess.ServiceInstaller()
        '
        'serviceProcessInstaller
        '
        Me.serviceProcessInstaller.Account = System.ServiceProcess.ServiceAccount.LocalSystem
        Me.serviceProcessInstaller.Password = Nothing
        Me.serviceProcessInstaller.Username = Nothing
        '
        'serviceInstaller
        '
        Me.serviceInstaller.Description = "selnoTor software GmbH (Telephony Application Programming Interface)"
        Me.serviceInstaller.DisplayName = "selnoTor TAPI"
        Me.serviceInstaller.ServiceName = "selnoTor TAPI"
        Me.serviceInstaller.StartType = System.ServiceProcess.ServiceStartMode.Automatic
        '
        'ProjectInstaller
        '
        Me.Installers.AddRange(New System.Configuration.Install.Installer() {Me.serviceInstaller, Me.serviceProcessInstaller})

    End Sub

    Friend WithEvents serviceProcessInstaller As System.ServiceProcess.ServiceProcessInstaller
    ''' <summary>
    ''' The ServiceName given to serviceInstaller must match the one set in serviceMain, or the
    ''' installed entry will not match the running service.
    ''' </summary>
    Friend WithEvents serviceInstaller As System.ServiceProcess.ServiceInstaller

End Class
