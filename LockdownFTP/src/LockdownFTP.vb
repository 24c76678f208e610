' Runs as a service that periodically reloads Config.xml and synchronizes each configured folder
' pair with an FTP server. OnStart sets the working directory, opens a rolling log and starts the
' timer. Each timer tick reloads the config, resets the timer interval from it, and syncs each
' folder pair by one of two methods. Errors go to the event log, with config problems reported at
' most once per 15 minutes. If a tick fails outside the per-pair handlers, Count causes the next
' three ticks to be skipped.
Imports System.Timers
Imports libLockdownFTP
Imports System.IO
Imports EnterpriseDT.Util.Debug

Public Class LockdownFTP

    ''' <summary>
    ''' The first tick comes after 15 seconds; later ticks use the interval read from the config.
    ''' </summary>
    Private WithEvents _Timer As New Timers.Timer(15000)

    ''' <summary>
    ''' Starts at DateTime.MinValue, so the first config error is always logged.
    ''' </summary>
    Private _LastConfigError As DateTime

    Private _Config As libLockdownFTP.Config
    Private _FTPThread As Threading.Thread
    Private _Logger As Logger
    ''' <summary>
    ''' Tick gate: it is 0 after a completed pass, so the next tick runs; an escaped exception
    ''' leaves it at 1, ticks then bump it to 2, 3, 4, and the fourth tick runs again.
    ''' </summary>
    Dim Count As Integer

    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Makes the relative path Config.xml used in the tick handler resolve in the program's
        ' folder.
        System.IO.Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)

        Try
            Dim di As New IO.DirectoryInfo(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs"))
            If di.Exists = False Then
                di.Create()
            End If

            ' Log file capped at 25,000,000 bytes, keeping 5 rolled files.
            Dim rlf As New EnterpriseDT.Util.Debug.RollingFileAppender(System.IO.Path.Combine(di.FullName, "LockdownFTP.log"), 25000000L, 5)
            Logger.ClearAppenders()

            Logger.AddAppender(rlf)
            Logger.ShowTimestamp = True
            Logger.CurrentLevel = Level.INFO

            _Logger = Logger.GetLogger(GetType(FolderPair))

        Catch ex As Exception
            ' If this fails, _Logger stays Nothing, the timer still starts, and alternate-path
            ' pairs then get Nothing as their logger.
            EventLog.WriteEntry("LockdownFTP", "Error opening the log: " & ex.ToString, EventLogEntryType.Error)
        End Try

        _Timer.Start()
    End Sub

    Protected Overrides Sub OnStop()

    End Sub


    Private Sub _Timer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _Timer.Elapsed
        Try
            If (Count = 0) Or (Count > 3) Then
                Count += 1

                If System.IO.File.Exists("Config.xml") Then
                    Try
                        ' On failure _Config keeps the last good load; if there never was one, the
                        ' next line throws and the outer handler catches it, leaving Count at 1.
                        _Config = New libLockdownFTP.Config("Config.xml")
                    Catch ex As Exception
                        If DateTime.Now.Subtract(_LastConfigError).TotalMinutes > 15 Then
                            System.Diagnostics.EventLog.WriteEntry("LockdownFTP", "Error loading config.xml: " & ex.ToString, EventLogEntryType.Error)
                            _LastConfigError = DateTime.Now
                        End If
                    End Try

                    ' Minutes to milliseconds, e.g. FTPInterval 5 gives 300000 ms.
                    _Timer.Interval = (_Config.FTPInterval * 60 * 1000)

                    Dim FolderPairs As List(Of libLockdownFTP.FolderPair) = _Config.GetFolderPairs()

                    For Each fp In FolderPairs
                        Try
                            Dim ftpType As EnterpriseDT.Net.Ftp.FileTransferProtocol
                            Dim ftpServerValidation As FolderPair.FTPServerValidationType
                            Dim ftpMode As FolderPair.FTPModes

                            ' These settings are only worked out for the alternate path; the basic
                            ' SynchronizeFiles call never reads them.
                            If _Config.UseAltFTP Then
                                If _Config.FTPMode = "Active" Then
                                    ftpMode = FolderPair.FTPModes.Active
                                Else
                                    ftpMode = FolderPair.FTPModes.Passive
                                End If

                                ' Explicit FTPS wins over implicit FTPS, which wins over SFTP;
                                ' plain FTP only if none is set.
                                If _Config.UseFTPS Then
                                    ftpType = EnterpriseDT.Net.Ftp.FileTransferProtocol.FTPSExplicit
                                Else
                                    If _Config.UseFTPSImplicit Then
                                        ftpType = EnterpriseDT.Net.Ftp.FileTransferProtocol.FTPSImplicit
                                    Else
                                        If _Config.UseSFTP Then
                                            ftpType = EnterpriseDT.Net.Ftp.FileTransferProtocol.SFTP
                                        Else
                                            ftpType = EnterpriseDT.Net.Ftp.FileTransferProtocol.FTP
                                        End If
                                    End If
                                End If

                                Select Case _Config.FTPServerValidationType
                                    Case "None"
                                        ftpServerValidation = FolderPair.FTPServerValidationType.None
                                    Case "Automatic"
                                        ftpServerValidation = FolderPair.FTPServerValidationType.Automatic
                                    Case "Automatic No Name Check"
                                        ftpServerValidation = FolderPair.FTPServerValidationType.AutomaticNoNameCheck
                                    ' Any unrecognised text, including an empty value, selects
                                    ' Callback validation.
                                    Case Else
                                        ftpServerValidation = FolderPair.FTPServerValidationType.Callback
                                End Select
                            End If


                            If _Config.UseAltFTP Then
                                fp.Logger = _Logger
                                fp.SynchronizeFilesEDT(_Config.FTPAddress, _Config.FTPLogin, _Config.FTPPassword, ftpType, ftpMode, ftpServerValidation, _Config.TemporaryExtension, _Config.SSHCertificate, _Config.FTPOverridePort)
                            Else
                                fp.SynchronizeFiles(_Config.FTPAddress, _Config.FTPLogin, _Config.FTPPassword)
                            End If
                        Catch ex As Exception
                            ' Caught per pair so one failing pair does not stop the others or
                            ' change Count.
                            EventLog.WriteEntry("Failed to synchronize. Local Folder: " & fp.LocalFolder & " Remote Folder: " & fp.RemoteFolder & " type: " & fp.SyncMethod & vbCrLf & vbCrLf & ex.ToString)
                        End Try
                    Next
                Else
                    If DateTime.Now.Subtract(_LastConfigError).TotalMinutes > 15 Then
                        EventLog.WriteEntry("LockdownFTP", "Config.xml does not exist", EventLogEntryType.Error)
                        _LastConfigError = DateTime.Now
                    End If

                End If
                ' Reached only when the pass finishes without an escaped exception, so the next
                ' tick runs again.
                Count = 0
            Else
                Count += 1
            End If

        Catch ex As Exception
            EventLog.WriteEntry("LockdownFTP", ex.ToString, EventLogEntryType.Error)
        End Try

        ' Keeps the timer enabled after every tick, including ones that failed.
        _Timer.Enabled = True
    End Sub
End Class
