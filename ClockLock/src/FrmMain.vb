' Windows Forms configuration tool that marks which local accounts are restricted and sets a daily
' time range. It stores both, with a license key, in UserDetails.xml beside the executable, and it
' starts or stops the Windows service the settings belong to. Main checks for administrator rights
' and the optional /install switch. The constructor then lists the accounts and reads the file to
' check the restricted ones, and Load decides from the same file whether the current account may
' edit anything. The Apply button's Enabled state is the unsaved-changes flag shared by the change
' handlers, Save and Closing. Each write to the settings file is bracketed by UnlockFiles and
' LockFiles, and stored times and key pass through Helper.Scramble on save and Helper.Unscramble
' on load.
Imports ServiceConfigurationController
Imports Microsoft.Win32
Imports System.Security.Principal
Imports System.ServiceProcess

Public Class FrmMain

    ''' <summary>
    ''' Set only by Main when the first argument is "/install"; it is Shared because Main sets it
    ''' before the form exists. When True, the current account starts unrestricted,
    ''' IsUnrestrictedUsers skips the file, and Closing saves pending changes without asking.
    ''' </summary>
    Shared PermitCurrentAccount As Boolean = False

    ''' <summary>
    ''' Holds the unscrambled key read in Load; SaveKey writes it back scrambled, Save rewrites it
    ''' with every save, and CheckLicense validates it.
    ''' </summary>
    Private license As String = String.Empty
    ''' <summary>
    ''' True when the current account is not listed as unrestricted; it disables editing in Load and
    ''' decides whether Closing prompts and relocks files.
    ''' </summary>
    Private isReadOnly As Boolean
    Private service As ServiceController
    ''' <summary>
    ''' {0} receives "has expired" or "is not valid" and {1} receives "a new " or nothing;
    ''' CheckLicense finds its two links by searching this text for "http", ".example" and "here",
    ''' so those fragments must stay in it.
    ''' </summary>
    Private infoBarText As String = "Your license for the application {0}. Please visit http://www.timeaccess-licensing.example to obtain {1}one or click here to enter one that you already have."

    Public Sub New()
        ' Points the working directory at the executable's folder, so the relative names in
        ' UnlockFiles and LockFiles and the Path.Combine calls resolve next to the program rather
        ' than wherever it was started from.
        System.Environment.CurrentDirectory = IO.Path.GetDirectoryName((New System.Uri(System.Reflection.Assembly.GetExecutingAssembly.CodeBase)).LocalPath)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Dim itemIndex As Int32
        Dim xmlTxtReader As Xml.XmlTextReader
        ' Maps a list index to 1 for each account that should stay unrestricted; indexes never set
        ' stay absent.
        Dim UserList As New Hashtable
        Dim CurrentUserName As String

        CurrentUserName = GetUserAccountName()
        Label2.Text = CurrentUserName

        'Step One: Display all current users on this machine.
        For Each U As Win32API.UserId In Win32API.Users
            ' Skips an account already in the list so a repeated entry is shown once.
            If checkedListBox1.Items.IndexOf(U) = -1 Then
                itemIndex = checkedListBox1.Items.Add(U)
                ' In install mode the account running setup is pre-marked unrestricted and Apply
                ' is enabled, so closing saves it and setup cannot lock its own account out.
                If PermitCurrentAccount AndAlso CurrentUserName = U.Name Then
                    UserList.Item(itemIndex) = 1
                    btnApply.Enabled = True
                End If
            End If
        Next

        'Step Two: Load list of unrestricted users, and the time range from existing settings.
        Try

            xmlTxtReader = New Xml.XmlTextReader(IO.Path.Combine(Environment.CurrentDirectory, "UserDetails.xml"))
            ' Clearing the resolver stops the reader from fetching any external DTD or entity the
            ' file refers to.
            xmlTxtReader.XmlResolver = Nothing

            While xmlTxtReader.Read()
                If xmlTxtReader.NodeType = Xml.XmlNodeType.Element Then
                    Select Case xmlTxtReader.LocalName
                        Case "UnrestrictedUser"
                            Dim TempSID As String = xmlTxtReader.ReadElementString
                            ' GetItemIndex returns -1 for a SID no longer present on this machine,
                            ' and such entries are dropped.
                            itemIndex = GetItemIndex(TempSID)
                            If itemIndex <> -1 Then UserList.Item(itemIndex) = 1
                        Case "Start"
                            ' The stored value is the short-time string Save writes, so only the
                            ' time of day matters; an unparsable value throws and ends reading
                            ' through the general handler below.
                            Me.dtpFrom1.Value = DateTime.Parse(ServiceConfigurationController.Helper.Unscramble(xmlTxtReader.ReadElementString))
                        Case "End"
                            Me.dtpTo1.Value = DateTime.Parse(ServiceConfigurationController.Helper.Unscramble(xmlTxtReader.ReadElementString))
                    End Select
                End If
            End While

        Catch ex As IO.FileNotFoundException
            ' With no settings file yet, every account stays unchecked.
            Exit Sub
        Catch ex As Exception
        Finally
            ' Runs on the Exit Sub path too, so the file handle is released even when the
            ' constructor leaves early.
            If xmlTxtReader IsNot Nothing Then xmlTxtReader.Close()
        End Try

        'Step Three: Check the restricted users, leave the unrestricted ones unchecked. This runs
        ' also when reading the settings failed partway, with the accounts read until then.
        For i As Int32 = 0 To checkedListBox1.Items.Count - 1
            ' Absent entries do not equal 1, so every account not read as unrestricted ends up
            ' checked; with three accounts and only index 1 listed, 0 and 2 are checked.
            ' SetItemChecked raises ItemCheck, whose handler enables Apply and may refuse to check
            ' the last unchecked account.
            checkedListBox1.SetItemChecked(i, IIf(UserList.Item(i) = 1, False, True))
        Next
    End Sub

    ''' <summary>
    ''' Resets the attributes to Normal so Save and SaveKey can replace or rewrite the hidden files;
    ''' missing files are skipped and any error is swallowed.
    ''' </summary>
    Public Shared Sub UnlockFiles()
        Try
            If IO.File.Exists("UserDetails.xml") Then IO.File.SetAttributes("UserDetails.xml", IO.FileAttributes.Normal)
            If IO.File.Exists("Autologoff.exe") Then IO.File.SetAttributes("Autologoff.exe", IO.FileAttributes.Normal)
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Replaces all attributes with Hidden alone, clearing any others; like UnlockFiles it uses
    ''' names relative to the working directory set in the constructor and ignores errors.
    ''' </summary>
    Public Shared Sub LockFiles()
        Try
            If IO.File.Exists("UserDetails.xml") Then IO.File.SetAttributes("UserDetails.xml", IO.FileAttributes.Hidden)
            If IO.File.Exists("Autologoff.exe") Then IO.File.SetAttributes("Autologoff.exe", IO.FileAttributes.Hidden)
        Catch
        End Try
    End Sub

