''' <summary>
''' A remote file or folder as FluentFTPWrapper and SSHNetWrapper list it.
''' </summary>
Public Class FTPFile
    Implements IFTPFile

    Public Sub New(Name As String, FullName As String, Size As Long, IsFile As Boolean)
        Me.Name = Name
        Me.FullName = FullName
        Me.Size = Size
        Me.IsFile = IsFile
    End Sub

    Public ReadOnly Property Name As String Implements IFTPFile.Name
    Public ReadOnly Property FullName As String Implements IFTPFile.FullName
    Public ReadOnly Property Size As Long Implements IFTPFile.Size
    Public ReadOnly Property IsFile As Boolean Implements IFTPFile.IsFile
End Class
