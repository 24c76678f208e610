Imports log4net
Imports System.IO
Imports EnterpriseDT.Net.Ftp

''' <summary>
''' Describes one local folder paired with one remote folder, the transfer direction, and what
''' happens to source files after a transfer; LockdownFTPProcessor reads these settings back through
''' Config.GetFolderPairs.
''' </summary>
Public Class FolderPair
    Public Enum FTPServerValidationType
        None
        Automatic
        ''' <summary>
        ''' Written to the configuration as "Automatic No Name Check"; every other value is written
        ''' as its enum name.
        ''' </summary>
        AutomaticNoNameCheck
        Callback
        Defaults
    End Enum

    Public Enum SyncMethods
        Upload
        Download
        ''' <summary>
        ''' The upload goes under a temporary remote name, which is then renamed to the local file
        ''' name.
        ''' </summary>
        UploadTemp
    End Enum

    Public Enum FTPModes
        Passive
        Active
    End Enum

    Public Enum FileDisposalTypes
        Delete
        Archive
        ''' <summary>
        ''' The processor rejects Ignore on uploads; on downloads it only fetches files that are not
        ''' already present locally.
        ''' </summary>
        Ignore
    End Enum

    Public Property LocalFolder As String
    Public Property RemoteFolder As String

    Public Property SyncMethod As SyncMethods

    Public Property FileDisposal As FileDisposalTypes

    Private _FileFilter As String = String.Empty
    ''' <summary>
    ''' Holds a number of minutes as text. ValidateFileToUpload converts it implicitly when it
    ''' compares and adds it.
    ''' </summary>
    Private _FileAgeForUpload As String = String.Empty

    Public Property FileFilter As String
        Get
            ' Never returns Nothing, even after being set to Nothing, so callers can compare the
            ' value without a null check.
            If _FileFilter Is Nothing Then
                Return String.Empty
            Else
                Return _FileFilter
            End If
        End Get
        Set(value As String)
            _FileFilter = value
        End Set
    End Property

    Public Property FileAgeForUpload As String
        Get
            If _FileAgeForUpload Is Nothing Then
                Return String.Empty
            Else
                Return _FileAgeForUpload
            End If
        End Get
        Set(value As String)
            _FileAgeForUpload = value
        End Set
    End Property

    Private Log As ILog = log4net.LogManager.GetLogger("FolderPair")

    ''' <summary>
    ''' When set, gets a line for each synchronization of this pair.
    ''' </summary>
    Public Property Logger As EnterpriseDT.Util.Debug.Logger

    ''' <summary>
    ''' Synchronizes this pair over plain FTP.
    ''' </summary>
    Public Sub SynchronizeFiles(Address As String, Login As String, Password As String)
        ' Plain FTP with passive mode, automatic server validation, no temporary extension, no
        ' certificate and port 0.
        SynchronizeFilesEDT(Address, Login, Password, FileTransferProtocol.FTP, FTPModes.Passive, FTPServerValidationType.Automatic, "", "", 0)
    End Sub

    ''' <summary>
    ''' Writes these values and this one pair to a separate config file, runs LockdownFTPProcessor
    ''' on it and deletes it. The values are written as the config window writes them.
    ''' </summary>
    Public Sub SynchronizeFilesEDT(Address As String, Login As String, Password As String, Protocol As FileTransferProtocol, Mode As FTPModes, Validation As FTPServerValidationType, TemporaryExtension As String, SSHCertificate As String, OverridePort As Integer)
        Logger?.Info($"Synchronizing {SyncMethod} {LocalFolder} with {RemoteFolder} over {Protocol}")

        ' A GUID file name keeps concurrent calls from writing to the same temporary
        ' configuration.
        Dim PairConfigPath As String = Path.Combine(Path.GetTempPath(), $"LockdownFTP-{Guid.NewGuid()}.xml")
        Try
            Dim PairConfig As New Config(PairConfigPath) With {
                .FTPAddress = Address,
                .FTPLogin = Login,
                .FTPPassword = Password,
                .UseFTPS = Protocol = FileTransferProtocol.FTPSExplicit OrElse Protocol = FileTransferProtocol.FTPSImplicit,
                .UseFTPSImplicit = Protocol = FileTransferProtocol.FTPSImplicit,
                .UseSFTP = Protocol = FileTransferProtocol.SFTP,
                .FTPMode = Mode.ToString(),
                .FTPServerValidationType = If(Validation = FTPServerValidationType.AutomaticNoNameCheck, "Automatic No Name Check", Validation.ToString()),
                .TemporaryExtension = TemporaryExtension,
                .SSHCertificate = SSHCertificate,
                .FTPOverridePort = OverridePort
            }
            ' Only this pair is saved, so the processor started below transfers this pair alone.
            PairConfig.SaveFolderPairs(New List(Of FolderPair) From {Me})
            PairConfig.Save()

            ' The processor reloads the settings from the file just saved, so Save must come
            ' first.
            Call New LockdownFTPProcessor(PairConfigPath).Start()
        Finally
            ' Runs even when the processor throws, so the temporary file holding the connection
            ' settings does not stay behind.
            File.Delete(PairConfigPath)
        End Try
    End Sub

    Public Function ValidateFileToUpload(File As FileInfo) As Boolean
        Dim bReturn As Boolean = True
        Dim dFileAge As DateTime

        ' An empty or non-positive age leaves dFileAge at DateTime.MinValue, which makes the age
        ' check pass. A non-numeric value throws here, outside the Try, and the exception reaches
        ' the caller.
        If Not String.IsNullOrEmpty(_FileAgeForUpload) AndAlso _FileAgeForUpload > 0 Then
            ' Example: a file created at 12:00 UTC with an age of "10" is too young until 12:10
            ' UTC.
            dFileAge = File.CreationTimeUtc.AddMinutes(_FileAgeForUpload)
        End If

        Try
            If DateTime.UtcNow < dFileAge Then
                bReturn = False
                Log.Warn(File.Name & " is too young to upload")
                EventLog.WriteEntry("LockdownFTP", File.Name & " is too young to upload", EventLogEntryType.Warning)
            End If

            ' Opening for write fails while another process holds the file without write sharing.
            ' Any exception in this Try is reported as "still in use" and blocks the upload.
            Using Stream As New FileStream(File.FullName, FileMode.Open, FileAccess.Write)
                'just testing locks
            End Using
        Catch ex As Exception
            bReturn = False
            Log.Error(File.Name & " cannot be uploaded because it is still in use")
            EventLog.WriteEntry("LockdownFTP", File.Name & " cannot be uploaded because it is still in use", EventLogEntryType.Error)
        End Try

        Return bReturn
    End Function
End Class
