' Keeps a program's settings in one XML file whose root element is Config. The constructor loads
' the whole file into an XDocument, first creating an empty one if the path does not exist.
' Single-value settings are direct children of the root, and each lookup uses the first child with
' a matching name. Folder pairs are stored as children of a FolderPairs element. SaveSetting
' writes to disk at once, while the properties and SaveFolderPairs change only the in-memory tree,
' so Save must be called afterwards to keep those changes. GetFTPClient picks a client wrapper
' from the UseFTPS and UseSFTP flags.
Imports System.Xml

Public Class Config
    ''' <summary>
    ''' Holds the whole file in memory, and every member reads and edits this tree. The empty
    ''' document it starts with is always replaced by the loaded file in the constructor.
    ''' </summary>
    Dim ConfigXML As XDocument = New XDocument
    ''' <summary>
    ''' Remembered so that Save and SaveSetting write back to the same path the settings were loaded
    ''' from.
    ''' </summary>
    Dim _ConfigFile As String
    Public Sub New(ConfigFile As String)
        _ConfigFile = ConfigFile
        Dim ConfigInfo As New System.IO.FileInfo(ConfigFile)

        'Create a new config file if it doesn't already exist
        If ConfigInfo.Exists = False Then
            ' The writer declares ASCII encoding in the new file's XML header.
            Dim xmlWrt As New XmlTextWriter(ConfigFile, System.Text.Encoding.ASCII)

            xmlWrt.WriteStartDocument()
            ' Writes an empty Config root, so a freshly created file already has the Root element
            ' that every other member dereferences.
            xmlWrt.WriteStartElement("Config")
            xmlWrt.WriteEndElement()
            xmlWrt.WriteEndDocument()
            xmlWrt.Flush()
            ' Closing releases the file handle before XDocument.Load opens the same path below.
            xmlWrt.Close()
        End If

        'Load file for access
        ConfigXML = XDocument.Load(ConfigFile)

    End Sub

    ''' <summary>
    ''' Serialises the entire in-memory tree over the file. This is the only way property and
    ''' folder-pair changes reach disk.
    ''' </summary>
    Public Sub Save()
        'Save the file
        ConfigXML.Save(_ConfigFile)
    End Sub

    ''' <summary>
    ''' Returns the text of the first root child named SettingName, or "" when there is none, so a
    ''' missing setting and an empty one look the same.
    ''' </summary>
    Public Function ReadSetting(ByVal SettingName As String) As String
        For Each XMLNode In ConfigXML.Root.Elements(SettingName)
            Return XMLNode.Value
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Updates the first matching root child or appends a new one, then saves the whole file
    ''' immediately, unlike the property setters.
    ''' </summary>
    Public Sub SaveSetting(SettingName As String, Value As String)

        'Add the new value
        Dim SettingNode = From n In ConfigXML.Root.Elements(SettingName) Select n

        If SettingNode.Count = 0 Then
            ConfigXML.Root.Add(New XElement(SettingName, Value))
        Else
            ' The Value extension on a sequence of elements sets only the first element, so
            ' duplicate entries of the same name are left unchanged.
            SettingNode.Value = Value
        End If

        'Save the file
        ConfigXML.Save(_ConfigFile)
    End Sub

    ''' <summary>
    ''' Builds one FolderPair per child of the first FolderPairs element. It returns an empty list
    ''' when that element is absent.
    ''' </summary>
    Public Function GetFolderPairs() As List(Of FolderPair)
        Dim Pairs As New List(Of FolderPair)
        'Get each of the FolderPair nodes
        Dim PairNodes = From P In ConfigXML.Root.Elements("FolderPairs") Select P
        If PairNodes.Count > 0 Then
            ' Every child is read as a pair whatever its element name, although SaveFolderPairs
            ' only writes Pair elements.
            For Each LocalNode In PairNodes(0).Elements
                Dim FolderPair As New FolderPair
                ' Files written before FileDisposal existed store a Boolean Archive element
                ' instead. When that element is present it decides the disposal: True means
                ' Archive and False means Delete.
                Dim ArchiveNode = From A In LocalNode.Elements Where A.Name = "Archive"
                If ArchiveNode.Count > 0 Then
                    If CBool(ArchiveNode(0).Value) Then
                        FolderPair.FileDisposal = FolderPair.FileDisposalTypes.Archive
                    Else
                        FolderPair.FileDisposal = FolderPair.FileDisposalTypes.Delete
                    End If
                Else
                    ' FileDisposal is stored as the enum's number, so this relies on VB converting
                    ' the numeric text to the enum, for example "1" to the member whose value is
                    ' 1.
                    FolderPair.FileDisposal = LocalNode.Elements("FileDisposal").Value
                End If
                FolderPair.LocalFolder = LocalNode.Elements("LocalFolder").Value
                FolderPair.RemoteFolder = LocalNode.Elements("RemoteFolder").Value
                ' SyncMethod is also numeric text, as written with the "D" format by
                ' SaveFolderPairs.
                FolderPair.SyncMethod = CType(LocalNode.Elements("SyncMethod").Value, FolderPair.SyncMethods)
                ' FileFilter is optional, and when it is absent the FolderPair keeps its own
                ' default.
                If LocalNode.Elements("FileFilter").Any Then
                    FolderPair.FileFilter = LocalNode.Elements("FileFilter").Value
                End If
                ' A missing FileAgeForUpload is read as "0", the same value SaveFolderPairs writes
                ' for blank or zero ages.
                If Not LocalNode.Elements("FileAgeForUpload").Any Then
                    FolderPair.FileAgeForUpload = "0"
                Else
                    FolderPair.FileAgeForUpload = LocalNode.Elements("FileAgeForUpload").Value
                End If

                Pairs.Add(FolderPair)
            Next
        End If
        Return Pairs
    End Function

    ''' <summary>
    ''' Replaces every stored pair with the given list in the in-memory tree only; Save must be
    ''' called to write it. An empty list leaves an empty FolderPairs element.
    ''' </summary>
    Public Sub SaveFolderPairs(Pairs As List(Of FolderPair))

        'Get current FolderPair node
        Dim PairNode = From n In ConfigXML.Root.Elements() Where n.Name = "FolderPairs"

        'If we don't have a FolderPair node then create one
        If PairNode.Count = 0 Then
            ' Adds the container first so the element can then be found again by the same query,
            ' giving PairNode(0) a target in both branches.
            ConfigXML.Root.Add(New XElement("FolderPairs"))
            ' Now get a reference to that node
            PairNode = From n In ConfigXML.Root.Elements() Where n.Name = "FolderPairs"
        End If

        'Remove existing folder pairs
        PairNode(0).RemoveNodes()

        'Add in the new folder pair values
        For Each Pair In Pairs
            Dim Local As New XElement("Pair")
            Local.Add(New XElement("LocalFolder", Pair.LocalFolder))
            Local.Add(New XElement("RemoteFolder", Pair.RemoteFolder))
            ' The "D" format writes the enum's integer value rather than its name, which is the
            ' form GetFolderPairs converts back.
            Local.Add(New XElement("SyncMethod", Pair.SyncMethod.ToString("D")))
            ' Writes FileDisposal and never the legacy Archive element, so once a file is saved
            ' the Archive branch in GetFolderPairs no longer applies to it.
            Local.Add(New XElement("FileDisposal", Pair.FileDisposal.ToString("D")))
            Local.Add(New XElement("FileFilter", Pair.FileFilter.ToString))
            ' FileAgeForUpload must be integer text here, because Convert.ToInt32 throws on
            ' anything else. Blank values and values equal to zero are both normalised to "0".
            If Not String.IsNullOrWhiteSpace(Pair.FileAgeForUpload) AndAlso Convert.ToInt32(Pair.FileAgeForUpload.ToString) <> 0 Then
                Local.Add(New XElement("FileAgeForUpload", Pair.FileAgeForUpload.ToString))
            Else
                Local.Add(New XElement("FileAgeForUpload", "0"))
            End If

            PairNode(0).Add(Local)
        Next
    End Sub

    ''' <summary>
    ''' Stores/Retrieves FTP server credentials
    ''' </summary>
    Public Property FTPLogin As String
        Get
            ' The getter takes the first FTPLogin child, or returns "" when there is none. The
            ' setter edits that child or appends one. Neither writes to disk.
            Dim node = From L In ConfigXML.Root.Elements() Where L.Name = "FTPLogin"

            Dim Result As String = ""

            If node.Count > 0 Then
                Result = node(0).Value
            End If

            Return Result
        End Get
        Set
            Dim node = From L In ConfigXML.Root.Elements() Where L.Name = "FTPLogin"
            If node.Count > 0 Then
                node(0).Value = Value
            Else
                ConfigXML.Root.Add(New XElement("FTPLogin", Value))
            End If
        End Set
    End Property

    Public Property FTPPassword As String
        Get
            Dim node = From P In ConfigXML.Root.Elements() Where P.Name = "FTPPassword"

            Dim Result As String = ""

            If node.Count > 0 Then
                ' The element holds the output of Encryption.Encrypt, so reading passes it back
                ' through Decrypt with the same key argument the setter uses.
                Result = Encryption.Decrypt(node(0).Value, "<ENCRYPTION_KEY>")
            End If

            Return Result
        End Get
        Set
            Dim node = From p In ConfigXML.Root.Elements() Where p.Name = "FTPPassword"
            ' Encrypts before storing, so the element never holds the value that was assigned.
            Dim NewValue = Encryption.Encrypt(Value, "<ENCRYPTION_KEY>")

            If node.Count > 0 Then
                node(0).Value = NewValue
            Else
                ConfigXML.Root.Add(New XElement("FTPPassword", NewValue))
            End If
        End Set
    End Property

    Public Property FTPAddress As String
        Get
            Dim node = From A In ConfigXML.Root.Elements() Where A.Name = "FTPAddress"

            Dim Result As String = ""

            If node.Count > 0 Then
                Result = node(0).Value
            End If

            Return Result
        End Get
        Set
            Dim node = From A In ConfigXML.Root.Elements() Where A.Name = "FTPAddress"
            If node.Count > 0 Then
                node(0).Value = Value
            Else
                ConfigXML.Root.Add(New XElement("FTPAddress", Value))
            End If
        End Set
    End Property

    Public Property FTPOverridePort As Integer
        Get
            Dim node = From I In ConfigXML.Root.Elements() Where I.Name = "FTPOverridePort"

            Dim Result As Integer = 0

            If node.Count > 0 Then
                ' The stored text is converted implicitly to Integer, so non-numeric text fails
                ' here. An absent element yields 0.
                Result = node(0).Value
            End If

            Return Result
        End Get
        Set
            Dim node = From I In ConfigXML.Root.Elements() Where I.Name = "FTPOverridePort"
            If node.Count > 0 Then
                node(0).Value = Value
            Else
                ConfigXML.Root.Add(New XElement("FTPOverridePort", Value))
            End If
        End Set
    End Property

    ''' <summary>
    ''' The interval is kept as free text, and nothing here checks that it is a number.
    ''' </summary>
    Public Property FTPInterval As String
        Get
            Dim node = From I In ConfigXML.Root.Elements() Where I.Name = "FTPInterval"

            Dim Result As String = ""

            If node.Count > 0 Then
                Result = node(0).Value
            End If

            Return Result
        End Get
        Set
            Dim node = From I In ConfigXML.Root.Elements() Where I.Name = "FTPInterval"
            If node.Count > 0 Then
                node(0).Value = Value
            Else
                ConfigXML.Root.Add(New XElement("FTPInterval", Value))
            End If
        End Set
    End Property


    ''' <summary>
    ''' This property reads and writes an element whose name differs from the property's own name.
    ''' Renaming either one would stop existing files from being read.
    ''' </summary>
    Public Property UseAltFTP As Boolean
        Get
            Dim node = From FTP In ConfigXML.Root.Elements() Where FTP.Name = "UseXceedFTP"

            Dim Result As Boolean = False

            If node.Count > 0 Then
                ' The explicit XElement-to-Boolean conversion accepts the "True" and "False" text
                ' that the setter writes when it assigns a Boolean to Value.
                Result = CBool(node(0))
            End If

            Return Result
        End Get
        Set
            Dim node = From FTP In ConfigXML.Root.Elements() Where FTP.Name = "UseXceedFTP"
            If node.Count > 0 Then
                node(0).Value = Value
            Else
                ConfigXML.Root.Add(New XElement("UseXceedFTP", Value))
            End If
        End Set
    End Property

    ''' <summary>
    ''' When this flag and UseSFTP are both True, GetFTPClient returns the FTPS client.
    ''' </summary>
    Public Property UseFTPS As Boolean
        Get
            Dim node = From FTP In ConfigXML.Root.Elements() Where FTP.Name = "UseFTPS"

            Dim Result As Boolean = False

            If node.Count > 0 Then
                Result = CBool(node(0))
            End If

            Return Result
        End Get
        Set
            Dim node = From FTP In ConfigXML.Root.Elements() Where FTP.Name = "UseFTPS"
            If node.Count > 0 Then
                node(0).Value = Value
            Else
                ConfigXML.Root.Add(New XElement("UseFTPS", Value))
            End If
        End Set
    End Property
    Public Property UseFTPSImplicit As Boolean
        Get
            Dim node = From FTP In ConfigXML.Root.Elements() Where FTP.Name = "UseFTPSImplicit"

            Dim Result As Boolean = False

            If node.Count > 0 Then
                Result = CBool(node(0))
            End If

            Return Result
        End Get
        Set
            Dim node = From FTP In ConfigXML.Root.Elements() Where FTP.Name = "UseFTPSImplicit"
            If node.Count > 0 Then
                node(0).Value = Value
            Else
                ConfigXML.Root.Add(New XElement("UseFTPSImplicit", Value))
            End If
        End Set
    End Property

    Public Property UseSFTP As Boolean
        Get
            Dim node = From FTP In ConfigXML.Root.Elements() Where FTP.Name = "UseSFTP"

            Dim Result As Boolean = False

            If node.Count > 0 Then
                Result = CBool(node(0))
            End If

            Return Result
        End Get
        Set
            Dim node = From FTP In ConfigXML.Root.Elements() Where FTP.Name = "UseSFTP"
            If node.Count > 0 Then
                node(0).Value = Value
            Else
                ConfigXML.Root.Add(New XElement("UseSFTP", Value))
            End If
        End Set
    End Property

    ''' <summary>
    ''' The values are the numbers callers can store as text in FTPMode, which is itself a String
    ''' property.
    ''' </summary>
    Public Enum FTPModes
        Passive = 0
        Active = 1
    End Enum

    ''' <summary>
    ''' Stored as free text rather than as an FTPModes value, and the getter returns "" when the
    ''' element is unset.
    ''' </summary>
    Public Property FTPMode As String
        Get
            Dim node = From I In ConfigXML.Root.Elements() Where I.Name = "FTPMode"

            Dim Result As String = ""

            If node.Count > 0 Then
                Result = node(0).Value
            End If

            Return Result
        End Get
        Set
            Dim node = From I In ConfigXML.Root.Elements() Where I.Name = "FTPMode"
            If node.Count > 0 Then
                node(0).Value = Value
            Else
                ConfigXML.Root.Add(New XElement("FTPMode", Value))
            End If
        End Set
    End Property

    Public Property SSHCertificate As String
        Get
            Dim node = From I In ConfigXML.Root.Elements() Where I.Name = "SSHCertificate"

            Dim Result As String = ""

            If node.Count > 0 Then
                Result = node(0).Value
            End If

            Return Result
        End Get
        Set
            Dim node = From I In ConfigXML.Root.Elements() Where I.Name = "SSHCertificate"
            If node.Count > 0 Then
                node(0).Value = Value
            Else
                ConfigXML.Root.Add(New XElement("SSHCertificate", Value))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike FTPPassword, this passphrase is stored and returned exactly as given, with no
    ''' encryption step.
    ''' </summary>
    Public Property CertPassphrase As String
        Get
            Dim node = From I In ConfigXML.Root.Elements() Where I.Name = "CertPassphrase"

            Dim Result As String = ""

            If node.Count > 0 Then
                Result = node(0).Value
            End If

            Return Result
        End Get
        Set
            Dim node = From I In ConfigXML.Root.Elements() Where I.Name = "CertPassphrase"
            If node.Count > 0 Then
                node(0).Value = Value
            Else
                ConfigXML.Root.Add(New XElement("CertPassphrase", Value))
            End If
        End Set
    End Property

    Public Property TemporaryExtension As String
        Get
            Dim node = From I In ConfigXML.Root.Elements() Where I.Name = "TemporaryExtension"

            Dim Result As String = ""

            If node.Count > 0 Then
                Result = node(0).Value
            End If

            Return Result
        End Get
        Set
            Dim node = From I In ConfigXML.Root.Elements() Where I.Name = "TemporaryExtension"
            If node.Count > 0 Then
                node(0).Value = Value
            Else
                ConfigXML.Root.Add(New XElement("TemporaryExtension", Value))
            End If
        End Set
    End Property

    ''' <summary>
    ''' The values here are the numbers callers can store as text in FTPServerValidationType, which
    ''' is a String property.
    ''' </summary>
    Public Enum FTPServerValidationTypeEnum
        None = 0
        Automatic = 1
        AutomaticNoNameCheck = 2
        Callback = 3
        Defaults = 4
    End Enum

    Public Property FTPServerValidationType As String
        Get
            Dim node = From I In ConfigXML.Root.Elements() Where I.Name = "FTPServerValidationType"

            Dim Result As String = ""

            If node.Count > 0 Then
                Result = node(0).Value
            End If

            Return Result
        End Get
        Set
            Dim node = From I In ConfigXML.Root.Elements() Where I.Name = "FTPServerValidationType"
            If node.Count > 0 Then
                node(0).Value = Value
            Else
                ConfigXML.Root.Add(New XElement("FTPServerValidationType", Value))
            End If
        End Set
    End Property

    ''' <summary>
    ''' The values are single bits, so versions combine with Or. For example, TLS1_2 Or TLS1_3 gives
    ''' 4 + 8 = 12. The TLSv names are aliases with the same bits.
    ''' </summary>
    <FlagsAttribute()>
    Public Enum SupportedTLSVersions
        None = 0
        TLS1_0 = 1
        TLS1_1 = 2
        TLS1_2 = 4
        TLS1_3 = 8
        TLSv1_0 = TLS1_0
        TLSv1_1 = TLS1_1
        TLSv1_2 = TLS1_2
        TLSv1_3 = TLS1_3
    End Enum

    ''' <summary>
    ''' Exposed as Integer but stored as decimal text of the flag bits. The getter converts the text
    ''' to the enum and then back to Integer, and returns 0 (None) when the element is absent.
    ''' </summary>
    Public Property TLSVersions As Integer
        Get
            Dim node = From I In ConfigXML.Root.Elements() Where I.Name = "TLSVersions"

            Dim Result As SupportedTLSVersions = SupportedTLSVersions.None

            If node.Count > 0 Then
                Result = CType(node(0).Value, SupportedTLSVersions)
            End If

            Return Result
        End Get
        Set
            Dim node = From I In ConfigXML.Root.Elements() Where I.Name = "TLSVersions"
            If node.Count > 0 Then
                node(0).Value = Value
            Else
                ConfigXML.Root.Add(New XElement("TLSVersions", Value))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns an IFTPClient object that reflects the configured FTP options (FTPS/SFTP)
    ''' </summary>
    Public Function GetFTPClient() As IFTPClient
        ' FTPS is checked first, so it wins when both flags are set. With neither set,
        ' FluentFTPWrapper serves plain FTP.
        If UseFTPS Then
            Return New FluentFTPWrapper(Me)
        ElseIf UseSFTP Then
            Return New SSHNetWrapper(Me)
        End If
        Return New FluentFTPWrapper(Me)
    End Function
End Class
