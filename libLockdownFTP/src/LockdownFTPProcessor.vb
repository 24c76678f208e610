Imports System.IO
Imports log4net

''' <summary>
''' Loads one configuration file and runs all of its folder pairs over a single client connection.
''' Failures are contained per pair and per uploaded file, so one bad pair or file does not stop the
''' rest.
''' </summary>
Public Class LockdownFTPProcessor
    Private _Config As Config

    Public ReadOnly Property Configuration As Config
        Get
            Return _Config
        End Get
    End Property

    Private Log As ILog

    ''' <summary>
    ''' The existence check runs before Config is built, so a missing path raises
    ''' FileNotFoundException carrying that path.
    ''' </summary>
    Public Sub New(ConfigurationFilePath As String)
        Log = LogManager.GetLogger(Me.GetType())

        If Not File.Exists(ConfigurationFilePath) Then
            Throw New System.IO.FileNotFoundException("Could not find configuration file", ConfigurationFilePath)
        End If

        _Config = New Config(ConfigurationFilePath)
    End Sub

    Public Sub Start()
        ' With no pairs, Start returns without creating a client or connecting.
        Dim FolderPairList As List(Of FolderPair) = _Config.GetFolderPairs

        If FolderPairList.Count <> 0 Then
            Dim FTPClient As IFTPClient = _Config.GetFTPClient

            ' A failed connect transfers nothing and only logs an error; Start does not throw in
            ' that case.
            If FTPClient.Connect Then
                ' Captured once so that every pair starts from the same directory; a relative
                ' RemoteFolder is resolved from here, not from the previous pair's folder.
                Dim sStartingWorkingDirectory As String = FTPClient.WorkingDirectory
                Dim lstRemoteFiles As List(Of IFTPFile)

                For Each FolderPair As FolderPair In FolderPairList
                    Try
                        FTPClient.ChangeWorkingDirectory(sStartingWorkingDirectory)
                        ' The comparison ignores case, so "/Out" and "/out" count as the same
                        ' folder and no change is made.
                        If FolderPair.RemoteFolder.ToLower <> FTPClient.WorkingDirectory.ToLower Then
                            FTPClient.ChangeWorkingDirectory(FolderPair.RemoteFolder)
                        End If
                    Catch ex As Exception
                        Log.Error($"Skipping Pair. Error changing to remote directory: {FolderPair.RemoteFolder}; Message: {ex.Message}")
                        ' A failed directory change skips only this pair; the remaining pairs
                        ' still run.
                        Continue For
                    End Try

                    Try
                        If FolderPair.SyncMethod = libLockdownFTP.FolderPair.SyncMethods.Download Then
                            ' Keeps only entries marked as files whose names contain neither
                            ' "ftpquota" nor "htaccess" in any case, so ".htaccess" and
                            ' "old_htaccess.txt" are both left on the server.
                            lstRemoteFiles = FTPClient.ListRemoteFiles(FTPClient.WorkingDirectory).Where(Function(F) Not F.Name.ToLower.Contains("ftpquota") AndAlso Not F.Name.ToLower.Contains("htaccess") AndAlso F.IsFile).ToList

                            Log.Info($"{lstRemoteFiles.Count} remote files to download")

                            For Each FTPItem As IFTPFile In lstRemoteFiles
                                Dim LocalFilePath As String = Path.Combine(FolderPair.LocalFolder, FTPItem.Name)

                                ' A remote name such as "..\x.txt" resolves outside LocalFolder
                                ' and is skipped instead of being written there.
                                If Not IsInsideFolder(FolderPair.LocalFolder, LocalFilePath) Then
                                    Log.Warn($"Skipping remote file whose name points outside the local folder: {FTPItem.Name}")
                                    Continue For
                                End If

                                ' With Ignore, only files missing locally are downloaded. With
                                ' Delete or Archive, every listed file is downloaded, overwriting
                                ' any local copy.
                                If (FolderPair.FileDisposal <> libLockdownFTP.FolderPair.FileDisposalTypes.Ignore) OrElse Not File.Exists(LocalFilePath) Then
                                    FTPClient.DownloadFile(LocalFilePath, FTPItem.Name)

                                    ' Disposal happens only after a successful check; a missing
                                    ' file or a size mismatch leaves the remote file in place and
                                    ' logs a warning.
                                    Dim LocalFile As New FileInfo(LocalFilePath)

                                    'validate the file downloaded
                                    If Not LocalFile.Exists Then
                                        Log.Warn($"File didn't download: {LocalFile.FullName}")
                                    ElseIf Not LocalFile.Length = FTPItem.Size Then
                                        Log.Warn($"File size doesn't match: {LocalFile.FullName}; RemoteSize: {FTPItem.Size}; LocalSize: {LocalFile.Length}")
                                    ElseIf FolderPair.FileDisposal = libLockdownFTP.FolderPair.FileDisposalTypes.Archive Then
                                        ' The archive folder is an "Archive" subfolder of the
                                        ' pair's current remote working directory.
                                        Dim ArchiveFolderPath As String = Path.Combine(FTPClient.WorkingDirectory, "Archive")
                                        'create the archive folder if it doesn't exist
                                        If Not FTPClient.DirectoryExists(ArchiveFolderPath) Then
                                            ' A failed create only warns; the archive move is
                                            ' still attempted.
                                            If Not FTPClient.CreateDirectory(ArchiveFolderPath) Then
                                                Log.Warn("Error creating archive folder")
                                            End If
                                        End If

                                        If Not FTPClient.ArchiveFile(FTPClient.WorkingDirectory, FTPItem.Name) Then
                                            Log.Warn("Archive Failed")
                                        End If
                                    ElseIf FolderPair.FileDisposal = libLockdownFTP.FolderPair.FileDisposalTypes.Delete Then
                                        FTPClient.DeleteFile(FTPItem.Name)
                                    End If
                                End If
                            Next
                        ElseIf FolderPair.SyncMethod = libLockdownFTP.FolderPair.SyncMethods.Upload OrElse FolderPair.SyncMethod = libLockdownFTP.FolderPair.SyncMethods.UploadTemp Then
                            ' This exception is caught by the per-pair handler below, which logs
                            ' it and moves on to the next pair.
                            If FolderPair.FileDisposal = libLockdownFTP.FolderPair.FileDisposalTypes.Ignore Then
                                Throw New Exception("The file disposal type ignore is not supported on uploads.")
                            End If

                            Dim LocalDirectory As New DirectoryInfo(FolderPair.LocalFolder)

                            If LocalDirectory.Exists Then
                                ' An empty filter becomes "*.*" and is written back onto the
                                ' FolderPair instance. GetFiles searches only the top directory,
                                ' so files already moved to the local Archive subfolder are not
                                ' picked up again.
                                If String.IsNullOrEmpty(FolderPair.FileFilter) Then FolderPair.FileFilter = "*.*"

                                Dim aryLocalFiles As FileInfo() = LocalDirectory.GetFiles(FolderPair.FileFilter)
                                Log.Info($"{aryLocalFiles.Count} local files to upload")
                                For Each LocalFile As FileInfo In aryLocalFiles
                                    ' Files that are too young or locked are skipped and stay in
                                    ' the folder for a later run.
                                    If FolderPair.ValidateFileToUpload(LocalFile) Then
                                        Try
                                            'start the upload
                                            Dim sRemoteFileName As String = String.Empty

                                            'rename the remote file if necessary
                                            Select Case FolderPair.SyncMethod
                                                Case libLockdownFTP.FolderPair.SyncMethods.Upload
                                                    sRemoteFileName = LocalFile.Name
                                                Case libLockdownFTP.FolderPair.SyncMethods.UploadTemp
                                                    ' Example: "data.csv" with TemporaryExtension ".tmp"
                                                    ' uploads as "data.tmp" and is renamed to "data.csv"
                                                    ' afterwards.
                                                    sRemoteFileName = Path.GetFileNameWithoutExtension(LocalFile.Name) & _Config.TemporaryExtension
                                            End Select

                                            'The library deletes the working temp file if an exception occurs. It closes the connection,
                                            'pings the server and then deletes the file, so files that did upload were treated as transfer errors
                                            'and deleted. This left the receiving process with permanent 552 errors and files that could never be transferred.
                                            Try
                                                FTPClient.Upload(LocalFile.FullName, sRemoteFileName)
                                            Catch ex As Exception
                                                ' for different types of exceptions, you can get the error codes
                                                If ex.Message = "Error while transfering data: ECONNABORTED - Connection aborted (code=425)" Then
                                                Else
                                                    Throw
                                                End If
                                            End Try

                                            'rename remote file if necessary
                                            If FolderPair.SyncMethod = libLockdownFTP.FolderPair.SyncMethods.UploadTemp Then
                                                FTPClient.RenameFile(sRemoteFileName, LocalFile.Name)
                                            End If

                                            If FolderPair.FileDisposal = libLockdownFTP.FolderPair.FileDisposalTypes.Archive Then
                                                ' The local archive is an "Archive" subfolder next
                                                ' to the uploaded file, created the first time it is
                                                ' needed.
                                                Dim LocalArchivePath As New DirectoryInfo(Path.Combine(LocalFile.Directory.FullName, "Archive"))

                                                If Not LocalArchivePath.Exists Then
                                                    LocalArchivePath.Create()
                                                End If

                                                If File.Exists(Path.Combine(LocalArchivePath.FullName, LocalFile.Name)) Then
                                                    ' When the name is already taken, a local-time
                                                    ' suffix is added: "data.csv" becomes
                                                    ' "data_archive_<yyyyMMdd_HHmmss>.csv". A second
                                                    ' clash within the same second makes MoveTo throw,
                                                    ' and the per-file handler logs it.
                                                    LocalFile.MoveTo(Path.Combine(LocalArchivePath.FullName, Path.GetFileNameWithoutExtension(LocalFile.Name) & "_archive_" & DateTime.Now.ToString("yyyyMMdd_HHmmss") & LocalFile.Extension))
                                                Else
                                                    LocalFile.MoveTo(Path.Combine(LocalArchivePath.FullName, LocalFile.Name))
                                                End If
                                            ElseIf FolderPair.FileDisposal = libLockdownFTP.FolderPair.FileDisposalTypes.Delete Then
                                                LocalFile.Delete()
                                            Else
                                                'do nothing since the only current alternative is ignore
                                            End If
                                        Catch ex As Exception
                                            ' Per-file handler: the error is logged and the loop
                                            ' continues with the next local file.
                                            Log.Error(ex.ToString)
                                        End Try
                                    End If
                                Next
                            Else
                                Log.Warn("Could not find local folder " & FolderPair.LocalFolder)
                            End If
                        End If
                    Catch ex As Exception
                        ' Per-pair handler: any error not caught inside the pair ends that pair,
                        ' and the loop moves on to the next one.
                        Log.Error($"Error transferring files: {ex.ToString}")
                    End Try
                Next

                ' Reached after all pairs have run, whatever their outcome; the Boolean result is
                ' not checked.
                FTPClient.Disconnect()

                Log.Info("Disconnected client")
            Else
                Log.Error("Not connected to FTP server!")
            End If
        End If
    End Sub

    Private Shared Function IsInsideFolder(BaseFolder As String, FilePath As String) As Boolean
        ' Combining with "." and calling GetFullPath normalizes the base folder. The trailing
        ' separator added below keeps "C:\data" from matching "C:\data2\x.txt".
        Dim sBase As String = Path.GetFullPath(Path.Combine(BaseFolder, "."))
        If Not sBase.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            sBase &= Path.DirectorySeparatorChar
        End If

        Dim sFull As String = Path.GetFullPath(FilePath)
        ' The prefix test ignores case, so "C:\Data\a.txt" counts as inside "c:\data".
        Return sFull.StartsWith(sBase, StringComparison.OrdinalIgnoreCase)
    End Function


End Class
