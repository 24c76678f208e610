Imports System.IO
Imports System.Reflection
Imports libLockdownFTP
Imports Xunit

''' <summary>
''' The service's timer tick, which reads Config.xml from the current folder as OnStart leaves it.
''' </summary>
<Collection("Current folder")>
Public Class ServiceTests
    ''' <summary>
    ''' Copies the saved config as Config.xml into a fresh folder, makes that folder current, and
    ''' runs one timer handler pass by reflection, with Nothing as both sender and arguments,
    ''' without starting the timer.
    ''' </summary>
    Private Shared Sub Tick(Settings As Config, ConfigPath As String)
        Settings.FTPInterval = "60"
        Settings.Save()
        Dim Folder As String = NewLocalFolder()
        File.Copy(ConfigPath, Path.Combine(Folder, "Config.xml"))

        ' This changes the current folder for the whole process; the "Current folder" collection
        ' keeps the classes in it from running in parallel.
        Directory.SetCurrentDirectory(Folder)
        Using Service As New Global.LockdownFTP.LockdownFTP()
            GetType(Global.LockdownFTP.LockdownFTP).GetMethod("_Timer_Elapsed", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Service, {Nothing, Nothing})
        End Using
    End Sub

    <Fact>
    Public Sub TickSyncsEveryPairOverPlainFTPByDefault()
        Dim Remote As String = NewRemoteFolder("down.txt")
        Dim LocalIn As String = NewLocalFolder()
        Dim LocalOut As String = NewLocalFolder("up.txt")
        Dim ConfigPath As String = Nothing
        ' The config says SFTP, but without UseXceedFTP the service syncs over plain FTP.
        Dim Settings As Config = NewConfig("SFTP", ConfigPath,
            NewPair(LocalIn, Remote, FolderPair.SyncMethods.Download, FolderPair.FileDisposalTypes.Delete),
            NewPair(LocalOut, Remote, FolderPair.SyncMethods.Upload, FolderPair.FileDisposalTypes.Archive))

        ' The config's port 2222 is not used for this plain FTP pass.
        Tick(Settings, ConfigPath)

        Assert.Equal("remote down.txt", File.ReadAllText(Path.Combine(LocalIn, "down.txt")))
        ' The remote folder holds only up.txt, which shows the download pair ran before the upload
        ' pair; in the opposite order, up.txt would have been downloaded and then deleted.
        Assert.Equal({"up.txt"}, Directory.GetFiles(Remote).Select(AddressOf Path.GetFileName))
        Assert.True(File.Exists(Path.Combine(LocalOut, "Archive", "up.txt")))
    End Sub

    <Theory>
    <InlineData("SFTP")>
    <InlineData("FTPSImplicit")>
    Public Sub TickWithUseXceedFTPUsesTheProtocolModeAndPortOfTheConfig(Protocol As String)
        Dim Remote As String = NewRemoteFolder()
        Dim Local As String = NewLocalFolder("up.txt")
        Dim ConfigPath As String = Nothing
        Dim Settings As Config = NewConfig(Protocol, ConfigPath, NewPair(Local, Remote, FolderPair.SyncMethods.UploadTemp, FolderPair.FileDisposalTypes.Delete))
        Settings.UseAltFTP = True
        ' UseFTPS is cleared, while UseSFTP or UseFTPSImplicit and the port stay set, so the
        ' upload succeeds only if the tick takes the protocol and port from those settings.
        Settings.UseFTPS = False
        Settings.FTPMode = "Active"

        Tick(Settings, ConfigPath)

        Assert.Equal({"up.txt"}, Directory.GetFiles(Remote).Select(AddressOf Path.GetFileName))
        ' The Delete disposal removed the local file after the upload.
        Assert.Empty(Directory.GetFiles(Local))
    End Sub
End Class
