Imports log4net
Imports System.IO

Public Class FolderPair
    Public Enum FTPServerValidationType
        None
        Automatic
        AutomaticNoNameCheck
        Callback
        Defaults
    End Enum

    Public Enum SyncMethods
        Upload
        Download
        UploadTemp
    End Enum

    Public Enum FTPModes
        Passive
        Active
    End Enum

    Public Enum FileDisposalTypes
        Delete
        Archive
        Ignore
    End Enum

    Public Property LocalFolder As String
    Public Property RemoteFolder As String

    Public Property SyncMethod As SyncMethods

    Public Property FileDisposal As FileDisposalTypes

    Private _FileFilter As String = String.Empty
    Private _FileAgeForUpload As String = String.Empty

    Public Property FileFilter As String
        Get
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

    Public Function ValidateFileToUpload(File As FileInfo) As Boolean
        Dim bReturn As Boolean = True
        Dim dFileAge As DateTime

        If Not String.IsNullOrEmpty(_FileAgeForUpload) AndAlso _FileAgeForUpload > 0 Then
            dFileAge = File.CreationTimeUtc.AddMinutes(_FileAgeForUpload)
        End If

        Try
            If DateTime.UtcNow < dFileAge Then
                bReturn = False
                Log.Warn(File.Name & " is too young to upload")
                EventLog.WriteEntry("LockdownFTP", File.Name & " is too young to upload", EventLogEntryType.Warning)
            End If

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
