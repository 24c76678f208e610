' Stand-in for the edtFTPnet library, which no package registry here serves: the logger the
' service writes its log through, with only the members that LockdownFTP calls.
Namespace Util.Debug
    Public Class Logger
        Private Shared ReadOnly _Appenders As New List(Of RollingFileAppender)
        Private ReadOnly _Name As String

        Public Shared Property ShowTimestamp As Boolean
        Public Shared Property CurrentLevel As Level

        Private Sub New(Name As String)
            _Name = Name
        End Sub

        Public Shared Function GetLogger(LoggedType As Type) As Logger
            Return New Logger(LoggedType.FullName)
        End Function

        Public Shared Sub ClearAppenders()
            SyncLock _Appenders
                _Appenders.Clear()
            End SyncLock
        End Sub

        Public Shared Sub AddAppender(Appender As RollingFileAppender)
            SyncLock _Appenders
                _Appenders.Add(Appender)
            End SyncLock
        End Sub

        ''' <summary>
        ''' This stub writes every line whatever CurrentLevel is set to, unlike edtFTPnet, whose
        ''' Logger drops messages below that level.
        ''' </summary>
        Public Sub Info(Message As String)
            Dim Line As String = $"{Level.INFO} [{_Name}] {Message}"
            If ShowTimestamp Then Line = $"{DateTime.Now:yyyy-MM-dd HH:mm:ss.fff} {Line}"

            SyncLock _Appenders
                For Each Appender In _Appenders
                    Appender.Log(Line)
                Next
            End SyncLock
        End Sub
    End Class

    Public Class Level
        Public Shared ReadOnly INFO As New Level("INFO")

        Private ReadOnly _Name As String

        Private Sub New(Name As String)
            _Name = Name
        End Sub

        Public Overrides Function ToString() As String
            Return _Name
        End Function
    End Class
End Namespace
