Imports System.IO
Imports libLockdownFTP
Imports Xunit

''' <summary>
''' LockdownFTPProcessor.Start against the loopback servers, through a Config file as the programs
''' write it.
''' </summary>
Public Class ProcessorTests
    ''' <summary>
    ''' Nothing until NewConfig fills it ByRef with a new temporary path; later calls in the same
    ''' test reuse that path.
    ''' </summary>
    Private ConfigPath As String

    ''' <summary>
    ''' Each call writes the config, then runs a single pass through a fresh processor that reads
    ''' the file back.
    ''' </summary>
    Private Sub Sync(Protocol As String, ParamArray Pairs() As FolderPair)
        NewConfig(Protocol, ConfigPath, Pairs)
        Call New LockdownFTPProcessor(ConfigPath).Start()
    End Sub

    <Theory>
    <InlineData("FTP")>
    <InlineData("FTPSImplicit")>
    <InlineData("SFTP")>
    Public Sub DownloadThenDelete(Protocol As String)
        Dim Remote As String = NewRemoteFolder("a.txt", "b.txt")
        Directory.CreateDirectory(Path.Combine(Remote, "sub"))
        Dim Local As String = NewLocalFolder()

        ' The theory covers plain FTP on port 21, implicit FTPS on 2990 and SFTP on 2222.
        Sync(Protocol, NewPair(Local, Remote, FolderPair.SyncMethods.Download, FolderPair.FileDisposalTypes.Delete))

        Assert.Equal("remote a.txt", File.ReadAllText(Path.Combine(Local, "a.txt")))
        Assert.Equal("remote b.txt", File.ReadAllText(Path.Combine(Local, "b.txt")))
        ' Both files were deleted after their download, while the subfolder is neither fetched nor
        ' removed.
        Assert.Equal({"sub"}, Directory.GetFileSystemEntries(Remote).Select(AddressOf Path.GetFileName))
    End Sub

    <Theory>
    <InlineData("FTPS")>
    <InlineData("SFTP")>
    Public Sub DownloadThenArchiveOnTheServer(Protocol As String)
        Dim Remote As String = NewRemoteFolder("a.txt")
        Dim Local As String = NewLocalFolder()

        ' "FTPS" is explicit FTPS on the default port; the Archive folder does not exist
        ' beforehand.
        Sync(Protocol, NewPair(Local, Remote, FolderPair.SyncMethods.Download, FolderPair.FileDisposalTypes.Archive))

        Assert.True(File.Exists(Path.Combine(Local, "a.txt")))
        Assert.False(File.Exists(Path.Combine(Remote, "a.txt")))
        Assert.Equal("remote a.txt", File.ReadAllText(Path.Combine(Remote, "Archive", "a.txt")))
    End Sub

    <Fact>
    Public Sub DownloadIgnoreSkipsAFileAlreadyHere()
        Dim Remote As String = NewRemoteFolder("a.txt", "b.txt")
        Dim Local As String = NewLocalFolder("a.txt")

        ' Ignore keeps both remote files; a.txt, which is already local, keeps its local content,
        ' while b.txt is fetched.
        Sync("FTP", NewPair(Local, Remote, FolderPair.SyncMethods.Download, FolderPair.FileDisposalTypes.Ignore))

        Assert.Equal("local a.txt", File.ReadAllText(Path.Combine(Local, "a.txt")))
        Assert.Equal("remote b.txt", File.ReadAllText(Path.Combine(Local, "b.txt")))
        Assert.True(File.Exists(Path.Combine(Remote, "a.txt")) AndAlso File.Exists(Path.Combine(Remote, "b.txt")))
    End Sub

    <Fact>
    Public Sub DownloadSkipsARemoteNameThatPointsOutsideTheLocalFolder()
        Dim Remote As String = NewRemoteFolder("in.txt")
        ' Copied by the shell: under MONO_IOMAP, as .ci/run runs, .NET reads the backslash as a
        ' separator, so the name points one folder up. Listed over SFTP, as vsftpd hides dot names.
        Process.Start("cp", $"{Remote}/in.txt ""{Remote}/..\outside.txt""").WaitForExit()
        Dim Parent As String = NewLocalFolder()
        ' Local is a subfolder, so a name that climbs one folder up lands in Parent, which is
        ' where the check looks.
        Dim Local As String = Directory.CreateDirectory(Path.Combine(Parent, "local")).FullName

        Sync("SFTP", NewPair(Local, Remote, FolderPair.SyncMethods.Download, FolderPair.FileDisposalTypes.Delete))

        Assert.True(File.Exists(Path.Combine(Local, "in.txt")))
        Assert.False(File.Exists(Path.Combine(Parent, "outside.txt")))
        ' in.txt was deleted after its download, so the single file left on the server is the
        ' refused one.
        Assert.Single(Directory.GetFiles(Remote))
    End Sub

    <Theory>
    <InlineData("FTP")>
    <InlineData("SFTP")>
    Public Sub UploadThenArchiveLocally(Protocol As String)
        Dim Local As String = NewLocalFolder("a.csv", "b.txt")
        Dim Remote As String = NewRemoteFolder()
        Dim Pair As FolderPair = NewPair(Local, Remote, FolderPair.SyncMethods.Upload, FolderPair.FileDisposalTypes.Archive)
        ' The filter limits the pass to a.csv; b.txt is neither uploaded nor archived.
        Pair.FileFilter = "*.csv"

        Sync(Protocol, Pair)

        Assert.Equal("local a.csv", File.ReadAllText(Path.Combine(Remote, "a.csv")))
        Assert.False(File.Exists(Path.Combine(Remote, "b.txt")))
        Assert.True(File.Exists(Path.Combine(Local, "Archive", "a.csv")))
        Assert.True(File.Exists(Path.Combine(Local, "b.txt")))
    End Sub

    <Fact>
    Public Sub UploadThenDeleteLocally()
        Dim Local As String = NewLocalFolder("a.txt")
        Dim Remote As String = NewRemoteFolder()

        Sync("FTPS", NewPair(Local, Remote, FolderPair.SyncMethods.Upload, FolderPair.FileDisposalTypes.Delete))

        Assert.Equal("local a.txt", File.ReadAllText(Path.Combine(Remote, "a.txt")))
        Assert.Empty(Directory.GetFiles(Local))
    End Sub

    <Theory>
    <InlineData("FTP")>
    <InlineData("SFTP")>
    Public Sub UploadTempRenamesAfterTheUpload(Protocol As String)
        Dim Local As String = NewLocalFolder("a.txt")
        ' The server already holds a.txt, so the upload goes to a ".part" name first and is then
        ' renamed over the existing file.
        Dim Remote As String = NewRemoteFolder("a.txt")

        Sync(Protocol, NewPair(Local, Remote, FolderPair.SyncMethods.UploadTemp, FolderPair.FileDisposalTypes.Delete))

        ' Only a.txt remains on the server, with the local content, so no temporary file is left
        ' behind.
        Assert.Equal({"a.txt"}, Directory.GetFiles(Remote).Select(AddressOf Path.GetFileName))
        Assert.Equal("local a.txt", File.ReadAllText(Path.Combine(Remote, "a.txt")))
    End Sub

    <Fact>
    Public Sub YoungFileIsNotUploaded()
        Dim Local As String = NewLocalFolder("a.txt")
        Dim Remote As String = NewRemoteFolder()
        Dim Pair As FolderPair = NewPair(Local, Remote, FolderPair.SyncMethods.Upload, FolderPair.FileDisposalTypes.Delete)
        ' The file was written just now, so an age of "10" keeps it from being uploaded or
        ' disposed of.
        Pair.FileAgeForUpload = "10"

        Sync("FTP", Pair)

        Assert.Empty(Directory.GetFiles(Remote))
        Assert.True(File.Exists(Path.Combine(Local, "a.txt")))
    End Sub

    <Fact>
    Public Sub EachRelativeRemoteFolderIsFoundFromTheLoginFolder()
        Dim First As String = NewRemoteFolder("a.txt"), Second As String = NewRemoteFolder("b.txt")
        Dim Local As String = NewLocalFolder()

        ' Both pairs give only folder names; the second is found only if each name resolves from
        ' the login folder, not from wherever the first pair left the working directory.
        Sync("FTP", NewPair(Local, Path.GetFileName(First), FolderPair.SyncMethods.Download, FolderPair.FileDisposalTypes.Delete),
                    NewPair(Local, Path.GetFileName(Second), FolderPair.SyncMethods.Download, FolderPair.FileDisposalTypes.Delete))

        ' GetFiles has no fixed order, hence the sort.
        Assert.Equal({"a.txt", "b.txt"}, Directory.GetFiles(Local).Select(AddressOf Path.GetFileName).OrderBy(Function(N) N))
    End Sub

    <Fact>
    Public Sub ActiveModeTransfersOverFTPS()
        Dim Remote As String = NewRemoteFolder("a.txt")
        Dim Local As String = NewLocalFolder()
        Dim Settings As Config = NewConfig("FTPS", ConfigPath, NewPair(Local, Remote, FolderPair.SyncMethods.Download, FolderPair.FileDisposalTypes.Delete))
        Settings.FTPMode = "Active"
        Settings.TLSVersions = Config.SupportedTLSVersions.TLSv1_2
        ' NewConfig has already saved the file, so these later changes need another Save before
        ' the processor reads it.
        Settings.Save()

        Call New LockdownFTPProcessor(ConfigPath).Start()

        Assert.True(File.Exists(Path.Combine(Local, "a.txt")))
        Assert.False(File.Exists(Path.Combine(Remote, "a.txt")))
    End Sub