#Region " Main Menu Functions "

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Close()
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Close()
    End Sub

    ''' <summary>
    ''' Save the configuration
    ''' </summary>
    Private Sub Save()
        UnlockFiles()

        Dim LoggedInUserSID As String
        Dim strFinalXmlFilePath As String ' Final location of settings file
        Dim strTemporaryXmlFilePath As String ' Temporary location for the settings file

        ' The document goes to a temporary file first, and the real file is replaced only after it
        ' has been closed, so an exception while writing leaves the previous settings in place.
        Try

            ' Set the path location of the settings file before deleting the existing one
            strTemporaryXmlFilePath = IO.Path.Combine(Environment.CurrentDirectory, "UserDetails_Temp.xml")

            ' Create a writer for the settings file and set the required values
            Dim xmlSettingsWriter As New Xml.XmlTextWriter(strTemporaryXmlFilePath, System.Text.Encoding.UTF8)
            ' One tab per nesting level.
            xmlSettingsWriter.Indentation = 1
            xmlSettingsWriter.IndentChar = Chr(9)
            xmlSettingsWriter.Formatting = Xml.Formatting.Indented


            'Start the document
            xmlSettingsWriter.WriteStartDocument()
            xmlSettingsWriter.WriteStartElement("Settings")

            xmlSettingsWriter.WriteStartElement("UnrestrictedUsers")
            ' The running account's SID, compared with each item to catch restricting oneself.
            LoggedInUserSID = ServiceConfigurationController.Win32API.FromName(GetUserAccountName)
            ' Checked means restricted and only unrestricted accounts are written; a checked item
            ' is skipped unless it is the current account and the user answers No. Example: A
            ' unchecked, B checked and the current account C checked with answer No give entries
            ' for A and C.
            For Each U As ServiceConfigurationController.Win32API.UserId In Me.checkedListBox1.Items
                If Me.checkedListBox1.CheckedItems.Contains(U) Then
                    If U.SID = LoggedInUserSID Then
                        If MessageBox.Show("You have selected the current account as a restricted one. Are you sure you want to do this?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes Then
                            Continue For
                        End If
                    Else
                        Continue For
                    End If
                End If
                xmlSettingsWriter.WriteElementString("UnrestrictedUser", U.SID)
            Next
            xmlSettingsWriter.WriteEndElement()

            ' Format "t" keeps only the culture's short time, which the constructor reads back
            ' with DateTime.Parse, so both sides rely on the current culture.
            xmlSettingsWriter.WriteElementString("Start", ServiceConfigurationController.Helper.Scramble(Me.dtpFrom1.Value.ToString("t")))
            xmlSettingsWriter.WriteElementString("End", ServiceConfigurationController.Helper.Scramble(Me.dtpTo1.Value.ToString("t")))
            ' The element name "Licence" must match what GetLicenseKey and SaveKey select.
            xmlSettingsWriter.WriteElementString("Licence", ServiceConfigurationController.Helper.Scramble(Me.license))

            xmlSettingsWriter.WriteElementString("Log", "file")

            'End the document
            xmlSettingsWriter.WriteEndElement()

            ' Closing flushes the file so the Move below sees complete content.
            xmlSettingsWriter.Close()

            strFinalXmlFilePath = IO.Path.Combine(Environment.CurrentDirectory, "UserDetails.xml")
            ' File.Move throws when the target exists, hence the delete first.
            If IO.File.Exists(strFinalXmlFilePath) Then IO.File.Delete(strFinalXmlFilePath)
            IO.File.Move(strTemporaryXmlFilePath, strFinalXmlFilePath)

        Catch ex As Exception
            ' Re-enabling Apply keeps the changes marked unsaved, so Closing asks again.
            MessageBox.Show("Exception while saving settings: " & ex.Message, "Saving", MessageBoxButtons.OK, MessageBoxIcon.Error)
            btnApply.Enabled = True
        End Try

        ' Runs after success or failure, hiding whichever files exist.
        LockFiles()
    End Sub

    ''' <summary>
    ''' Return the index in checkedListBox1 of the given SID, if it is contained
    ''' in it, or -1 if not.
    ''' </summary>
    ''' <param name="sid">The SID to lookup in checkedListBox1.</param>
    ''' <returns>The index in checkedListBox1 of sid, or -1 if sid is not in that control.</returns>
    Private Function GetItemIndex(ByVal sid As String) As Int32
        Dim I As Int32
        ' Linear scan; every item is a UserId added in the constructor, so the cast holds.
        For I = 0 To Me.checkedListBox1.Items.Count - 1
            Dim U As ServiceConfigurationController.Win32API.UserId = CType(Me.checkedListBox1.Items(I), ServiceConfigurationController.Win32API.UserId)
            If U.SID = sid Then
                Return I
            End If
        Next
        Return -1
    End Function

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        ' Routes Apply through the menu handler so both share the disable-then-Save sequence.
        mnuSave.PerformClick()
    End Sub

    ''' <summary>
    ''' ItemCheck fires before the state changes, so CheckedItems still excludes the item being
    ''' clicked.
    ''' </summary>
    Private Sub checkedListBox1_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles checkedListBox1.ItemCheck
        Me.btnApply.Enabled = True
        If e.CurrentValue = CheckState.Unchecked Then
            ' True when the item being checked is the only unchecked one left; with four accounts
            ' and three checked, checking the fourth is refused. Apply is enabled even then.
            If Me.checkedListBox1.CheckedItems.Count = Me.checkedListBox1.Items.Count - 1 Then
                e.NewValue = CheckState.Unchecked
                MessageBox.Show("You should leave at least one unrestricted user on this machine.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any change to the range marks the settings unsaved.
    ''' </summary>
    Private Sub dtpFrom1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFrom1.ValueChanged
        btnApply.Enabled = True
    End Sub

    Private Sub dtpTo1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpTo1.ValueChanged
        btnApply.Enabled = True
    End Sub

    Private Sub mnuSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSave.Click
        ' Disabled first, so that a failed Save can enable it again.
        btnApply.Enabled = False
        Save()
    End Sub

    ''' <summary>
    ''' Check events raised in the constructor enabled Apply, so outside install mode it starts
    ''' disabled and only real edits mark the form unsaved.
    ''' </summary>
    Private Sub FrmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' On entry controls..
        If Not PermitCurrentAccount Then btnApply.Enabled = False

        ' Must precede CheckLicense, which validates this value.
        license = GetLicenseKey()

        ' Determine whether the user accounts is restricted or not.. We'll need to know this to set the read-only
        ' options below and to determine how to behave.
        isReadOnly = Not IsUnrestrictedUsers()

        ' IsUnrestrictedUsers returns False when the file is missing or malformed, so the form
        ' then opens read-only.
        If isReadOnly Then
            Me.GroupBox1.Enabled = False
            Me.GroupBox2.Enabled = False
            Me.gpb1.Enabled = False
            Me.mnuLicense.Enabled = False
            Me.mnuSave.Enabled = False
            Me.mnuToggleService.Enabled = False
            Me.btnControlService.Enabled = False
            Me.btnApply.Enabled = False

            MessageBox.Show("Your user account is currently restricted and you cannot make changes to the configuration. Please contact your administrator.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        ' On launch functions..
        CheckWindowsServiceStatus()
        ' Runs after isReadOnly is set; read-only sessions get no license banner.
        CheckLicense()
    End Sub

    ''' <summary>
    ''' Read-only sessions neither prompt nor relock files.
    ''' </summary>
    Private Sub FrmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Not isReadOnly Then
            If btnApply.Enabled Then

                Dim dr As DialogResult = DialogResult.None
                ' In install mode changes are saved without a prompt.
                If PermitCurrentAccount Then
                    dr = DialogResult.Yes
                Else
                    dr = MessageBox.Show("You have changed the settings, do you want to save them?", "Exit", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                End If

                ' No closes without saving; Cancel keeps the form open.
                If dr = DialogResult.Cancel Then
                    ' Cancel closing of the form
                    e.Cancel = True
                ElseIf dr = DialogResult.Yes Then
                    ' Save the settings
                    Save()
                End If
            End If

            ' Runs even when closing was cancelled, hiding the files again after any Save above.
            LockFiles()
        End If
    End Sub

#End Region

#Region " Check License "

    ''' <summary>
    ''' Hides the banner first, so a now-valid key removes it on a later call.
    ''' </summary>
    Private Sub CheckLicense()
        Dim key As LicenseKey

        ' License status notification information..
        pnlInfo.Visible = False

        If Not isReadOnly Then
            key = LicenseKey.FromString(license)
            If Not key.IsValid OrElse key.HasExpired Then
                ' An expired key yields "has expired" and "a new one", an invalid one "is not
                ' valid" and "one"; HasExpired wins when both apply.
                lblLicInvalid.Text = String.Format(infoBarText, IIf(key.HasExpired, "has expired", "is not valid"), IIf(key.HasExpired, "a new ", ""))
                lblLicInvalid.Links.Clear()
                ' The web link spans from "http" to the end of ".example", whose eight characters
                ' account for the +8.
                lblLicInvalid.Links.Add(lblLicInvalid.Text.IndexOf("http"), lblLicInvalid.Text.IndexOf(".example") - lblLicInvalid.Text.IndexOf("http") + 8)
                ' The second link covers the four letters of "here"; lblLicInvalid_LinkClicked
                ' tells the links apart by this length.
                lblLicInvalid.Links.Add(lblLicInvalid.Text.IndexOf("here"), 4)
                pnlInfo.Visible = True
            End If
            key.Dispose()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' CreateSubKey opens the key writable and creates it if absent, so it needs write access to
    ''' HKEY_LOCAL_MACHINE; a missing "Config" value yields an empty string.
    ''' </summary>
    Private Shared Function ReadRegConfiguration() As String
        Dim regkey As RegistryKey
        Dim value As String

        regkey = Registry.LocalMachine.CreateSubKey("SYSTEM\CurrentControlSet\Services\AutoLogOff\")
        value = CStr(regkey.GetValue("Config", ""))
        regkey.Close()

        Return value
    End Function

    <STAThread()> _
    Public Shared Sub Main(ByVal args() As String)
        ' Non-administrators are turned away before any form or file is touched.
        If IsAdministrator() = False Then
            MessageBox.Show("You have not enough privilege to access this software." & vbCrLf & vbCrLf & "Please contact with administrator", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If args.Length > 0 Then
            ' Only an exact, case-sensitive "/install" as the first argument enables install mode.
            If args(0) = "/install" Then
                PermitCurrentAccount = True
            End If
        End If

        ' Visual styles are enabled only on Windows NT 5.1 or later.
        If System.Environment.OSVersion.Platform = PlatformID.Win32NT AndAlso _
           (System.Environment.OSVersion.Version.Major > 5 OrElse _
           (System.Environment.OSVersion.Version.Major = 5 AndAlso _
           System.Environment.OSVersion.Version.Minor >= 1)) Then
            Windows.Forms.Application.EnableVisualStyles()
        End If

        ' Launch the splash form and show it for a moment, then close it.
        Dim splash As New FrmSplash()
        splash.Show()
        ' The splash stays up for 900 ms on this thread; the main form's constructor then runs
        ' before the message loop starts.
        System.Threading.Thread.Sleep(900)
        splash.Close()

        Windows.Forms.Application.Run(New FrmMain())
    End Sub

    ''' <summary>
    ''' Determines whether the current user has administrative access.
    ''' </summary>
    ''' <remarks>http://www.codeproject.com/dotnet/autoelevation.asp?msg=756946</remarks>
    Public Shared Function IsAdministrator() As Boolean
        ' Without this policy Thread.CurrentPrincipal is not a WindowsPrincipal and the cast below
        ' would fail.
        AppDomain.CurrentDomain.SetPrincipalPolicy(PrincipalPolicy.WindowsPrincipal)
        Dim oCurPrincipal As WindowsPrincipal = CType(System.Threading.Thread.CurrentPrincipal, WindowsPrincipal)
        Return oCurPrincipal.IsInRole(WindowsBuiltInRole.Administrator)
    End Function

    ''' <summary>
    ''' Check whether the current user is an unrestricted user by looking in the UserDetails.xml file (via XML).
    ''' </summary>
    ''' <returns>True if the user has unrestricted access, false if not</returns>
    ''' <remarks>
    ''' This method returns true when the application is being installed, and false when the settings
    ''' could not be loaded.
    ''' </remarks>
    Private Shared Function IsUnrestrictedUsers() As Boolean
        ' Install mode skips the file entirely.
        If PermitCurrentAccount Then Return True

        Dim CurrentSID As String
        Dim filePath As String
        Dim Found As Boolean

        CurrentSID = ServiceConfigurationController.Win32API.FromName(GetUserAccountName)
        filePath = AppDomain.CurrentDomain.BaseDirectory & "UserDetails.xml"
        Found = False

        Try
            Dim doc As New Xml.XmlDocument
            doc.XmlResolver = Nothing
            doc.Load(filePath)
            ' These reads need Start and End to exist; if either is missing, InnerText on Nothing
            ' throws and the account is treated as restricted.
            Dim lowerlimit As String = doc.SelectSingleNode("/Settings/Start").InnerText
            Dim upperlimit As String = doc.SelectSingleNode("/Settings/End").InnerText


            If PermitCurrentAccount Then
                Return (True)
            End If

            ' Compares each stored SID with the current one; a missing UnrestrictedUsers element
            ' also throws.
            For Each Node As Xml.XmlNode In doc.SelectSingleNode("/Settings/UnrestrictedUsers").ChildNodes
                If Node.InnerText = CurrentSID Then
                    Found = True
                    Exit For
                End If
            Next

            Return Found
        Catch Ex As Exception
            ' After the message the function ends without a Return and yields False, making the
            ' session read-only.
            MessageBox.Show("Exception while loading settings: " & Ex.Message, "Loading", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Private Function GetLicenseKey() As String
        Dim filePath As String = AppDomain.CurrentDomain.BaseDirectory & "UserDetails.xml"

        Try
            Dim doc As New Xml.XmlDocument
            doc.XmlResolver = Nothing
            doc.Load(filePath)

            ' A missing file or Licence element falls through to the empty string below.
            Return Helper.Unscramble(doc.SelectSingleNode("/Settings/Licence").InnerText)
        Catch

        End Try
        Return String.Empty
    End Function

    Private Shared Function GetUserAccountName() As String
        Dim strUser As String
        Dim i As Int32
        AppDomain.CurrentDomain.SetPrincipalPolicy(PrincipalPolicy.WindowsPrincipal)
        Dim oCurPrincipal As WindowsPrincipal = CType(System.Threading.Thread.CurrentPrincipal, WindowsPrincipal)
        strUser = oCurPrincipal.Identity.Name
        i = strUser.IndexOf("\")
        ' Drops everything up to the first backslash, so "MACHINE\someone" becomes "someone"; a
        ' name without one is returned unchanged.
        If (i >= 0) Then strUser = strUser.Substring(i + 1, strUser.Length - (i + 1))
        Return strUser
    End Function

    ''' <summary>
    ''' Returns True when the current time lies between startTime and endTime, reading an end
    ''' earlier than the start as a range that crosses midnight.
    ''' </summary>
    Public Shared Function timeChecker(ByVal startTime As String, ByVal endTime As String) As Boolean
        Dim lowerLimit As DateTime = CDate(startTime)
        Dim upperLimit As DateTime = CDate(endTime)
        ' All three come from time-only strings, so they share one date and compare by time of
        ' day, the current time cut to the minute.
        Dim currentTime As DateTime = CDate(Now.ToShortTimeString)

        Dim beforeStart As Boolean = False, afterStart As Boolean = False
        Dim beforeEnd As Boolean = False, afterEnd As Boolean = False
        Dim startAfterEnd As Boolean = False

        ' A current time exactly equal to a limit sets neither flag for it; if no branch below
        ' then matches, the default False is returned.
        If DateTime.Compare(currentTime, lowerLimit) > 0 Then afterStart = True
        If DateTime.Compare(currentTime, lowerLimit) < 0 Then beforeStart = True

        If DateTime.Compare(currentTime, upperLimit) > 0 Then afterEnd = True
        If DateTime.Compare(currentTime, upperLimit) < 0 Then beforeEnd = True

        ' Marks a range that wraps past midnight.
        If DateTime.Compare(lowerLimit, upperLimit) > 0 Then startAfterEnd = True


        ' For 22:00 to 06:00: at 23:00 both "after" flags are set and True is returned; at 05:00
        ' both "before" flags are set, also True.
        If afterStart And afterEnd And startAfterEnd Then
            Return True
        ElseIf beforeStart And beforeEnd And startAfterEnd Then
            Return True
        ElseIf beforeStart And beforeEnd Then
            Return False
        ElseIf afterStart And afterEnd Then
            Return False
        ElseIf beforeStart And afterEnd Then
            Return False
        ElseIf afterStart And beforeEnd Then
            Return True
        End If

    End Function

#Region "Toolbar functions"

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        Dim frm As New frmAbout
        frm.ShowDialog()
    End Sub

    Private Sub mnuLicense_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLicense.Click
        ' The dialog opens read-only for restricted accounts.
        Dim SubFrm As New FrmLicense
        SubFrm.Key = license
        SubFrm.IsKeyReadOnly = isReadOnly
        ' And evaluates both sides, so the dialog is always shown; only OK from an editable
        ' session goes on.
        If SubFrm.ShowDialog() = DialogResult.OK And Not isReadOnly Then
            ' If the user pressed a button other than OK, or if the current user cannot make changes, then don't bother.
            If license <> SubFrm.Key Then
                ' Writes the file first, then updates memory and refreshes the banner.
                SaveKey(SubFrm.Key)
                license = SubFrm.Key
                CheckLicense()
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Edits the existing file in place instead of rewriting it like Save, so other settings are
    ''' kept; a missing file or Licence element ends in the error message.
    ''' </summary>
    Private Sub SaveKey(ByVal strKey As String)
        Dim filePath As String = AppDomain.CurrentDomain.BaseDirectory & "UserDetails.xml"
        Dim isSaved As Boolean = False
        UnlockFiles()

        Try

            Dim node As Xml.XmlNode
            Dim doc As New Xml.XmlDocument
            doc.XmlResolver = Nothing
            doc.Load(filePath)

            node = doc.SelectSingleNode("/Settings/Licence")
            node.InnerText = ServiceConfigurationController.Helper.Scramble(strKey)

            doc.Save(filePath)
        Catch ex As Exception
            MessageBox.Show("Exception while saving settings: " & ex.Message, "Saving", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        LockFiles()
    End Sub

    ''' <summary>
    ''' Toggles the start/stop of the windows service.
    ''' </summary>
    Private Sub mnuToggleService_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuToggleService.Click
        ' Shares the start/stop logic with the button.
        btnControlService.PerformClick()
    End Sub

#Region "Windows Service Functions"

    Private Sub StartWindowsService()
        Dim sController As ServiceController
        Try
            ' Searches all services by name; if none matches, nothing happens and the status is
            ' left as it was.
            For Each sController In ServiceController.GetServices
                If sController.ServiceName = "AutoLogOff" Then

                    Dim regkey As RegistryKey
                    regkey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\AutoLogOff\", True)
                    If Not regkey Is Nothing Then
                        regkey.SetValue("Type", 256 + 16) ' SERVICE_WIN32_OWN_PROCESS + SERVICE_INTERACTIVE_PROCESS
                        regkey.Close()
                    End If

                    sController.Start()

                    btnControlService.Enabled = False
                    mnuToggleService.Enabled = False

                    ' Blocks the UI thread with no timeout until the service reports Running.
                    sController.WaitForStatus(ServiceProcess.ServiceControllerStatus.Running)
                    UpdateStatus("Running")

                    btnControlService.Enabled = True
                    ' The menu entry stays disabled for read-only sessions.
                    mnuToggleService.Enabled = Not isReadOnly
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("Start ClockLock windows service failure!" & vbCrLf & ex.Message, "Start service error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' This text matches no case in UpdateStatus and gets the unknown icon.
            UpdateStatus("Could not be started!")
        End Try
    End Sub

    Private Sub StopWindowsService()
        Dim sController As ServiceController
        Try
            For Each sController In ServiceController.GetServices
                If sController.ServiceName = "AutoLogOff" Then

                    sController.Stop()

                    btnControlService.Enabled = False
                    mnuToggleService.Enabled = False

                    ' Like the start path, blocks until Stopped.
                    sController.WaitForStatus(ServiceProcess.ServiceControllerStatus.Stopped)

                    btnControlService.Enabled = True
                    mnuToggleService.Enabled = Not isReadOnly

                    UpdateStatus("Stopped")
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("Start ClockLock windows service failure!" & vbCrLf & ex.Message, "Start service error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            UpdateStatus("Could not be stopped!")
        End Try
    End Sub

    Private Sub CheckWindowsServiceStatus()
        ' Both controls start disabled and are enabled only for a settled Running, Stopped or
        ' Paused state; pending states land in Case Else.
        btnControlService.Enabled = False
        mnuToggleService.Enabled = False

        Select Case GetStatus()
            Case ServiceControllerStatus.Running
                btnControlService.Enabled = True
                mnuToggleService.Enabled = Not isReadOnly
                UpdateStatus("Running")
            Case ServiceControllerStatus.Stopped, ServiceControllerStatus.Paused
                btnControlService.Enabled = True
                mnuToggleService.Enabled = Not isReadOnly
                UpdateStatus("Stopped")
            ' GetStatus returns 0 for a missing service; no ServiceControllerStatus member has
            ' that value, so it cannot clash with a real state, and the controls stay disabled.
            Case 0
                UpdateStatus("Not Installed")
            Case Else
                btnControlService.Enabled = False
                mnuToggleService.Enabled = False
                UpdateStatus("Unknown")
        End Select
    End Sub

    Private Function GetStatus() As ServiceControllerStatus
        Dim aService As ServiceController
        For Each aService In ServiceController.GetServices
            If aService.ServiceName = "AutoLogOff" Then
                Return aService.Status
            End If
        Next

        Return 0 '  Not installed
    End Function

    ''' <summary>
    ''' The status string selects the icons and must match the cases below exactly; any other text
    ''' is still shown in lblStatus with the unknown icon.
    ''' </summary>
    Private Sub UpdateStatus(ByVal status As String)
        If Not PictureBox3.Image Is Nothing Then
            ' Disposes the previous images before replacing them, since each call loads fresh
            ' ones.
            PictureBox3.Image.Dispose()
            PictureBox3.Image = Nothing
        End If
        If Not btnControlService.Image Is Nothing Then
            btnControlService.Image.Dispose()
            btnControlService.Image = Nothing
        End If

        ' Reset to the start wording; only Running switches it to stop.
        Me.mnuToggleService.Text = "Start ClockLock Service"

        Select Case status
            Case "Stopped"
                PictureBox3.Image = GetImage("Icn_SrvStopped.png")
                btnControlService.Image = GetImage("Icn_SrvStart.png")
            Case "Running"
                PictureBox3.Image = GetImage("Icn_SrvStarted.png")
                btnControlService.Image = GetImage("Icn_SrvStop.png")
                Me.mnuToggleService.Text = "Stop ClockLock Service"
            Case "Unknown", "Not Installed"
                PictureBox3.Image = GetImage("Icn_SrvUnknown.png")
                btnControlService.Image = GetImage("Icn_SrvStart.png")
            Case Else
                PictureBox3.Image = GetImage("Icn_SrvUnknown.png")
                btnControlService.Image = GetImage("Icn_SrvStart.png")
        End Select

        lblStatus.Text = status
    End Sub

    Private Function GetImage(ByVal str As String) As Drawing.Image
        Dim tempStream As IO.Stream
        ' The Type overload prefixes str with FrmMain's namespace, so the PNGs must be embedded
        ' under that namespace.
        tempStream = GetType(FrmMain).Assembly.GetManifestResourceStream(GetType(FrmMain), str)

        If Not tempStream Is Nothing Then
            ' The stream stays open because Image.FromStream needs it for the image's lifetime.
            Return Drawing.Image.FromStream(tempStream)
        End If
        Return Nothing
    End Function

    Private Sub lblLicInvalid_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblLicInvalid.LinkClicked
        ' Length 4 identifies the "here" link added in CheckLicense; anything else is the web
        ' address.
        If e.Link.Length = 4 Then
            ' Show the license subform..
            mnuLicense_Click(sender, e)
        Else
            ' Open the link in the browser.. surrounded by try-catch, just in case the parsing throws an exception..
            Try
                ' The link text goes to the shell, which opens it with the default handler.
                System.Diagnostics.Process.Start(lblLicInvalid.Text.Substring(e.Link.Start, e.Link.Length))
            Catch
                MessageBox.Show("Could not open the selected link!", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End If
    End Sub

    Private Sub btnControlService_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnControlService.Click
        ' Anything but Running, including Paused or not installed, leads to a start attempt.
        If GetStatus() = ServiceControllerStatus.Running Then
            StopWindowsService()
        Else
            Dim controller As New ServiceConfigurationController.ServiceConfiguration
            ' ReConfiguration runs before every start attempt.
            controller.ReConfiguration()
            StartWindowsService()
        End If
    End Sub

#End Region

End Class
