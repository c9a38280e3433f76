' Shows the status of the current license key in a dialog and lets the user enter and store a new
' key. On load, LoadKey decodes the Key property value with LicenseKey.FromString and fills the
' labels and progress bar. An invalid or expired key opens the entry panel at once. btnSave_Click
' checks the typed key with CheckKey, writes it scrambled into UserDetails.xml in the application
' folder, then reloads it through LoadKey. The keyChanged flag ties saving to closing: btnContinue
' returns OK only after a save that passed the check, and Cancel otherwise.
#Region "Imports"

Imports System.IO
Imports System.Xml

#End Region

Public Class FrmLicense

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#Region "Variables"

    ''' <summary>
    ''' Holds the key being shown. The caller sets it before the form loads, and LoadKey replaces it
    ''' only with a key that is valid and not expired.
    ''' </summary>
    Private strKey As String
    ''' <summary>
    ''' Becomes True only at the end of a save that passed validation. It decides the dialog result
    ''' that btnContinue returns.
    ''' </summary>
    Private keyChanged As Boolean = False
    Private isReadOnly As Boolean

#End Region

#Region "Properties"


    Public Property Key() As String
        Get
            Return strKey
        End Get
        Set(ByVal Value As String)
            strKey = Value
        End Set
    End Property


    Public Property IsKeyReadOnly() As Boolean
        Get
            Return isReadOnly
        End Get
        Set(ByVal Value As Boolean)
            isReadOnly = Value
        End Set
    End Property


#End Region

