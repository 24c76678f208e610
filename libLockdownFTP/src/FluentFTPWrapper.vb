Imports System.IO
Imports System.Net.Security
Imports System.Security.Authentication
Imports FluentFTP
Imports FluentFTP.Logging

''' <summary>
''' Plain FTP and FTPS (explicit or implicit) over FluentFTP, set from the Config it is given.
''' </summary>
Public Class FluentFTPWrapper
    Implements IFTPClient

    Private _Client As FtpClient

    ''' <summary>
    ''' Built once here and used by every member of this class; Connect and Disconnect open and
    ''' close its session.
    ''' </summary>
    Public Sub New(Configuration As Config)
        ' Port 0 lets FluentFTP pick the protocol's default (21, or 990 for implicit FTPS).
        _Client = New FtpClient(Configuration.FTPAddress, Configuration.FTPLogin, Configuration.FTPPassword, Configuration.FTPOverridePort)
        ' FluentFTP's own log goes through a Log4NetLogger named "FluentFTP", configured from
        ' log4net.xml in the program's base folder rather than the current folder.
        _Client.Logger = New FtpLogAdapter(New Log4NetLogger("FluentFTP", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "log4net.xml"), False))

        ' Without UseFTPS the encryption mode stays at FluentFTP's default, which is plain FTP;
        ' UseFTPSImplicit is read only when UseFTPS is set.
        If Configuration.UseFTPS Then
            _Client.Config.EncryptionMode = If(Configuration.UseFTPSImplicit, FtpEncryptionMode.Implicit, FtpEncryptionMode.Explicit)
        End If

        ' No version checked leaves the choice to the system.
        Dim Versions As SslProtocols = SslProtocols.None
        ' Each flag of the TLSVersions bit mask adds one SslProtocols value; for example, a stored
        ' mask of 12 (TLSv1_2 Or TLSv1_3) gives Tls12 Or Tls13.
        If (Configuration.TLSVersions And Config.SupportedTLSVersions.TLSv1_0) <> 0 Then Versions = Versions Or SslProtocols.Tls
        If (Configuration.TLSVersions And Config.SupportedTLSVersions.TLSv1_1) <> 0 Then Versions = Versions Or SslProtocols.Tls11
        If (Configuration.TLSVersions And Config.SupportedTLSVersions.TLSv1_2) <> 0 Then Versions = Versions Or SslProtocols.Tls12
        If (Configuration.TLSVersions And Config.SupportedTLSVersions.TLSv1_3) <> 0 Then Versions = Versions Or SslProtocols.Tls13
        _Client.Config.SslProtocols = Versions

        ' Any FTPMode other than exactly "Active", including an empty one, gives passive mode; the
        ' Auto variants let FluentFTP try more than one data command of that mode.
        _Client.Config.DataConnectionType = If(Configuration.FTPMode = "Active", FtpDataConnectionType.AutoActive, FtpDataConnectionType.AutoPassive)

        ' Copied into a local so the handler keeps the validation type as it was at construction;
        ' a later change to Configuration does not reach this client.
        Dim ValidationType As String = Configuration.FTPServerValidationType
        AddHandler _Client.ValidateCertificate,
            Sub(Control, e)
                ' "None" accepts any certificate, "Automatic No Name Check" tolerates only a host
                ' name mismatch, and any other value, such as "Automatic", goes to MyPolicy.
                Select Case ValidationType
                    Case "None"
                        e.Accept = True
                    Case "Automatic No Name Check"
                        ' The name-mismatch bit is masked off first: PolicyErrors of
                        ' RemoteCertificateNameMismatch (2) alone becomes None and is accepted,
                        ' while RemoteCertificateChainErrors (4) is refused.
                        e.Accept = (e.PolicyErrors And Not SslPolicyErrors.RemoteCertificateNameMismatch) = SslPolicyErrors.None
                    Case Else
                        e.Accept = New MyPolicy().CheckValidationResult(Nothing, e.Certificate, Nothing, e.PolicyErrors)
                End Select
            End Sub
    End Sub

    Public ReadOnly Property WorkingDirectory As String Implements IFTPClient.WorkingDirectory
        Get
            Return _Client.GetWorkingDirectory()
        End Get
    End Property

    ''' <summary>
    ''' True once logged in; False when the server cannot be reached, refuses the login or fails
    ''' the certificate check.
    ''' </summary>
    Public Function Connect() As Boolean Implements IFTPClient.Connect
        Try
            _Client.Connect()
            ' Every exception, including a certificate refused by the handler above or a refused
            ' login, is logged and turned into False, so callers check the result instead of
            ' catching; a Connect that does not throw still gives False if the session is not
            ' authenticated.
            Return _Client.IsAuthenticated
        Catch ex As Exception
            log4net.LogManager.GetLogger(Me.GetType()).Error($"Could not connect to {_Client.Host}: {ex.Message}")
            Return False
        End Try
    End Function

    Public Function Disconnect() As Boolean Implements IFTPClient.Disconnect
        ' The result is always True; a failure shows only as an exception from FluentFTP.
        _Client.Disconnect()
        Return True
    End Function

    Public Sub DownloadFile(LocalFilePath As String, RemoteFileName As String) Implements IFTPClient.DownloadFile
        ' The local path comes first here, and an existing local file of that name is overwritten.
        _Client.DownloadFile(LocalFilePath, RemoteFileName, FtpLocalExists.Overwrite)
    End Sub

    Public Sub Upload(LocalFilePath As String, RemoteFileName As String) Implements IFTPClient.Upload
        ' An existing remote file of that name is overwritten.
        _Client.UploadFile(LocalFilePath, RemoteFileName, FtpRemoteExists.Overwrite)
    End Sub

    Public Function ListRemoteFiles(RemoteDirectory As String) As List(Of IFTPFile) Implements IFTPClient.ListRemoteFiles
        ' Only FtpObjectType.File entries get IsFile True, so folders and links both come out as
        ' non-files.
        Return _Client.GetListing(RemoteDirectory).Select(Function(Item) CType(New FTPFile(Item.Name, Item.FullName, Item.Size, Item.Type = FtpObjectType.File), IFTPFile)).ToList
    End Function

    Public Function ArchiveFile(RemoteDirectory As String, FileName As String) As Boolean Implements IFTPClient.ArchiveFile
        ' Trailing slashes are trimmed, so "/out/" and "/out" with "a.txt" both move to
        ' "/out/Archive/a.txt"; an archived file of the same name is replaced.
        Return _Client.MoveFile($"{RemoteDirectory.TrimEnd("/"c)}/{FileName}", $"{RemoteDirectory.TrimEnd("/"c)}/Archive/{FileName}", FtpRemoteExists.Overwrite)
    End Function

    Public Function DeleteFile(FullName As String) As Boolean Implements IFTPClient.DeleteFile
        ' Always True; a failed delete shows only as an exception.
        _Client.DeleteFile(FullName)
        Return True
    End Function

    Public Function DirectoryExists(RemoteDirectory As String) As Boolean Implements IFTPClient.DirectoryExists
        Return _Client.DirectoryExists(RemoteDirectory)
    End Function

    Public Function CreateDirectory(RemoteDirectory As String) As Boolean Implements IFTPClient.CreateDirectory
        Return _Client.CreateDirectory(RemoteDirectory)
    End Function

    Public Sub ChangeWorkingDirectory(RemoteDirectory As String) Implements IFTPClient.ChangeWorkingDirectory
        ' Later relative paths resolve against this folder.
        _Client.SetWorkingDirectory(RemoteDirectory)
    End Sub

    Public Sub RenameFile(FromName As String, ToName As String) Implements IFTPClient.RenameFile
        _Client.Rename(FromName, ToName)
    End Sub
End Class
