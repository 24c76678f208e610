' Stand-in for the edtFTPnet library: the protocols the service can ask for.
Namespace Net.Ftp
    Public Enum FileTransferProtocol
        FTP
        FTPSExplicit
        FTPSImplicit
        SFTP
    End Enum
End Namespace
