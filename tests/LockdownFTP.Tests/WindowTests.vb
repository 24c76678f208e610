Imports System.IO
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports libLockdownFTP
Imports LockdownFTPConfig
Imports Xunit

''' <summary>
''' The config window's jobs, through Form1 as My.Application opens it. Form1 reads and writes
''' Config.xml in Application.StartupPath, which here is the test host's own folder.
''' </summary>
<Collection("Current folder")>
Public Class WindowTests
    Implements IDisposable

    ''' <summary>
    ''' Every test writes its own Config.xml here, and Dispose deletes it after each test, so no
    ''' test reads a file left by another. The class shares the "Current folder" collection, so
    ''' xUnit never runs these tests alongside the others in it; one of them changes the
    ''' process-wide current directory.
    ''' </summary>
    Private ReadOnly ConfigPath As String = Path.Combine(Application.StartupPath, "Config.xml")

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(ConfigPath)
    End Sub

    ''' <summary>
    ''' Writes Config.xml for the loopback vsftpd with these pairs, and returns it.
    ''' </summary>
    Private Function NewConfigXml(ParamArray Pairs() As FolderPair) As Config
        ' The interval and mode set here are what the form must show when a test does not change
        ' them; the first test expects "5" back in the interval box.
        Dim Result As Config = NewConfig("FTP", ConfigPath, Pairs)
        Result.FTPInterval = "5"
        Result.FTPMode = "Passive"
        Result.Save()
        Return Result
    End Function

    ''' <summary>
    ''' Makes and shows Form1 on a thread of its own, so that Form1_Load runs, then runs the steps.
    ''' </summary>
    Private Shared Sub WithWindow(Steps As Action(Of Form1))
        ' The lambda below writes this captured variable on the runner thread, and the test thread
        ' reads it only after Join, so the read sees the write.
        Dim Failure As ExceptionDispatchInfo = Nothing
        Dim Runner As New Threading.Thread(
            Sub()
                Try
                    ' Using disposes the form on the thread that made it, before that thread ends.
                    Using Window As New Form1()
                        ' Show raises Form1_Load, so the fields are filled from Config.xml before
                        ' any step reads them.
                        Window.Show()
                        Steps(Window)
                    End Using
                Catch ex As Exception
                    ' Capture keeps the original stack trace. Without it, a failed assertion would
                    ' be thrown on a thread xUnit does not watch instead of failing the test.
                    Failure = ExceptionDispatchInfo.Capture(ex)
                End Try
            End Sub)
        Runner.Start()
        Runner.Join()
        ' Rethrows on the test thread, so the test fails with the step's own exception.
        If Failure IsNot Nothing Then Failure.Throw()
    End Sub

    ''' <summary>
    ''' Presses the button and returns the text of each message box it shows, closing each one.
    ''' The timer ticks inside the message box's modal loop.
    ''' </summary>
    Private Shared Function Press(Button As Button) As List(Of String)
        Dim Messages As New List(Of String)
        ' This is the Windows Forms timer, whose ticks arrive through the thread's message loop. A
        ' message box shown by the click runs its own modal loop on this thread, which keeps
        ' delivering the ticks while PerformClick has not returned.
        Using Watcher As New Timer With {.Interval = 100}
            AddHandler Watcher.Tick,
                Sub()
                    ' ToList takes a copy first, because closing a box changes OpenForms during
                    ' the loop. Boxes are found by the type name MessageBoxForm and read through
                    ' the private field msgbox_text, so this works only where the runtime's
                    ' message box has those names.
                    For Each Box In Application.OpenForms.Cast(Of Form).Where(Function(F) F.GetType().Name = "MessageBoxForm").ToList()
                        Messages.Add(Box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Box))
                        Box.Close()
                    Next
                End Sub
            Watcher.Start()
            ' If the click shows no box, this returns at once and the list comes back empty;
            ' disposing the timer stops it before the next press.
            Button.PerformClick()
        End Using
        Return Messages
    End Function

    <Fact>
    Public Sub OpenShowsConfigXmlInEveryField()
        Dim Settings As Config = NewConfigXml(
            NewPair("/local/in", "/remote/in", FolderPair.SyncMethods.Download, FolderPair.FileDisposalTypes.Archive),
            NewPair("/local/out", "/remote/out", FolderPair.SyncMethods.UploadTemp, FolderPair.FileDisposalTypes.Ignore))
        Settings.UseSFTP = True
        Settings.FTPMode = "Active"
        Settings.FTPServerValidationType = "Automatic"
        Settings.FTPOverridePort = 2222
        Settings.TLSVersions = 12
        ' The loopback settings are saved again with these changes, so the form loads them all at
        ' once.
        Settings.Save()

        WithWindow(
            Sub(Window)
                ' ".part" was never set in this test, yet the form shows it in the temporary
                ' extension box.
                Assert.Equal({Address, Login, Password, "5", "2222", ".part"},
                             {Window.txtFTPAddress.Text, Window.txtFTPLogin.Text, Window.txtFTPPassword.Text, Window.txtFTPInterval.Text, Window.txtOverridePort.Text, Window.txtTemporaryExtension.Text})
                Assert.True(Window.chkUseSftp.Checked)
                Assert.False(Window.chkUseFTPS.Checked)
                Assert.Equal("Active", Window.cmbFTPMode.SelectedItem)
                Assert.Equal("Automatic", Window.cmbServerValidationTypes.SelectedItem)
                ' A saved TLSVersions of 12 shows as only the TLS 1.2 and 1.3 boxes ticked; the
                ' last test gets the same 12 back by ticking just those two.
                Assert.Equal({False, False, True, True}, {Window.chkTLS10.Checked, Window.chkTLS11.Checked, Window.chkTLS12.Checked, Window.chkTLS13.Checked})
                ' Cells are looked up by column name, and the sync type and disposal enums appear
                ' as their member names.
                Assert.Equal({"/local/in", "/remote/in", "Download", "Archive"}, {"Local", "Remote", "SyncType", "FileDisposal"}.Select(Function(C) Window.GridPairs.Rows(0).Cells(C).Value))
                Assert.Equal({"/local/out", "/remote/out", "UploadTemp", "Ignore"}, {"Local", "Remote", "SyncType", "FileDisposal"}.Select(Function(C) Window.GridPairs.Rows(1).Cells(C).Value))
            End Sub)
    End Sub

    <Fact>
    Public Sub SaveWritesTheChangedFieldsAndPairs()
        NewConfigXml(NewPair("/local/out", "/remote/out", FolderPair.SyncMethods.Upload, FolderPair.FileDisposalTypes.Delete))

        WithWindow(
            Sub(Window)
                Window.txtFTPPassword.Text = "Changed-Pass"
                Window.txtTemporaryExtension.Text = "tmp"
                Window.GridPairs.Rows(0).Cells("Remote").Value = "/remote/changed"
                Window.GridPairs.Rows(0).Cells("FileDisposal").Value = "Archive"

                ' Exactly one box appears, so no rule stopped the save.
                Assert.Equal({"Configuration Saved"}, Press(Window.cmdSave))
            End Sub)

        Dim Saved As New Config(ConfigPath)
        Assert.Equal("Changed-Pass", Saved.FTPPassword)
        ' The file does not hold the password as plain text, yet Config reads it back as typed.
        Assert.DoesNotContain("Changed-Pass", File.ReadAllText(ConfigPath))
        ' The form saves "tmp" as ".tmp", adding the leading dot.
        Assert.Equal(".tmp", Saved.TemporaryExtension)
        Dim Pair As FolderPair = Saved.GetFolderPairs().Single()
        Assert.Equal({"/local/out", "/remote/changed"}, {Pair.LocalFolder, Pair.RemoteFolder})
        Assert.Equal(FolderPair.FileDisposalTypes.Archive, Pair.FileDisposal)
    End Sub

    <Fact>
    Public Sub SaveRefusesEachBrokenRuleWithItsMessageAndWritesNothing()
        NewConfigXml(NewPair("/local/out", "/remote/out", FolderPair.SyncMethods.Upload, FolderPair.FileDisposalTypes.Delete))
        Dim Before As Byte() = File.ReadAllBytes(ConfigPath)

        WithWindow(
            Sub(Window)
                Dim Row As DataGridViewRow = Window.GridPairs.Rows(0)
                Row.Cells("FileDisposal").Value = "Ignore"
                ' Each broken rule is undone before the next press, so every press meets exactly
                ' one rule and returns only that rule's message.
                Assert.Equal({"The file disposal method ignore is not compatible with the sync type upload."}, Press(Window.cmdSave))
                Row.Cells("FileDisposal").Value = "Delete"

                Row.Cells("SyncType").Value = "Download"
                Row.Cells("FileFilter").Value = "*.txt"
                Assert.Equal({"Download does not support file filters"}, Press(Window.cmdSave))
                Row.Cells("FileFilter").Value = ""

                Window.txtFTPInterval.Text = "abc"
                Assert.Equal({"Interval must be a numeric value."}, Press(Window.cmdSave))
                Window.txtFTPInterval.Text = "5"

                Window.txtOverridePort.Text = "x"
                ' The port stays broken here; the window is thrown away, and only the file is
                ' checked.
                Assert.Equal({"Override Port must be a numeric value."}, Press(Window.cmdSave))
            End Sub)

        ' No press reached "Configuration Saved", so Config.xml must match its earlier bytes
        ' exactly.
        Assert.Equal(Before, File.ReadAllBytes(ConfigPath))
    End Sub

    <Fact>
    Public Sub TestConnectionReportsWhetherTheServerTookTheFormsLogin()
        NewConfigXml()
        Dim Before As Byte() = File.ReadAllBytes(ConfigPath)
        Dim Folder As String = NewLocalFolder()
        ' This gives a fresh empty current folder, so a TempConfig.xml left behind by the
        ' connection test would be found below.
        Directory.SetCurrentDirectory(Folder)

        WithWindow(
            Sub(Window)
                Assert.Equal({"Client connected successfully!"}, Press(Window.btnTestConnection))
                ' The wrong password is only typed into the form, so the second attempt shows the
                ' test uses the form's fields rather than Config.xml.
                Window.txtFTPPassword.Text = "Wrong-Pass"
                Assert.Equal({"Client failed to connect"}, Press(Window.btnTestConnection))
            End Sub)

        Assert.False(File.Exists(Path.Combine(Folder, "TempConfig.xml")))
        Assert.Equal(Before, File.ReadAllBytes(ConfigPath))
    End Sub

    <Fact>
    Public Sub ProtocolBoxesExcludeEachOtherAndTheTLSBoxesMakeTheSavedMask()
        ' The file starts with both SFTP and implicit FTPS set, a mix that the boxes do not allow
        ' once they are used.
        Dim Settings As Config = NewConfigXml()
        Settings.UseSFTP = True
        Settings.UseFTPSImplicit = True
        Settings.Save()

        WithWindow(
            Sub(Window)
                Assert.False(Window.chkTLS12.Enabled)
                Window.chkUseFTPS.Checked = True
                Assert.False(Window.chkUseSftp.Checked)
                Assert.True(Window.chkTLS12.Enabled AndAlso Window.chkTLS13.Enabled)
                Window.chkTLS12.Checked = True
                Window.chkTLS13.Checked = True
                Press(Window.cmdSave)
                ' The file is read while the window is still open, straight after the save.
                Dim Saved As New Config(ConfigPath)
                Assert.Equal(12, Saved.TLSVersions)
                Assert.True(Saved.UseFTPS And Not Saved.UseSFTP)

                Window.chkUseSftp.Checked = True
                Assert.False(Window.chkUseFTPS.Checked)
                ' Ticking SFTP clears both FTPS and its implicit option.
                Assert.False(Window.rdoImplicit.Checked)
            End Sub)
    End Sub
End Class