End Class

''' <summary>
''' Config.GetFTPClient().Connect against the loopback servers.
''' </summary>
Public Class ConnectTests
    Private ConfigPath As String

    Private Function Connects(Settings As Config) As Boolean
        Settings.Save()
        ' Reading the config back from the file makes the check cover what is stored, including
        ' the encrypted password.
        Dim Client As IFTPClient = New Config(ConfigPath).GetFTPClient()
        Dim Connected As Boolean = Client.Connect()
        If Connected Then Client.Disconnect()
        Return Connected
    End Function

    <Theory>
    <InlineData("FTP")>
    <InlineData("SFTP")>
    Public Sub WrongPasswordDoesNotConnect(Protocol As String)
        Dim Settings As Config = NewConfig(Protocol, ConfigPath)
        ' A connect with the right password comes first, so the False that follows is caused by
        ' the password alone.
        Assert.True(Connects(Settings))

        Settings.FTPPassword = "wrong"
        Assert.False(Connects(Settings))
    End Sub

    <Fact>
    Public Sub AutomaticValidationRefusesTheSelfSignedCertificateThatNoneAccepts()
        Dim Settings As Config = NewConfig("FTPS", ConfigPath)
        ' NewConfig sets "None", which accepts the self-signed certificate; "Automatic" goes to
        ' MyPolicy, which refuses the chain error.
        Assert.True(Connects(Settings))

        Settings.FTPServerValidationType = "Automatic"
        Assert.False(Connects(Settings))
    End Sub

    <Fact>
    Public Sub TLSVersionsLimitTheHandshake()
        Dim Settings As Config = NewConfig("FTPSImplicit", ConfigPath)
        Settings.TLSVersions = Config.SupportedTLSVersions.TLSv1_2
        Assert.True(Connects(Settings))

        Settings.TLSVersions = Config.SupportedTLSVersions.TLSv1_0
        ' With only TLS 1.0 allowed, the handshake with this server fails.
        Assert.False(Connects(Settings))
    End Sub

    <Fact>
    Public Sub SFTPKeyFileWithPassphraseConnects()
        Dim Settings As Config = NewConfig("SFTP", ConfigPath)
        ' A wrong password shows that the success comes from the key file.
        Settings.FTPPassword = "wrong"
        Settings.SSHCertificate = KeyFile
        Settings.CertPassphrase = KeyPassphrase
        Assert.True(Connects(Settings))
    End Sub
End Class
