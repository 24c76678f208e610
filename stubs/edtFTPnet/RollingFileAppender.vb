' Stand-in for the edtFTPnet library: appends log lines to a file and, once the file passes its
' maximum size, rolls it to numbered backups (file.1 is the newest), keeping at most MaxBackups.
Imports System.IO

Namespace Util.Debug
    Public Class RollingFileAppender
        Private ReadOnly _FileName As String
        Private ReadOnly _MaxFileSize As Long
        Private ReadOnly _MaxBackups As Integer

        Public Sub New(FileName As String, MaxFileSize As Long, MaxBackups As Integer)
            _FileName = FileName
            _MaxFileSize = MaxFileSize
            _MaxBackups = MaxBackups
            File.AppendAllText(_FileName, "")
        End Sub

        Friend Sub Log(Line As String)
            File.AppendAllText(_FileName, Line & Environment.NewLine)
            If New FileInfo(_FileName).Length > _MaxFileSize Then Roll()
        End Sub

        Private Sub Roll()
            File.Delete($"{_FileName}.{_MaxBackups}")
            For Index As Integer = _MaxBackups - 1 To 1 Step -1
                If File.Exists($"{_FileName}.{Index}") Then File.Move($"{_FileName}.{Index}", $"{_FileName}.{Index + 1}")
            Next
            If _MaxBackups > 0 Then File.Move(_FileName, $"{_FileName}.1") Else File.Delete(_FileName)
        End Sub
    End Class
End Namespace
