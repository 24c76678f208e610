' Loads the settings in Config.xml, next to the executable, into this form, lets the user edit
' connection, TLS and folder-pair settings, and writes them back. On load each Config property is
' copied into a control, the TLS flags are split across four checkboxes, and each folder pair
' becomes a grid row with its sync type and disposal as text. Save and Test Connection both
' rebuild FolderPair objects from the grid with the same text-to-enum mapping. Save validates and
' then writes to the loaded Config, while Test writes a separate TempConfig.xml, connects with the
' client that config returns, then deletes the file. The TLSVersions field is the state shared
' between the TLS checkbox handler and both writers.
Imports System.ComponentModel
Imports System.IO
Imports libLockdownFTP
Public Class Form1
    ''' <summary>
    ''' Set once in Form1_Load; cmdSave_Click writes every edited value back into this same
    ''' instance, so it must exist before Save is clicked.
    ''' </summary>
    Private _Config As Config
    ''' <summary>
    ''' Bit-flag mirror of the four TLS checkboxes; both writers read this field rather than the
    ''' checkboxes, so it has to be kept in step with them.
    ''' </summary>
    Private TLSVersions As Config.SupportedTLSVersions

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Logging is configured first, so it is in place before any other step of the load runs.
        Me.SetupLogging()

        ' Resolved against the executable's folder, not the working directory that
        ' btnTestConnection_Click uses for its temporary file.
        Me._Config = New Config(Path.Combine(Application.StartupPath, "Config.xml"))

        Me.txtFTPAddress.Text = Me._Config.FTPAddress
        Me.txtFTPLogin.Text = Me._Config.FTPLogin
        Me.txtFTPPassword.Text = Me._Config.FTPPassword
        Me.txtFTPInterval.Text = Me._Config.FTPInterval
        Me.chkUseFTPS.Checked = Me._Config.UseFTPS
        Me.chkUseSftp.Checked = Me._Config.UseSFTP
        ' The combo only shows a selection if it holds an item equal to the stored value.
        Me.cmbFTPMode.SelectedItem = Me._Config.FTPMode
        Me.cmbServerValidationTypes.SelectedItem = Me._Config.FTPServerValidationType
        Me.txtTemporaryExtension.Text = Me._Config.TemporaryExtension
        Me.txtSSHCertificate.Text = Me._Config.SSHCertificate
        Me.txtSSHPass.Text = Me._Config.CertPassphrase
        Me.txtOverridePort.Text = Me._Config.FTPOverridePort

        ' The two radio buttons are set as complements, so exactly one of them is checked after
        ' load.
        Me.rdoImplicit.Checked = Me._Config.UseFTPSImplicit
        Me.rdoExplicit.Checked = Not Me._Config.UseFTPSImplicit

        Me.TLSVersions = Me._Config.TLSVersions
        ' Each box tests its own bit: with stored flags TLSv1_2 Or TLSv1_3, And with TLSv1_0 gives
        ' None so chkTLS10 stays clear, while And with TLSv1_2 returns TLSv1_2 and chkTLS12 is
        ' checked.
        Me.chkTLS10.Checked = (TLSVersions And Config.SupportedTLSVersions.TLSv1_0) = Config.SupportedTLSVersions.TLSv1_0
        Me.chkTLS11.Checked = (TLSVersions And Config.SupportedTLSVersions.TLSv1_1) = Config.SupportedTLSVersions.TLSv1_1
        Me.chkTLS12.Checked = (TLSVersions And Config.SupportedTLSVersions.TLSv1_2) = Config.SupportedTLSVersions.TLSv1_2
        Me.chkTLS13.Checked = (TLSVersions And Config.SupportedTLSVersions.TLSv1_3) = Config.SupportedTLSVersions.TLSv1_3

        ' Rebuilds TLSVersions from the boxes once; the handlers are not attached yet, so setting
        ' Checked above did not run it. Any stored bits outside the four boxes are dropped here.
        chkTLS_CheckedChanged(Nothing, EventArgs.Empty)

        ' Attached only after loading, so from now on each user click rebuilds TLSVersions.
        AddHandler Me.chkTLS10.CheckedChanged, AddressOf Me.chkTLS_CheckedChanged
        AddHandler Me.chkTLS11.CheckedChanged, AddressOf Me.chkTLS_CheckedChanged
        AddHandler Me.chkTLS12.CheckedChanged, AddressOf Me.chkTLS_CheckedChanged
        AddHandler Me.chkTLS13.CheckedChanged, AddressOf Me.chkTLS_CheckedChanged

        For Each pair As FolderPair In Me._Config.GetFolderPairs()

            ' A disposal value matching none of the three cases still shows as Delete, which Save
            ' then maps back to Delete.
            Dim filedisposal As String = "Delete" 'default to delete
            If pair.FileDisposal = FolderPair.FileDisposalTypes.Archive Then
                filedisposal = "Archive"
            ElseIf pair.FileDisposal = FolderPair.FileDisposalTypes.Delete Then
                filedisposal = "Delete"
            ElseIf pair.FileDisposal = FolderPair.FileDisposalTypes.Ignore Then
                filedisposal = "Ignore"
            End If

            ' An unrecognised sync method is shown as an empty string rather than a name.
            Dim SyncType As String
            Select Case pair.SyncMethod
                Case FolderPair.SyncMethods.Upload : SyncType = "Upload"
                Case FolderPair.SyncMethods.Download : SyncType = "Download"
                Case FolderPair.SyncMethods.UploadTemp : SyncType = "UploadTemp"
                Case Else : SyncType = ""
            End Select

            ' Values are positional, so this order has to match the grid's column order, the same
            ' columns cmdSave_Click reads back by name.
            Me.GridPairs.Rows.Add(pair.LocalFolder, pair.RemoteFolder, pair.FileFilter, pair.FileAgeForUpload, SyncType, filedisposal)

        Next
    End Sub

    ''' <summary>
    ''' Any exception is swallowed so the form still opens; without log4net.xml, log4net is left
    ''' unconfigured. ConfigureAndWatch also reloads the settings when the file changes.
    ''' </summary>
    Private Sub SetupLogging()
        Try
            ' Construct the path to log4net.xml
            Dim log4netConfigPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "log4net.xml")

            ' Check if the file exists to avoid exceptions
            If File.Exists(log4netConfigPath) Then
                ' Load log4net configuration from specified XML file
                log4net.Config.XmlConfigurator.ConfigureAndWatch(New FileInfo(log4netConfigPath))
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click

        Dim pairs As New List(Of FolderPair)
        ' Rows lacking Local, Remote or SyncType, such as a blank entry row, are skipped without a
        ' message.
        For Each row As DataGridViewRow In Me.GridPairs.Rows
            Dim pair As New FolderPair()

            If row.Cells("Local").Value Is Nothing OrElse row.Cells("Remote").Value Is Nothing OrElse row.Cells("SyncType").Value Is Nothing Then
                Continue For
            End If

            pair.LocalFolder = row.Cells("Local").Value
            pair.RemoteFolder = row.Cells("Remote").Value
            ' FileFilter and FileAgeForUpload are not checked, so an empty cell passes Nothing
            ' through.
            pair.FileFilter = row.Cells("FileFilter").Value
            pair.FileAgeForUpload = row.Cells("FileAgeForUpload").Value

            ' This mapping must stay the inverse of the one in Form1_Load; text that matches no
            ' case leaves SyncMethod at the value a new FolderPair starts with.
            Select Case row.Cells("SyncType").Value
                Case "Upload" : pair.SyncMethod = FolderPair.SyncMethods.Upload
                Case "Download" : pair.SyncMethod = FolderPair.SyncMethods.Download
                Case "UploadTemp" : pair.SyncMethod = FolderPair.SyncMethods.UploadTemp
            End Select

            Select Case row.Cells("FileDisposal").Value
                Case "Delete" : pair.FileDisposal = FolderPair.FileDisposalTypes.Delete
                Case "Archive" : pair.FileDisposal = FolderPair.FileDisposalTypes.Archive
                Case "Ignore" : pair.FileDisposal = FolderPair.FileDisposalTypes.Ignore
            End Select

            pairs.Add(pair)
        Next

        If Me.ValidateForm(pairs) = False Then
            Exit Sub
        End If

        Me._Config.FTPAddress = Me.txtFTPAddress.Text
        Me._Config.FTPLogin = Me.txtFTPLogin.Text
        Me._Config.FTPPassword = Me.txtFTPPassword.Text
        Me._Config.FTPInterval = Me.txtFTPInterval.Text
        Me._Config.FTPServerValidationType = Me.cmbServerValidationTypes.SelectedItem
        Me._Config.UseFTPS = Me.chkUseFTPS.Checked
        Me._Config.UseSFTP = Me.chkUseSftp.Checked

        Me._Config.SaveFolderPairs(pairs)

        Me._Config.FTPMode = Me.cmbFTPMode.SelectedItem
        Me._Config.SSHCertificate = Me.txtSSHCertificate.Text
        Me._Config.CertPassphrase = Me.txtSSHPass.Text
        Me._Config.FTPOverridePort = Me.txtOverridePort.Text
        ' Taken from the field that chkTLS_CheckedChanged maintains, not from the checkboxes.
        Me._Config.TLSVersions = Me.TLSVersions
        Me._Config.TemporaryExtension = Me.txtTemporaryExtension.Text
        Me._Config.UseFTPSImplicit = Me.rdoImplicit.Checked

        Me._Config.Save()

        MessageBox.Show("Configuration Saved")

    End Sub

    ''' <summary>
    ''' Checks folder pairs first, then the text fields, stopping at the first broken rule with one
    ''' message. It also normalises the temporary extension in place, so it is not read-only.
    ''' </summary>
    Private Function ValidateForm(Pairs As List(Of FolderPair)) As Boolean

        For Each pair As FolderPair In Pairs
            ' Each pair is checked separately, so one bad row blocks the whole save.
            If pair.FileDisposal = FolderPair.FileDisposalTypes.Ignore And pair.SyncMethod = FolderPair.SyncMethods.Upload Then
                MessageBox.Show("The file disposal method ignore is not compatible with the sync type upload.")
                Return False
            End If

            If pair.SyncMethod = FolderPair.SyncMethods.Download And Not String.IsNullOrEmpty(pair.FileFilter) Then
                MessageBox.Show("Download does not support file filters")
                Return False
            End If
        Next

        If Not IsNumeric(Me.txtFTPInterval.Text) Then
            MessageBox.Show("Interval must be a numeric value.", "Invalid Interval")
            Return False
        End If

        ' OrElse runs the numeric comparison only on numeric text: "-5" is rejected, "21" passes,
        ' and an empty box fails IsNumeric, so a port value is always required.
        If Not IsNumeric(Me.txtOverridePort.Text) OrElse Me.txtOverridePort.Text < 0 Then
            MessageBox.Show("Override Port must be a numeric value.", "Invalid Override Port")
            Return False
        End If

        ' "tmp" becomes ".tmp" and ".tmp" is left alone; an empty box becomes ".".
        If Not Me.txtTemporaryExtension.Text.StartsWith(".") Then
            Me.txtTemporaryExtension.Text = "." & Me.txtTemporaryExtension.Text
        End If

        Return True
    End Function

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Only checking FTPS does anything; clearing SFTP here fires its handler with Checked False,
    ''' which makes no change, so the two options cannot loop.
    ''' </summary>
    Private Sub chkUseFTPS_CheckedChanged(sender As Object, e As EventArgs) Handles chkUseFTPS.CheckedChanged
        If (Me.chkUseFTPS.Checked) Then
            Me.chkUseSftp.Checked = False

            Me.chkTLS10.Enabled = True
            Me.chkTLS11.Enabled = True
            Me.chkTLS12.Enabled = True
            Me.chkTLS13.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Starts from None on every call, so the result reflects only the four boxes; with all of them
    ''' clear it stays None.
    ''' </summary>
    Private Sub chkTLS_CheckedChanged(sender As Object, e As EventArgs)
        Me.TLSVersions = Config.SupportedTLSVersions.None
        If chkTLS10.Checked Then
            Me.TLSVersions = Me.TLSVersions Or Config.SupportedTLSVersions.TLSv1_0
        End If

        If chkTLS11.Checked Then
            Me.TLSVersions = Me.TLSVersions Or Config.SupportedTLSVersions.TLSv1_1
        End If

        If chkTLS12.Checked Then
            Me.TLSVersions = Me.TLSVersions Or Config.SupportedTLSVersions.TLSv1_2
        End If

        If chkTLS13.Checked Then
            Me.TLSVersions = Me.TLSVersions Or Config.SupportedTLSVersions.TLSv1_3
        End If
    End Sub

    ''' <summary>
    ''' Clears FTPS and the implicit option; this can leave neither radio checked, which saves
    ''' UseFTPSImplicit as False.
    ''' </summary>
    Private Sub chkUseSftp_CheckedChanged(sender As Object, e As EventArgs) Handles chkUseSftp.CheckedChanged
        If Me.chkUseSftp.Checked Then
            Me.chkUseFTPS.Checked = False
            Me.rdoImplicit.Checked = False
        End If
    End Sub

    Private Sub rdoImplicit_CheckedChanged(sender As Object, e As EventArgs)

        If Me.rdoImplicit.Checked Then
            Me.chkUseFTPS.Checked = False
            Me.chkUseSftp.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Cancelling the dialog leaves the current path in place.
    ''' </summary>
    Private Sub btnSelectFile_Click(sender As Object, e As EventArgs) Handles btnSelectFile.Click
        Using FileDialog As New OpenFileDialog()
            FileDialog.Multiselect = False
            If FileDialog.ShowDialog() = DialogResult.OK Then
                Me.txtSSHCertificate.Text = FileDialog.FileName
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Runs when focus leaves the box; blank text is allowed, and any other invalid path cancels
    ''' the event, so focus stays in the box until it is fixed.
    ''' </summary>
    Private Sub txtSSHCertificate_Validating(sender As Object, e As CancelEventArgs) Handles txtSSHCertificate.Validating
        Dim currentMessage As String = String.Empty
        If Not String.IsNullOrWhiteSpace(txtSSHCertificate.Text) AndAlso IsValidFilePath(txtSSHCertificate.Text, currentMessage) = False Then
            e.Cancel = True
            MessageBox.Show($"SSH Certificate path invalid: {currentMessage}")
        End If
    End Sub

    ''' <summary>
    ''' errorMessage is written only when the result is False; callers must not read it after a True
    ''' result.
    ''' </summary>
    Private Function IsValidFilePath(filePath As String, ByRef errorMessage As String) As Boolean
        ' Check for invalid characters
        For Each invalidChar As Char In Path.GetInvalidPathChars()
            ' Rejects characters from GetInvalidPathChars before any file system call is made.
            If filePath.Contains(invalidChar) Then
                errorMessage = "Contains invalid characters"
                Return False
            End If
        Next

        ' Check to ensure the file exists
        Try
            If File.Exists(filePath) = False Then
                errorMessage = "File does not exist"
                Return False
            End If

            ' It is valid if all checks pass and the file exists
            Return True

        Catch ex As Exception
            ' Any exception from the existence check is reported through errorMessage instead of
            ' being thrown.
            errorMessage = ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds pairs exactly as cmdSave_Click does but skips ValidateForm, so the extension is not
    ''' normalised and unchecked values reach the temporary config.
    ''' </summary>
    Private Sub btnTestConnection_Click(sender As Object, e As EventArgs) Handles btnTestConnection.Click
        Try
            ' First save the current configuration to a temporary config file
            Dim pairs As New List(Of FolderPair)
            For Each row As DataGridViewRow In Me.GridPairs.Rows
                Dim pair As New FolderPair()

                If row.Cells("Local").Value Is Nothing OrElse row.Cells("Remote").Value Is Nothing OrElse row.Cells("SyncType").Value Is Nothing Then
                    Continue For
                End If

                pair.LocalFolder = row.Cells("Local").Value
                pair.RemoteFolder = row.Cells("Remote").Value
                pair.FileFilter = row.Cells("FileFilter").Value
                pair.FileAgeForUpload = row.Cells("FileAgeForUpload").Value

                Select Case row.Cells("SyncType").Value
                    Case "Upload" : pair.SyncMethod = FolderPair.SyncMethods.Upload
                    Case "Download" : pair.SyncMethod = FolderPair.SyncMethods.Download
                    Case "UploadTemp" : pair.SyncMethod = FolderPair.SyncMethods.UploadTemp
                End Select

                Select Case row.Cells("FileDisposal").Value
                    Case "Delete" : pair.FileDisposal = FolderPair.FileDisposalTypes.Delete
                    Case "Archive" : pair.FileDisposal = FolderPair.FileDisposalTypes.Archive
                    Case "Ignore" : pair.FileDisposal = FolderPair.FileDisposalTypes.Ignore
                End Select

                pairs.Add(pair)
            Next

            ' Written in the current working directory, which can differ from the folder holding
            ' Config.xml, so the saved configuration is left untouched.
            Dim tempConfigPath As String = Path.Combine(Directory.GetCurrentDirectory(), "TempConfig.xml")
            Dim tempConfig As New Config(tempConfigPath) With {
                .FTPAddress = Me.txtFTPAddress.Text,
                .FTPLogin = Me.txtFTPLogin.Text,
                .FTPPassword = Me.txtFTPPassword.Text,
                .FTPInterval = Me.txtFTPInterval.Text,
                .FTPServerValidationType = Me.cmbServerValidationTypes.SelectedItem,
                .UseFTPS = Me.chkUseFTPS.Checked,
                .UseSFTP = Me.chkUseSftp.Checked
            }

            tempConfig.SaveFolderPairs(pairs)
            tempConfig.FTPMode = Me.cmbFTPMode.SelectedItem
            tempConfig.SSHCertificate = Me.txtSSHCertificate.Text
            tempConfig.CertPassphrase = Me.txtSSHPass.Text
            tempConfig.FTPOverridePort = Me.txtOverridePort.Text
            tempConfig.TLSVersions = Me.TLSVersions
            tempConfig.TemporaryExtension = Me.txtTemporaryExtension.Text
            tempConfig.UseFTPSImplicit = Me.rdoImplicit.Checked

            ' The temporary file is saved before the client is requested from this config.
            tempConfig.Save()

            ' Now attempt to connect using the temporary config
            Dim ftpClient As IFTPClient = tempConfig.GetFTPClient()
            ' An exception here goes to the outer handler, which passes over Disconnect and the
            ' file deletion below.
            Dim connected As Boolean = ftpClient.Connect()

            If connected Then
                MessageBox.Show("Client connected successfully!")
            Else
                MessageBox.Show("Client failed to connect")
            End If
            ' Disconnect the client
            ftpClient.Disconnect()
            ' Clean up the temporary config file
            Try
                ' Deletion errors get their own message, so the connection result already shown is
                ' not replaced by the outer error text.
                File.Delete(tempConfigPath)
            Catch ex As Exception
                MessageBox.Show($"Error deleting temporary config: {ex.Message}")
            End Try

        Catch ex As Exception
            MessageBox.Show($"Error testing config: {ex.Message}")
        End Try
    End Sub

End Class
