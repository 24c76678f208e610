Imports System.IO
Imports libLockdownFTP

''' <summary>
''' The loopback servers that .ci/run starts for the user lockdownftp: vsftpd with plain FTP and
''' explicit FTPS on the default port 21 and implicit FTPS on 2990 (a self-signed certificate),
''' and sshd with SFTP on 2222.
''' </summary>
Friend Module Servers
    Public Const Address As String = "127.0.0.1"
    Public Const Login As String = "lockdownftp"
    Public Const Password As String = "Lockdown-Test-1"
    Public Const KeyFile As String = "/tmp/lockdownftp-servers/id_rsa"
    Public Const KeyPassphrase As String = "Key-Pass-1"

    ''' <summary>
    ''' A new folder in the FTP user's home holding the named files, open to that user.
    ''' </summary>
    Public Function NewRemoteFolder(ParamArray Files() As String) As String
        Dim Folder As String = $"/home/{Login}/{Guid.NewGuid():N}"
        Directory.CreateDirectory(Folder)
        For Each Name In Files
            File.WriteAllText(Path.Combine(Folder, Name), "remote " & Name)
        Next
        Process.Start("chmod", $"-R a+rwX {Folder}").WaitForExit()
        Return Folder
    End Function

    Public Function NewLocalFolder(ParamArray Files() As String) As String
        Dim Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        For Each Name In Files
            File.WriteAllText(Path.Combine(Folder, Name), "local " & Name)
        Next
        Return Folder
    End Function

    Public Function NewPair(LocalFolder As String, RemoteFolder As String, SyncMethod As FolderPair.SyncMethods, FileDisposal As FolderPair.FileDisposalTypes) As FolderPair
        Return New FolderPair With {.LocalFolder = LocalFolder, .RemoteFolder = RemoteFolder, .SyncMethod = SyncMethod, .FileDisposal = FileDisposal}
    End Function

    ''' <summary>
    ''' Writes a config file for "FTP", "FTPS", "FTPSImplicit" or "SFTP" with these pairs and
    ''' returns it, with its path, a new one unless a path is given.
    ''' </summary>
    Public Function NewConfig(Protocol As String, ByRef ConfigPath As String, ParamArray Pairs() As FolderPair) As Config
        ConfigPath = If(ConfigPath, Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml"))
        Dim Result As New Config(ConfigPath) With {
            .FTPAddress = Address,
            .FTPLogin = Login,
            .FTPPassword = Password,
            .FTPServerValidationType = "None",
            .TemporaryExtension = ".part",
            .UseFTPS = Protocol.StartsWith("FTPS"),
            .UseFTPSImplicit = Protocol = "FTPSImplicit",
            .UseSFTP = Protocol = "SFTP",
            .FTPOverridePort = If(Protocol = "SFTP", 2222, If(Protocol = "FTPSImplicit", 2990, 0))
        }
        Result.SaveFolderPairs(Pairs.ToList())
        Result.Save()
        Return Result
    End Function
End Module