#Region "Methods"

    ''' <summary>
    ''' Load reads strKey, so Key and IsKeyReadOnly must be set before the form is shown.
    ''' </summary>
    Private Sub FrmLicense_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadKey(strKey)

        If IsKeyReadOnly Then btnChangeKey.Enabled = False
    End Sub

    Private Sub btnChangeKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChangeKey.Click
        txtNewKey.Text = ""

        ' The extra 12 pixels match the amount btnCancelChange_Click takes away, so hiding the
        ' panel brings the form back to its earlier height.
        If Not grpCheck.Visible Then
            grpCheck.Visible = True
            Me.ClientSize = New Size(Me.ClientSize.Width, Me.ClientSize.Height + grpCheck.Height + 12)
        End If

        txtNewKey.Focus()

        ' While the panel is open, Enter submits the typed key. btnCancelChange_Click hands Enter
        ' back to btnContinue.
        Me.AcceptButton = btnSave
    End Sub

    Private Sub btnCancelChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelChange.Click
        grpCheck.Visible = False
        Me.ClientSize = New Size(Me.ClientSize.Width, Me.ClientSize.Height - (grpCheck.Height + 12))

        btnContinue.Focus()

        Me.AcceptButton = btnContinue
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' Cleared first so that a rejected attempt leaves the dialog returning Cancel unless a
        ' later save succeeds.
        keyChanged = False

        If txtNewKey.Text.Trim.Length <= 0 Then
            MessageBox.Show("The license key is not valid!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            If Not CheckKey(txtNewKey.Text.Trim) Then
                MessageBox.Show("The license key is not valid!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                FrmMain.UnlockFiles()
                'save the license in the settings file
                Dim strFile As String = AppDomain.CurrentDomain.BaseDirectory + "UserDetails.xml"

                ' Create a new instance of XmlDocument 
                Dim document As XmlDocument = New XmlDocument()

                Dim keyLicense As LicenseKey

                ' A missing file gets an empty Settings root, so the /Settings lookup below finds
                ' a parent to append the new element to.
                If Not File.Exists(strFile) Then
                    Dim objFile As StreamWriter

                    'Create the file with the default settings 
                    objFile = New StreamWriter(strFile)
                    objFile.Write("<Settings />")
                    objFile.Close()
                End If

                Try
                    ' Load the XML 
                    document.Load(strFile)

                    Dim SettingsNode As XmlNode = document.SelectSingleNode("/Settings/Licence")

                    ' If the file is not in the correct format, so our node doesn't exist then build it instead
                    If SettingsNode Is Nothing Then
                        Dim Parent As XmlNode = document.SelectSingleNode("/Settings")
                        SettingsNode = document.CreateElement("Licence")
                        Parent.AppendChild(SettingsNode)
                    End If

                    ' Set node the value 
                    SettingsNode.InnerText = ServiceConfigurationController.Helper.Scramble(txtNewKey.Text.Trim)

                    ' Save the XML 
                    document.Save(strFile)

                    'set the key
                    LoadKey(txtNewKey.Text.Trim)
                    txtNewKey.Text = ""

                    ' Reuses the cancel handler to hide the entry panel and shrink the form back.
                    btnCancelChange_Click(sender, e)

                    btnContinue.Enabled = True
                    btnContinue.Focus()

                Catch ex As Exception
                    MessageBox.Show("Exception while loading settings: " & ex.Message, "Loading", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
                ' Runs whether or not the save above threw, pairing with the UnlockFiles call
                ' before it.
                FrmMain.LockFiles()

                'check the key
                keyLicense = ClockLock.LicenseKey.FromString(strKey)
                Dim remains As TimeSpan = keyLicense.Expires.Subtract(DateTime.Now)

                ' For example, a key that expires 365 days from now gives Days = 365 and shows the
                ' thank-you message, while one with 60 days left shows nothing.
                If remains.Days > 100 Then
                    MessageBox.Show("Thank you for purchasing our product!", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

                keyLicense.Dispose()

                keyChanged = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks a key without storing it. It writes the result to lblInfo and returns True only for a
    ''' key that is valid and not expired. strKey is left unchanged.
    ''' </summary>
    Private Function CheckKey(ByVal strKey As String) As Boolean
        Dim keyLicense As LicenseKey = ClockLock.LicenseKey.FromString(strKey)

        If Not keyLicense.IsValid Then
            lblInfo.Text = "Invalid key"
            CheckKey = False
        Else
            If keyLicense.HasExpired Then
                lblInfo.Text = "License key has expired"
                CheckKey = False
            Else
                Dim remains As TimeSpan = keyLicense.Expires.Subtract(DateTime.Now)
                Dim days As Integer = remains.Days

                lblInfo.Text = String.Format("{0:N0} days left", days)
                CheckKey = True
            End If
        End If

        keyLicense.Dispose()
    End Function

    ''' <summary>
    ''' The progress bar counts toward expiry over a 30-day window. With 12 days left it shows 30 -
    ''' 12 = 18. With 45 days left the result is -15, which is clamped to 0. An expired key shows 30
    ''' and an invalid one shows 0.
    ''' </summary>
    Private Sub LoadKey(ByVal strKey As String)
        lblInfo.Text = String.Empty

        Dim keyLicense As LicenseKey = ClockLock.LicenseKey.FromString(strKey)

        If Not keyLicense.IsValid Then
            lblKeyInfo.Text = "{Invalid}"
            pbLicense.Value = 0
            ' Invalid and expired keys open the entry panel straight away so the user can type a
            ' new one.
            btnChangeKey_Click(Me, Nothing)
        Else
            If keyLicense.HasExpired Then
                lblKeyInfo.Text = "License key has expired"
                pbLicense.Value = 30
                btnChangeKey_Click(Me, Nothing)
            Else
                Dim days As Integer
                Dim remains As TimeSpan = keyLicense.Expires.Subtract(DateTime.Now)
                days = remains.Days

                lblKeyInfo.Text = String.Format("{0:N0} days left", days)
                If 30 - days < 0 Then
                    pbLicense.Value = 0
                Else
                    pbLicense.Value = 30 - days
                End If

                Me.strKey = strKey
            End If

            ' Also reached for expired keys, so their expiry date is still shown.
            lblExpirationDate.Text = keyLicense.Expires.ToString("yyyy-MM-dd")
        End If

        keyLicense.Dispose()
    End Sub

    ''' <summary>
    ''' OK tells the caller that a new key was saved. Cancel means the earlier key still stands.
    ''' </summary>
    Private Sub btnContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContinue.Click
        If keyChanged Then
            Me.DialogResult = DialogResult.OK
        Else
            Me.DialogResult = DialogResult.Cancel
        End If
    End Sub

    Private Sub btnCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not CheckKey(txtNewKey.Text.Trim) Then
            Return
        End If
    End Sub  'btnCheck_Click

#End Region

End Class
