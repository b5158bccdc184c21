Option Infer Off
Option Explicit On

Imports System.IO
Imports System.Net

Public Class frmLogin
    ''' <summary>
    ''' When xAuto is True, signs in at once with the credentials already held in SharedParams and
    ''' fills the app list without user input. When False, only the designer setup runs.
    ''' </summary>
    Sub New(xAuto As Boolean)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        If xAuto Then
            ' Only the exact server reply "1" counts as success. Login returns "" after a
            ' WebException, so a network failure also ends in the credentials message.
            If Login(SharedParams.username, SharedParams.password) = "1" Then
                SharedParams.appData = GetApps(SharedParams.username)

                SharedParams.lstxApps = New List(Of SharedParams.xApp)

                ' Records are separated by '|' and fields by '*'. Pieces without ':' are skipped,
                ' so the empty piece after a trailing '|' is ignored. A kept record needs at least
                ' six fields, or indexing lstxApp(5) throws.
                Dim lstApps() As String = SharedParams.appData.Split("|"c)
                ' The combo box is cleared and refilled in the same loop as lstxApps, so item i in
                ' txtApp stays the product of lstxApps(i).
                Form1.txtApp.Items.Clear()
                For Each lstApp As String In lstApps
                    If lstApp.Contains(":") Then
                        Dim xSingle As SharedParams.xApp
                        Dim lstxApp() As String = lstApp.Split("*"c)

                        xSingle.xid = lstxApp(0)
                        xSingle.xvendor = lstxApp(1)
                        xSingle.xproduct = lstxApp(2)
                        xSingle.xcode = lstxApp(3)
                        xSingle.xcreatedat = lstxApp(4)
                        xSingle.xdisabled = lstxApp(5)

                        SharedParams.lstxApps.Add(xSingle)

                        Form1.txtApp.Items.Add(xSingle.xproduct)
                    End If
                Next
                Me.Close()
            Else
                MsgBox("Wrong credentials.")
            End If
        End If
    End Sub
    Private Sub btnPassVis_Click(sender As Object, e As EventArgs) Handles btnPassVis.Click
        ' Toggles masking: the bullet hides typed characters, and clearing PasswordChar shows
        ' them. The button image is swapped to match the new state.
        If txtPassw.PasswordChar = "•" Then
            txtPassw.PasswordChar = ""
            btnPassVis.Image = My.Resources.hide
        Else
            txtPassw.PasswordChar = "•"
            btnPassVis.Image = My.Resources.show
        End If
    End Sub

    ''' <summary>
    ''' Restores the saved user name and decrypts the remembered password with DPAPI for the current
    ''' Windows user. Bad Base64 or a failed decrypt leaves the field empty instead of raising.
    ''' </summary>
    Private Sub frmLogin_Load(sender As Object, e As EventArgs) Handles Me.Load
        txtUser.Text = My.Settings.usrname
        Try
            txtPassw.Text = If(My.Settings.passw.Length > 0, System.Text.Encoding.UTF8.GetString(System.Security.Cryptography.ProtectedData.Unprotect(Convert.FromBase64String(My.Settings.passw), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser)), "")
        Catch ex As FormatException
            txtPassw.Text = ""
        Catch ex As System.Security.Cryptography.CryptographicException
            txtPassw.Text = ""
        End Try
        ' The box is ticked whenever a stored value exists, even if decrypting it failed above.
        If My.Settings.passw.Length > 0 Then
            cbMems.Checked = True
        End If
        ' Clearing this means SharedParams.username is set again only by a successful
        ' btnLogin_Click.
        SharedParams.username = ""
    End Sub

    Private Sub btnLogin_Click(sender As Object, e As EventArgs) Handles btnLogin.Click
        ' Settings are saved before the login is tried, so the user name and remembered password
        ' persist even if the login fails.
        My.Settings.usrname = txtUser.Text
        SharedParams.password = txtPassw.Text
        If cbMems.Checked = True Then
            ' DPAPI ties the encrypted bytes to the current user. Base64 turns them into text that
            ' the string setting can hold.
            My.Settings.passw = Convert.ToBase64String(System.Security.Cryptography.ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(txtPassw.Text), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser))
        Else
            My.Settings.passw = ""
        End If
        My.Settings.Save()

        If Login(txtUser.Text, txtPassw.Text) = "1" Then
            SharedParams.username = txtUser.Text
            SharedParams.appData = GetApps(txtUser.Text)

            SharedParams.lstxApps = New List(Of SharedParams.xApp)

            Dim lstApps() As String = SharedParams.appData.Split("|"c)
            Form1.txtApp.Items.Clear()
            For Each lstApp As String In lstApps
                If lstApp.Contains(":") Then
                    Dim xSingle As SharedParams.xApp
                    Dim lstxApp() As String = lstApp.Split("*"c)

                    xSingle.xid = lstxApp(0)
                    xSingle.xvendor = lstxApp(1)
                    xSingle.xproduct = lstxApp(2)
                    xSingle.xcode = lstxApp(3)
                    xSingle.xcreatedat = lstxApp(4)
                    xSingle.xdisabled = lstxApp(5)

                    SharedParams.lstxApps.Add(xSingle)

                    Form1.txtApp.Items.Add(xSingle.xproduct)
                End If
            Next

            ' Resets the main form to its no-app-selected state, so nothing from the previous
            ' account remains shown or editable.
            Form1.pnlApp.Enabled = False
            Form1.pnlVersion.Enabled = False
            Form1.lblVersion.Text = "0.0.0"
            Form1.lblNewVer.Text = "0.0.0"
            Form1.tvAppStruct.Nodes.Clear()
            Form1.lblSize.Text = "NEW APP - EMPTY SOURCE"

            Me.Close()
        Else
            MsgBox("Wrong credentials.")
        End If
    End Sub

    Function Login(ByVal username As String, ByVal password As String) As String
        ' The password is URL-encoded here and the user name inline, so characters such as '&' or
        ' '+' cannot split the query string.
        password = WebUtility.UrlEncode(password)
        Dim xBase = "https://updates.example/app/api.php?type=get&dataReq=auth&"
        Dim xParams = "username=" + WebUtility.UrlEncode(username) + "&password=" + password
        Dim xQry = xBase + xParams
        Dim request As HttpWebRequest = CType(System.Net.WebRequest.Create(xQry), HttpWebRequest)
        Dim response As HttpWebResponse
        Try
            ' GetResponse throws WebException for failed connections and for error HTTP status
            ' codes. The message is shown and "" is returned.
            response = CType(request.GetResponse(), HttpWebResponse)
        Catch ex As WebException
            MsgBox(ex.Message)
            Return ""
        End Try
        Dim dataStream As Stream = response.GetResponseStream()
        Using reader As New StreamReader(dataStream)
            ' The whole response body is returned unchanged, and callers compare it with "1".
            Return reader.ReadToEnd()
        End Using

    End Function
    ''' <summary>
    ''' Returns the raw '|' and '*' delimited app list for the user. Unlike Login it catches
    ''' nothing, so a WebException propagates to the caller.
    ''' </summary>
    Function GetApps(ByVal username As String) As String
        Dim xBase = "https://updates.example/app/api.php?type=getApps"
        Dim xParams = "&dataReq=applist&username=" + WebUtility.UrlEncode(username)
        Dim xQry = xBase + xParams
        Dim request As HttpWebRequest = CType(System.Net.WebRequest.Create(xQry), HttpWebRequest)
        Dim response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
        Dim dataStream As Stream = response.GetResponseStream()
        Using reader As New StreamReader(dataStream)
            Return reader.ReadToEnd()
        End Using
    End Function

End Class
