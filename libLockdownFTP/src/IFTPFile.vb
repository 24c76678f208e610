Public Interface IFTPFile
    Enum FileType
        File
        Directory
    End Enum

    ReadOnly Property Name As String
    ReadOnly Property FullName As String
    ReadOnly Property Size As Long
    ReadOnly Property IsFile As Boolean
End Interface
