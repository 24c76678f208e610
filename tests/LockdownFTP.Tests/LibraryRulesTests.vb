Imports System.IO
Imports Microsoft.Extensions.Logging
Imports libLockdownFTP
Imports Xunit

Public Class ConfigTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own temporary config path.
    ''' </summary>
    Private ReadOnly ConfigPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")

    <Fact>
    Public Sub PropertiesAndPairsAreWrittenAndReadBack()
        Dim Written As New Config(ConfigPath) With {.FTPAddress = "ftp.example.test", .FTPLogin = "user", .FTPOverridePort = 2121,
            .FTPInterval = "5", .UseAltFTP = True, .UseFTPS = True, .UseFTPSImplicit = True, .FTPMode = "Active",
            .SSHCertificate = "/keys/id", .CertPassphrase = "phrase", .TemporaryExtension = ".tmp", .FTPServerValidationType = "None"}
        ' The second pair leaves FileDisposal and FileFilter unset and gives an empty upload age,
        ' so the defaults on read can be checked.
        Written.SaveFolderPairs(New List(Of FolderPair) From {
            New FolderPair With {.LocalFolder = "/in", .RemoteFolder = "/out", .SyncMethod = FolderPair.SyncMethods.UploadTemp,
                                 .FileDisposal = FolderPair.FileDisposalTypes.Archive, .FileFilter = "*.csv", .FileAgeForUpload = "10"},
            New FolderPair With {.LocalFolder = "/a", .RemoteFolder = "/b", .SyncMethod = FolderPair.SyncMethods.Download, .FileAgeForUpload = ""}})
        Written.Save()

        ' A new Config on the same path shows that the values came from the file, not from the
        ' Written object.
        Dim Read As New Config(ConfigPath)
        Assert.Equal(("ftp.example.test", "user", 2121, "5", "Active"), (Read.FTPAddress, Read.FTPLogin, Read.FTPOverridePort, Read.FTPInterval, Read.FTPMode))
        ' UseSFTP was never set, so it reads back False.
        Assert.True(Read.UseAltFTP AndAlso Read.UseFTPS AndAlso Read.UseFTPSImplicit AndAlso Not Read.UseSFTP)
        Assert.Equal(("/keys/id", "phrase", ".tmp", "None"), (Read.SSHCertificate, Read.CertPassphrase, Read.TemporaryExtension, Read.FTPServerValidationType))

        Dim Pairs = Read.GetFolderPairs()
        Assert.Equal(2, Pairs.Count)
        Assert.Equal(("/in", "/out", FolderPair.SyncMethods.UploadTemp, FolderPair.FileDisposalTypes.Archive, "*.csv", "10"),
                     (Pairs(0).LocalFolder, Pairs(0).RemoteFolder, Pairs(0).SyncMethod, Pairs(0).FileDisposal, Pairs(0).FileFilter, Pairs(0).FileAgeForUpload))
        ' The unset disposal reads back as Delete, the unset filter as empty, and the empty upload
        ' age as "0".
        Assert.Equal((FolderPair.SyncMethods.Download, FolderPair.FileDisposalTypes.Delete, "", "0"),
                     (Pairs(1).SyncMethod, Pairs(1).FileDisposal, Pairs(1).FileFilter, Pairs(1).FileAgeForUpload))

        ' Sync method and disposal are stored as numbers; the password only as ciphertext.
        Dim Text As String = File.ReadAllText(ConfigPath)
        ' UploadTemp is written as 2 and Archive as 1.
        Assert.Contains("<SyncMethod>2</SyncMethod>", Text)
        Assert.Contains("<FileDisposal>1</FileDisposal>", Text)
    End Sub

    <Fact>
    Public Sub PasswordIsStoredEncryptedAndReadBack()
        Dim Written As New Config(ConfigPath) With {.FTPPassword = "S3cret-Pass"}
        Written.Save()

        ' The plaintext password never appears in the file, yet a new Config decrypts it back.
        Assert.DoesNotContain("S3cret-Pass", File.ReadAllText(ConfigPath))
        Assert.Equal("S3cret-Pass", New Config(ConfigPath).FTPPassword)

        ' A stored value that is no ciphertext gives no password, not the error's text.
        File.WriteAllText(ConfigPath, "<Config><FTPPassword>plain</FTPPassword></Config>")
        Assert.Equal("", New Config(ConfigPath).FTPPassword)
    End Sub

    <Fact>
    Public Sub SaveSettingWritesTheFileAndReadSettingReadsIt()
        Dim Written As New Config(ConfigPath)
        ' The second save replaces the first value rather than adding a duplicate entry.
        Written.SaveSetting("FTPInterval", "7")
        Written.SaveSetting("FTPInterval", "9")

        Dim Read As New Config(ConfigPath)
        Assert.Equal("9", Read.ReadSetting("FTPInterval"))
        ' An unknown key reads as an empty string, not as an error.
        Assert.Equal("", Read.ReadSetting("Missing"))
    End Sub

    <Fact>
    Public Sub OlderArchiveFlagTakesPrecedenceOverFileDisposal()
        ' The first pair has FileDisposal 2 but Archive True; the second has no FileDisposal at
        ' all and Archive False.
        File.WriteAllText(ConfigPath, "<Config><FolderPairs>" &
            "<Pair><LocalFolder>/a</LocalFolder><RemoteFolder>/r</RemoteFolder><SyncMethod>1</SyncMethod><FileDisposal>2</FileDisposal><Archive>True</Archive></Pair>" &
            "<Pair><LocalFolder>/b</LocalFolder><RemoteFolder>/r</RemoteFolder><SyncMethod>0</SyncMethod><Archive>False</Archive></Pair>" &
            "</FolderPairs></Config>")

        Dim Pairs = New Config(ConfigPath).GetFolderPairs()
        ' Archive True wins over the stored FileDisposal, Archive False with no FileDisposal reads
        ' as Delete, and SyncMethod 0 reads as Upload.
        Assert.Equal(FolderPair.FileDisposalTypes.Archive, Pairs(0).FileDisposal)
        Assert.Equal(FolderPair.FileDisposalTypes.Delete, Pairs(1).FileDisposal)
        Assert.Equal(FolderPair.SyncMethods.Upload, Pairs(1).SyncMethod)
    End Sub

    <Fact>
    Public Sub TLSVersionsAreStoredAsOneBitMask()
        Dim Written As New Config(ConfigPath) With {.TLSVersions = Config.SupportedTLSVersions.TLSv1_2 Or Config.SupportedTLSVersions.TLSv1_3}
        Written.Save()

        ' Together with the value 12, this shows the flags TLSv1_2 and TLSv1_3 are 4 and 8.
        Assert.Contains("<TLSVersions>12</TLSVersions>", File.ReadAllText(ConfigPath))
        Assert.Equal(12, New Config(ConfigPath).TLSVersions)
    End Sub

    <Fact>
    Public Sub GetFTPClientPicksTheClientForTheProtocol()
        ' Constructing either wrapper makes no connection, so no server is needed here.
        Dim Settings As New Config(ConfigPath) With {.FTPAddress = Address, .FTPLogin = Login}
        Assert.IsType(Of FluentFTPWrapper)(Settings.GetFTPClient())

        Settings.UseSFTP = True
        Assert.IsType(Of SSHNetWrapper)(Settings.GetFTPClient())

        ' With both UseSFTP and UseFTPS set, FluentFTPWrapper is chosen, so UseFTPS takes
        ' precedence.
        Settings.UseFTPS = True
        Assert.IsType(Of FluentFTPWrapper)(Settings.GetFTPClient())
    End Sub
End Class

Public Class FolderPairTests
    ''' <summary>
    ''' Each instance gets a fresh local folder holding a file written just now.
    ''' </summary>
    Private ReadOnly LocalFolder As String = NewLocalFolder("new.txt")

    <Fact>
    Public Sub FileYoungerThanTheUploadAgeIsRefused()
        Dim Local As New FileInfo(Path.Combine(LocalFolder, "new.txt"))

        ' The file is only moments old, so an age of "10" refuses it and "0" accepts it.
        Assert.False(New FolderPair With {.FileAgeForUpload = "10"}.ValidateFileToUpload(Local))
        Assert.True(New FolderPair With {.FileAgeForUpload = "0"}.ValidateFileToUpload(Local))
    End Sub

    <Fact>
    Public Sub LockedFileIsRefused()
        Dim Local As New FileInfo(Path.Combine(LocalFolder, "new.txt"))

        ' FileShare.None keeps an exclusive handle open while ValidateFileToUpload runs.
        Using Stream As New FileStream(Local.FullName, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            Assert.False(New FolderPair().ValidateFileToUpload(Local))
        End Using
    End Sub
End Class

Public Class Log4NetLoggerTests
    <Fact>
    Public Sub DebugMessagesAreWrittenWhenTheLevelAllowsThem()
        Dim ConfigPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        ' The config holds only an in-memory appender, attached to a logger at DEBUG level.
        File.WriteAllText(ConfigPath, "<log4net><appender name=""Memory"" type=""log4net.Appender.MemoryAppender"" />" &
            "<logger name=""DebugCheck""><level value=""DEBUG"" /><appender-ref ref=""Memory"" /></logger></log4net>")

        Call New Log4NetLogger("DebugCheck", ConfigPath, False).LogDebug("debug line")
        ' The file is deleted straight after the call, so Log4NetLogger must read its
        ' configuration when it is constructed.
        File.Delete(ConfigPath)

        Dim Logger = CType(log4net.LogManager.GetLogger(Reflection.Assembly.GetEntryAssembly(), "DebugCheck").Logger, log4net.Repository.Hierarchy.Logger)
        ' Exactly one event is expected, and its rendered message carries a trailing space after
        ' the text that was passed.
        Assert.Equal({"debug line "}, CType(Logger.GetAppender("Memory"), log4net.Appender.MemoryAppender).GetEvents().Select(Function(E) E.RenderedMessage))
    End Sub
End Class

Public Class MyPolicyTests
    <Fact>
    Public Sub AcceptsOnlyACertificateWithNoProblem()
        ' 0 is SslPolicyErrors.None and is accepted even with no certificate; 4,
        ' RemoteCertificateChainErrors, is refused.
        Assert.True(New MyPolicy().CheckValidationResult(Nothing, Nothing, Nothing, 0))
        Assert.False(New MyPolicy().CheckValidationResult(Nothing, Nothing, Nothing, 4))
    End Sub
End Class
