Public Interface IFTPClient
    ReadOnly Property WorkingDirectory As String
    Function Connect() As Boolean
    Function Disconnect() As Boolean
    Sub DownloadFile(LocalFilePath As String, RemoteFileName As String)
    Sub Upload(LocalFilePath As String, RemoteFileName As String)
    Function ListRemoteFiles(RemoteDirectory As String) As List(Of IFTPFile)
    Function ArchiveFile(RemoteDirectory As String, FileName As String) As Boolean
    Function DeleteFile(FullName As String) As Boolean
    Function DirectoryExists(RemoteDirectory As String) As Boolean
    Function CreateDirectory(RemoteDirectory As String) As Boolean
    Sub ChangeWorkingDirectory(RemoteDirectory As String)
    Sub RenameFile(FromName As String, ToName As String)
End Interface
