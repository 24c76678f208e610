Imports System.IO
Imports Renci.SshNet

''' <summary>
''' SFTP over SSH.NET, set from the Config it is given: a password login, or the private key
''' file SSHCertificate with CertPassphrase when SSHCertificate is set.
''' </summary>
Public Class SSHNetWrapper
    Implements IFTPClient

    Private _Client As SftpClient

    Public Sub New(Configuration As Config)
        ' An override port of 0 means the SFTP default, 22; any other value, such as 2222, is used
        ' as given.
        Dim Port As Integer = If(Configuration.FTPOverridePort = 0, 22, Configuration.FTPOverridePort)

        ' An empty SSHCertificate selects a password login. Otherwise FTPPassword is not used at
        ' all, and PrivateKeyFile reads the key file at once, so a missing key file or a wrong
        ' passphrase throws here rather than in Connect.
        If String.IsNullOrEmpty(Configuration.SSHCertificate) Then
            _Client = New SftpClient(Configuration.FTPAddress, Port, Configuration.FTPLogin, Configuration.FTPPassword)
        Else
            _Client = New SftpClient(Configuration.FTPAddress, Port, Configuration.FTPLogin, New PrivateKeyFile(Configuration.SSHCertificate, Configuration.CertPassphrase))
        End If
    End Sub

    Public ReadOnly Property WorkingDirectory As String Implements IFTPClient.WorkingDirectory
        Get
            Return _Client.WorkingDirectory
        End Get
    End Property

    ''' <summary>
    ''' True once logged in; False when the server cannot be reached or refuses the login.
    ''' </summary>
    Public Function Connect() As Boolean Implements IFTPClient.Connect
        Try
            _Client.Connect()
            ' Any exception is logged with the host and becomes False, as in the FTP wrapper.
            Return _Client.IsConnected
        Catch ex As Exception
            log4net.LogManager.GetLogger(Me.GetType()).Error($"Could not connect to {_Client.ConnectionInfo.Host}: {ex.Message}")
            Return False
        End Try
    End Function

    Public Function Disconnect() As Boolean Implements IFTPClient.Disconnect
        ' Always True; failures show only as exceptions.
        _Client.Disconnect()
        Return True
    End Function

    Public Sub DownloadFile(LocalFilePath As String, RemoteFileName As String) Implements IFTPClient.DownloadFile
        ' File.Create creates or truncates the local file before the transfer starts, so a
        ' download that fails leaves an empty or partial file behind.
        Using LocalFile As FileStream = File.Create(LocalFilePath)
            _Client.DownloadFile(RemoteFileName, LocalFile)
        End Using
    End Sub

    Public Sub Upload(LocalFilePath As String, RemoteFileName As String) Implements IFTPClient.Upload
        Using LocalFile As FileStream = File.OpenRead(LocalFilePath)
            ' True allows an existing remote file to be overwritten.
            _Client.UploadFile(LocalFile, RemoteFileName, True)
        End Using
    End Sub

    Public Function ListRemoteFiles(RemoteDirectory As String) As List(Of IFTPFile) Implements IFTPClient.ListRemoteFiles
        ' SSH.NET's listing also includes the "." and ".." entries; these, like folders and links,
        ' get IsFile False because only regular files count.
        Return _Client.ListDirectory(RemoteDirectory).Select(Function(Item) CType(New FTPFile(Item.Name, Item.FullName, Item.Length, Item.IsRegularFile), IFTPFile)).ToList
    End Function

    Public Function ArchiveFile(RemoteDirectory As String, FileName As String) As Boolean Implements IFTPClient.ArchiveFile
        ' True requests a POSIX rename, which replaces an existing file under Archive; the result
        ' is always True and failures throw.
        _Client.RenameFile($"{RemoteDirectory.TrimEnd("/"c)}/{FileName}", $"{RemoteDirectory.TrimEnd("/"c)}/Archive/{FileName}", True)
        Return True
    End Function

    Public Function DeleteFile(FullName As String) As Boolean Implements IFTPClient.DeleteFile
        _Client.DeleteFile(FullName)
        Return True
    End Function

    Public Function DirectoryExists(RemoteDirectory As String) As Boolean Implements IFTPClient.DirectoryExists
        ' Exists is True for any existing path, whether a file or a folder.
        Return _Client.Exists(RemoteDirectory)
    End Function

    Public Function CreateDirectory(RemoteDirectory As String) As Boolean Implements IFTPClient.CreateDirectory
        ' Always True; SSH.NET throws on failure.
        _Client.CreateDirectory(RemoteDirectory)
        Return True
    End Function

    Public Sub ChangeWorkingDirectory(RemoteDirectory As String) Implements IFTPClient.ChangeWorkingDirectory
        _Client.ChangeDirectory(RemoteDirectory)
    End Sub

    ''' <summary>
    ''' An existing file under ToName is replaced.
    ''' </summary>
    Public Sub RenameFile(FromName As String, ToName As String) Implements IFTPClient.RenameFile
        _Client.RenameFile(FromName, ToName, True)
    End Sub
End Class
