Imports Microsoft.Extensions.Logging
Imports log4net
Imports log4net.Repository
Imports log4net.Config
Imports FTPLogging = FluentFTP.Logging

''' <summary>
''' Adapts the Microsoft.Extensions.Logging ILogger interface to a log4net logger, mapping each
''' level to the matching log4net call.
''' </summary>
Public Class Log4NetLogger
    Implements ILogger

    Private _Name As String
    Private _Log As log4net.ILog
    Private _SkipDiagnosticLog As Boolean
    Private _LoggerRepository As ILoggerRepository

    Public Sub New(Name As String, FilePath As String, SkipDiagnosticLogs As Boolean)
        _Name = Name
        ' Uses the entry assembly's repository. Each construction reconfigures that shared
        ' repository from the XML file at FilePath.
        _LoggerRepository = log4net.LogManager.GetRepository(System.Reflection.Assembly.GetEntryAssembly)
        _Log = log4net.LogManager.GetLogger(_LoggerRepository.Name, Name)
        _SkipDiagnosticLog = SkipDiagnosticLogs
        XmlConfigurator.Configure(_LoggerRepository, New System.IO.FileInfo(FilePath))
    End Sub

    Public Sub Log(Of TState)(logLevel As LogLevel, eventId As EventId, state As TState, exception As Exception, formatter As Func(Of TState, Exception, String)) Implements ILogger.Log
        ' IsEnabled throws ArgumentOutOfRangeException for LogLevel.None, so None never reaches
        ' the formatter.
        If Not IsEnabled(logLevel) Then Return

        If formatter Is Nothing Then Throw New ArgumentNullException(NameOf(formatter))

        ' The exception's text is appended after the formatted message; when there is no
        ' exception, the message ends with a trailing space.
        Dim message As String = $"{formatter(state, exception)} {exception}"

        If Not String.IsNullOrEmpty(message) Then
            Select Case logLevel
                Case LogLevel.Critical
                    _Log.Fatal(message)
                Case LogLevel.Debug, LogLevel.Trace
                    _Log.Debug(message)
                Case LogLevel.Information
                    _Log.Info(message)
                Case LogLevel.Error
                    _Log.Error(message)
                Case LogLevel.Warning
                    _Log.Warn(message)
                Case Else
                    _Log.Warn($"Encountered unknown log level {logLevel}, writing out as Info.")
                    _Log.Info(message, exception)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' When SkipDiagnosticLogs is set, Information, Debug and Trace are suppressed; Warning, Error
    ''' and Critical depend only on the log4net levels.
    ''' </summary>
    Public Function IsEnabled(logLevel As LogLevel) As Boolean Implements ILogger.IsEnabled
        Select Case logLevel
            Case LogLevel.Critical
                Return _Log.IsFatalEnabled
            Case LogLevel.Trace, LogLevel.Debug
                Return _Log.IsDebugEnabled AndAlso AllowDiagnostics()
            Case LogLevel.Error
                Return _Log.IsErrorEnabled
            Case LogLevel.Information
                Return _Log.IsInfoEnabled AndAlso AllowDiagnostics()
            Case LogLevel.Warning
                Return _Log.IsWarnEnabled
            Case Else
                Throw New ArgumentOutOfRangeException(NameOf(logLevel))
        End Select
    End Function

    Private Function AllowDiagnostics() As Boolean
        Return Not _SkipDiagnosticLog
    End Function

    Public Function BeginScope(Of TState)(state As TState) As IDisposable Implements ILogger.BeginScope
        ' Scopes are not supported; callers receive Nothing instead of a disposable scope.
        Return Nothing
    End Function

End Class
