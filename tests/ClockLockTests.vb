Imports System.Reflection
Imports ClockLock
Imports ServiceConfigurationController

''' <summary>
''' Drives FrmMain, FrmLicense and frmAbout through their controls as a user would, while Dialogs
''' answers every message box and window they open and collects its text. Settings go through
''' UserDetails.xml in the program folder, the same name and folder the service and
''' ServiceConfiguration use, and UnrestrictedSids reads back what a save wrote. Each test starts
''' with no settings file and no SCM_SERVICES, and forms left open are disposed afterwards, so no
''' test sees another's windows or files.
''' </summary>
Public Class ClockLockTests
    Implements IDisposable

    Friend Shared ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory
    Friend Shared ReadOnly SettingsFile As String = IO.Path.Combine(Folder, "UserDetails.xml")
    Friend Shared ReadOnly CurrentAccount As String = Environment.UserName
    ''' <summary>
    ''' A second local account the form is expected to list; tests restrict it while the current
    ''' account stays unrestricted.
    ''' </summary>
    Friend Const OtherAccount As String = "daemon"

    Public Sub New()
        ' With SCM_SERVICES cleared, GetServices finds no service until a test sets the variable
        ' again.
        IO.File.Delete(SettingsFile)
        Environment.SetEnvironmentVariable("SCM_SERVICES", Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The list is copied first because disposing a form removes it from Application.OpenForms
        ' during the loop.
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
            form.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Saves settings through FrmMain's menu with the named accounts restricted, answering Yes
    ''' when it asks about the current account.
    ''' </summary>
    Friend Shared Sub SaveSettings(ByVal ParamArray restricted() As String)
        Using form As New FrmMain
            ' Unchecking comes first, so the last unrestricted account is never in the way.
            For Each restrict As Boolean In {False, True}
                For i As Integer = 0 To form.checkedListBox1.Items.Count - 1
                    ' An item changes only in the pass whose state it should end in; with no names
                    ' given, every account ends unchecked, that is unrestricted.
                    If restricted.Contains(form.checkedListBox1.Items(i).ToString()) = restrict Then form.checkedListBox1.SetItemChecked(i, restrict)
                Next
            Next
            ' Yes answers the question saving asks when the current account is among those
            ' restricted; otherwise the answer goes unused.
            Dialogs.Answer(Sub() form.mnuSave.PerformClick(), DialogResult.Yes)
        End Using
    End Sub

    Private Shared Function ShownMain() As FrmMain
        Dim form As New FrmMain
        ' Any modal box opened while loading is answered Cancel and any other new window is
        ' closed, so the call returns.
        Dialogs.Answer(Sub() form.Show())
        Return form
    End Function

    Private Shared Function IndexOf(ByVal form As FrmMain, ByVal account As String) As Integer
        ' Items are matched by ToString, which is the account name; the result is -1 when the
        ' account is not listed.
        Return form.checkedListBox1.Items.Cast(Of Object)().Select(Function(item) item.ToString()).ToList().IndexOf(account)
    End Function

    Friend Shared Function UnrestrictedSids() As List(Of String)
        Dim doc As New Xml.XmlDocument
        doc.Load(SettingsFile)
        ' Unrestricted accounts are saved as SIDs, so callers compare against Win32API.FromName.
        Return doc.SelectNodes("/Settings/UnrestrictedUsers/UnrestrictedUser").Cast(Of Xml.XmlNode)().Select(Function(node) node.InnerText).ToList()
    End Function

    <Fact>
    Public Sub InstallStartShowsTheMainWindowAndSavesTheCurrentAccountOnClose()
        Try
            ' The splash is gone before the main window opens; closing it asks nothing.
            Assert.Equal({"ClockLock Settings"}, Dialogs.Answer(Sub() FrmMain.Main({"/install"})))
            ' Closing the window after the install run saved the settings with the current account
            ' unrestricted.
            Assert.Contains(Win32API.FromName(CurrentAccount), UnrestrictedSids())
        Finally
            ' A shared field outlives the form, so it is set back to False whatever happened,
            ' keeping this run's value out of later tests.
            GetType(FrmMain).GetField("PermitCurrentAccount", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, False)
        End Try
    End Sub

    <Fact>
    Public Sub SavedAccountsAndTimesLoadBack()
        SaveSettings()
        Using form As FrmMain = ShownMain()
            form.checkedListBox1.SetItemChecked(IndexOf(form, OtherAccount), True)
            ' Only the time of day is kept; the date is arbitrary, as the HH:mm checks below show.
            form.dtpFrom1.Value = New Date(2020, 1, 1, 7, 15, 0)
            form.dtpTo1.Value = New Date(2020, 1, 1, 21, 45, 0)
            form.btnApply.PerformClick()
            ' After a successful Apply nothing is left to save, so Apply is disabled.
            Assert.False(form.btnApply.Enabled)
        End Using

        Using form As New FrmMain
            ' A fresh form loads everything from the file: Label2 shows the current account, and
            ' the restricted flags and both times come back.
            Assert.Equal(CurrentAccount, form.Label2.Text)
            Assert.True(form.checkedListBox1.GetItemChecked(IndexOf(form, OtherAccount)))
            Assert.False(form.checkedListBox1.GetItemChecked(IndexOf(form, CurrentAccount)))
            Assert.Equal("07:15", form.dtpFrom1.Value.ToString("HH:mm"))
            Assert.Equal("21:45", form.dtpTo1.Value.ToString("HH:mm"))
        End Using

        ' A Start that does not parse still leaves the restricted accounts checked.
        Dim settings As New Xml.XmlDocument
        settings.Load(SettingsFile)
        ' Scramble gives Start a valid encoding whose text is no time, so only parsing the time
        ' fails.
        settings.SelectSingleNode("/Settings/Start").InnerText = Helper.Scramble("no time")
        settings.Save(SettingsFile)
        Using form As New FrmMain
            Assert.True(form.checkedListBox1.GetItemChecked(IndexOf(form, OtherAccount)))
            Assert.False(form.checkedListBox1.GetItemChecked(IndexOf(form, CurrentAccount)))
        End Using
    End Sub

    <Fact>
    Public Sub AFailedSaveSaysSoAndKeepsSaveEnabled()
        SaveSettings()
        Dim settings As String = IO.File.ReadAllText(SettingsFile)
        ' A folder in the temporary file's place makes writing it fail.
        Dim blocker As String = IO.Path.Combine(Folder, "UserDetails_Temp.xml")
        IO.Directory.CreateDirectory(blocker)
        Try
            Using form As New FrmMain
                form.checkedListBox1.SetItemChecked(IndexOf(form, OtherAccount), True)
                ' The failure shows a single message box with the exception text, answered OK, and
                ' Apply stays enabled because the change is still unsaved.
                Assert.StartsWith("Exception while saving settings: ", Assert.Single(Dialogs.Answer(Sub() form.mnuSave.PerformClick(), DialogResult.OK)))
                Assert.True(form.btnApply.Enabled)
            End Using
        Finally
            IO.Directory.Delete(blocker)
        End Try
        ' The file holds exactly the text the earlier save wrote, so a failed save leaves the old
        ' settings in force.
        Assert.Equal(settings, IO.File.ReadAllText(SettingsFile))
    End Sub

    <Fact>
    Public Sub TheLastUnrestrictedAccountCannotBeChecked()
        Using form As New FrmMain
            Dim accounts As CheckedListBox = form.checkedListBox1
            ' Every account but the last is checked; checking alone asks nothing, since the
            ' current-account question comes only on save.
            For i As Integer = 0 To accounts.Items.Count - 2
                accounts.SetItemChecked(i, True)
            Next
            ' Checking the last one would leave no unrestricted account, so the form refuses with
            ' a message box and the item stays unchecked.
            Assert.Equal({"You should leave at least one unrestricted user on this machine."}, Dialogs.Answer(Sub() accounts.SetItemChecked(accounts.Items.Count - 1, True), DialogResult.OK))
            Assert.False(accounts.GetItemChecked(accounts.Items.Count - 1))
        End Using
    End Sub

    <Fact>
    Public Sub SavingAsksBeforeRestrictingTheCurrentAccount()
        Dim currentSid As String = Win32API.FromName(CurrentAccount)
        Using form As New FrmMain
            form.checkedListBox1.SetItemChecked(IndexOf(form, CurrentAccount), True)
            ' No keeps the current account's SID among the unrestricted in the file; Yes then
            ' saves it as restricted.
            Assert.Equal({"You have selected the current account as a restricted one. Are you sure you want to do this?"}, Dialogs.Answer(Sub() form.mnuSave.PerformClick(), DialogResult.No))
            Assert.Contains(currentSid, UnrestrictedSids())
            Dialogs.Answer(Sub() form.mnuSave.PerformClick(), DialogResult.Yes)
            Assert.DoesNotContain(currentSid, UnrestrictedSids())
        End Using
    End Sub

    <Fact>
    Public Sub ClosingWithUnsavedChangesAsks()
        Dim otherSid As String = Win32API.FromName(OtherAccount)
        SaveSettings()
        Dim form As FrmMain = ShownMain()
        form.checkedListBox1.SetItemChecked(IndexOf(form, OtherAccount), True)
        ' Cancel keeps the form open, No closes it without saving, and below, Yes saves before
        ' closing.
        Assert.Equal({"You have changed the settings, do you want to save them?"}, Dialogs.Answer(Sub() form.Close(), DialogResult.Cancel))
        Assert.False(form.IsDisposed)
        Dialogs.Answer(Sub() form.Close(), DialogResult.No)
        Assert.True(form.IsDisposed)
        Assert.Contains(otherSid, UnrestrictedSids())

        form = ShownMain()
        form.checkedListBox1.SetItemChecked(IndexOf(form, OtherAccount), True)
        Dialogs.Answer(Sub() form.Close(), DialogResult.Yes)
        Assert.DoesNotContain(otherSid, UnrestrictedSids())
    End Sub

    <Fact>
    Public Sub ARestrictedAccountGetsReadOnlyMode()
        SaveSettings(CurrentAccount)
        Dim form As New FrmMain
        Assert.Equal({"Your user account is currently restricted and you cannot make changes to the configuration. Please contact your administrator."}, Dialogs.Answer(Sub() form.Show(), DialogResult.OK))
        ' Each control is late-bound through Object, so one loop covers group boxes, menu items
        ' and a button alike; all must be disabled.
        For Each control As Object In New Object() {form.GroupBox1, form.GroupBox2, form.gpb1, form.mnuLicense, form.mnuSave, form.mnuToggleService, form.btnApply}
            Assert.False(CBool(control.Enabled))
        Next
        Assert.False(form.pnlInfo.Visible)
    End Sub

    <Fact>
    Public Sub AnEmptyLicenceShowsTheBannerWhoseHereLinkOpensTheLicenceDialog()
        SaveSettings()
        Dim form As FrmMain = ShownMain()
        Dim banner As LinkLabel = form.lblLicInvalid
        Assert.True(form.pnlInfo.Visible)
        Assert.Contains("is not valid", banner.Text)
        ' Link 0 covers the licensing site's address and link 1 the word here.
        Assert.Equal("http://www.timeaccess-licensing.example", banner.Text.Substring(banner.Links(0).Start, banner.Links(0).Length))
        Assert.Equal("here", banner.Text.Substring(banner.Links(1).Start, banner.Links(1).Length))
        ' OnLinkClicked is protected, so it is invoked by reflection with link 1 to act as a click
        ' on here, which opens the form captioned License.
        Dim onLinkClicked As MethodInfo = GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance)
        Assert.Equal({"License"}, Dialogs.Answer(Sub() onLinkClicked.Invoke(banner, {New LinkLabelLinkClickedEventArgs(banner.Links(1))})))
    End Sub

    <Fact>
    Public Sub TheLicenceDialogRefusesAnEmptyOrInvalidKey()
        SaveSettings()
        Dim settings As String = IO.File.ReadAllText(SettingsFile)
        Using dialog As New FrmLicense With {.Key = ""}
            dialog.Show()
            Assert.Equal("{Invalid}", dialog.lblKeyInfo.Text)
            Assert.True(dialog.grpCheck.Visible)
            ' Blank text and a well-formed but invalid key both get the same refusal, answered OK.
            For Each entered As String In {"   ", "BCDFG-HJKMP-QRTVW-XY234-6789B"}
                dialog.txtNewKey.Text = entered
                Assert.Equal({"The license key is not valid!"}, Dialogs.Answer(Sub() dialog.btnSave.PerformClick(), DialogResult.OK))
            Next
            Assert.Equal("Invalid key", dialog.lblInfo.Text)
        End Using
        ' Refused keys are never written, so the settings file is unchanged.
        Assert.Equal(settings, IO.File.ReadAllText(SettingsFile))
    End Sub

    <Fact>
    Public Sub AboutNamesTheProgramAndCloses()
        Using form As New FrmMain, about As New frmAbout
            ' The About window opens under Dialogs, which answers it Cancel and records its
            ' caption.
            Assert.Equal({"About"}, Dialogs.Answer(Sub() form.mnuAbout.PerformClick()))
            Assert.StartsWith("ClockLock, version ", about.lblProduct.Text)
            Assert.Equal(DialogResult.OK, about.btnOk.DialogResult)
        End Using
    End Sub

    <Fact>
    Public Sub TheServiceButtonAndMenuStartAndStopAutoLogOff()
        SaveSettings()
        ' With SCM_SERVICES cleared no service is known, so the status reads Not Installed.
        Assert.Equal("Not Installed", ShownMain().lblStatus.Text)

        Environment.SetEnvironmentVariable("SCM_SERVICES", IO.Path.Combine(Folder, "AutoLogOff.exe"))
        Dim form As FrmMain = ShownMain()
        Assert.Equal("Stopped", form.lblStatus.Text)
        ' Starting and stopping open no dialogs; the status label and the menu text follow each
        ' change.
        Assert.Empty(Dialogs.Answer(Sub() form.btnControlService.PerformClick()))
        Assert.Equal("Running", form.lblStatus.Text)
        Assert.Equal("Stop ClockLock Service", form.mnuToggleService.Text)
        Assert.Empty(Dialogs.Answer(Sub() form.mnuToggleService.PerformClick()))
        Assert.Equal("Stopped", form.lblStatus.Text)
    End Sub

    <Fact>
    Public Sub TheWindowRuleHoldsOnlyInsideTheWindow()
        Dim at As Func(Of Integer, String) = Function(hours) Now.AddHours(hours).ToShortTimeString()
        ' at(h) is the short time h hours from now; at 10:00, at(-1) to at(1) is 09:00 to 11:00,
        ' which holds 10:00.
        Assert.True(FrmMain.timeChecker(at(-1), at(1)))
        Assert.False(FrmMain.timeChecker(at(1), at(2)))
        Assert.False(FrmMain.timeChecker(at(-2), at(-1)))
        ' A window that wraps past midnight: start after end.
        Assert.True(FrmMain.timeChecker(at(-1), at(-2)))
        ' From 11:00 to 09:00 wraps through midnight and so leaves out 10:00.
        Assert.False(FrmMain.timeChecker(at(1), at(-1)))
    End Sub

End Class
