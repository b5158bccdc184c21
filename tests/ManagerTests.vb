Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports CumulusUpdateManager
Imports Xunit

' The update manager's main window as the program opens it, against the stand-in server.
Public Class ManagerTests
    Implements IDisposable
    ''' <summary>
    ''' The tests find the manager's version.txt and its Build and app folders here, so the manager
    ''' works in the tests' own startup folder.
    ''' </summary>
    Private ReadOnly home As String = Application.StartupPath
    Private form As Form1

    ''' <summary>
    ''' xUnit builds a new instance per test, so each test starts without Build, app folders or
    ''' version.txt; the tests compare exact sizes, listings and versions there.
    ''' </summary>
    Public Sub New()
        StandIn.Start()
        For Each folder In {"Build", "Alpha Tool", "Beta Tool"}
            If Directory.Exists(Path.Combine(home, folder)) Then Directory.Delete(Path.Combine(home, folder), True)
        Next
        File.Delete(Path.Combine(home, "version.txt"))
        StandIn.Publish("ALPHA01", Nothing)
        StandIn.Publish("BETA02", Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' form stays Nothing when a test fails before Open. Disposing it makes VB's default
        ' instance create a new window for the next test.
        If form IsNot Nothing Then form.Dispose()
    End Sub

    ' Opens the main window (the program's own default instance) and answers the login dialog it opens.
    Private Function Open(Optional password As String = "demo.pass", Optional remember As Boolean = False) As Dialogs
        ' Fills in and submits the first dialog, taken to be the login. If the login is still
        ' visible afterwards, as after a refused password, it is closed. Any later dialog, such as
        ' an error box, gets Dialogs' default answer, Cancel.
        Dim dialogs As New Dialogs(Sub(dialog)
                                       Dim login = DirectCast(dialog, frmLogin)
                                       login.txtUser.Text = "demo.user"
                                       login.txtPassw.Text = password
                                       login.cbMems.Checked = remember
                                       login.btnLogin.PerformClick()
                                       If login.Visible Then login.Close()
                                   End Sub)
        ' The default instance from My.Forms, the same window the program itself shows, not a
        ' separately built Form1.
        form = CumulusUpdateManager.My.MyProject.Forms.Form1
        form.Show()
        ' Dialogs' timer ticks only through the message loop, so messages are pumped, up to 100
        ' times with 20 ms pauses. The wait ends once a dialog has been recorded and no modal form
        ' remains open.
        For i = 1 To 100
            Application.DoEvents()
            If dialogs.Seen.Count > 0 AndAlso Not Application.OpenForms.Cast(Of Form)().Any(Function(f) f.Modal) Then Exit For
            Threading.Thread.Sleep(20)
        Next
        ' Stops the timer so it cannot answer dialogs meant for a later Dialogs; Seen stays
        ' readable.
        dialogs.Dispose()
        Return dialogs
    End Function

    ''' <summary>
    ''' Setting SelectedItem runs the form's selection handling at once, and any modal dialog it
    ''' opens is answered by this Dialogs from that dialog's own message loop.
    ''' </summary>
    Private Sub SelectApp(name As String, ParamArray answers As Action(Of Form)())
        Using dialogs As New Dialogs(answers)
            form.txtApp.SelectedItem = name
        End Using
    End Sub

    ' Clicks a button, answering the dialogs that it opens; returns what they said.
    Private Function Click(button As Button, ParamArray answers As Action(Of Form)()) As List(Of String)
        ' PerformClick runs the handler synchronously, and modal dialogs answered from their own
        ' loops close before it returns, so Seen is complete when it is returned.
        Using dialogs As New Dialogs(answers)
            button.PerformClick()
            Return dialogs.Seen
        End Using
    End Function

    Private Function Yes() As Action(Of Form)
        Return Dialogs.Click(DialogResult.Yes)
    End Function

    Private Function OK() As Action(Of Form)
        Return Dialogs.Click(DialogResult.OK)
    End Function

    ' Puts a file of the given size into Build\<app>.
    Private Sub AddToBuild(app As String, name As String, size As Integer)
        ' name may contain folders: "data/a.bin" creates Build/Alpha Tool/data first.
        Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(home, "Build", app, name)))
        File.WriteAllBytes(Path.Combine(home, "Build", app, name), Random(size))
    End Sub

    ''' <summary>
    ''' Seeded with the size, so a given size always gives the same bytes; random bytes hardly
    ''' compress, so a zip of them stays about as large as the file.
    ''' </summary>
    Private Function Random(size As Integer) As Byte()
        ' The upper bound is size - 1, so the array holds exactly size bytes.
        Dim bytes(size - 1) As Byte
        Call New Random(size).NextBytes(bytes)
        Return bytes
    End Function

    <Fact>
    Public Sub StartUpShowsTheVersionAndOpensTheLogin()
        Dim dialogs = Open()
        Assert.Equal("Cumulus Update Manager - ver 1.0.0", form.Text)
        Assert.Equal("1.0.0", File.ReadAllText(Path.Combine(home, "version.txt")))
        Assert.Equal({"Login"}, dialogs.Seen)
    End Sub

    <Fact>
    Public Sub StartUpAndLoginWithTheServerDownShowTheError()
        ' Nothing listens at this port during this test. Seen is expected to be the login, a
        ' connection error, then the refusal.
        StandIn.PointAt("http://127.0.0.1:18081/")
        Try
            Dim seen = Open().Seen
            Assert.Equal("Cumulus Update Manager - ver 1.0.0", form.Text)
            Assert.Equal(3, seen.Count)
            Assert.Contains("Connect", seen(1))
            Assert.Equal("Wrong credentials.", seen(2))
        Finally
            StandIn.PointAt(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub LoginListsTheAccountsAppsOrRefusesAWrongPassword()
        ' A refused login leaves the app list empty; Refresh opens the login again, and this time
        ' only the password is changed.
        Assert.Equal({"Login", "Wrong credentials."}, Open("wr@ng").Seen)
        Assert.Empty(form.txtApp.Items)

        Click(form.btnRefresh, Sub(dialog)
                                   Dim login = DirectCast(dialog, frmLogin)
                                   login.txtPassw.Text = "demo.pass"
                                   login.btnLogin.PerformClick()
                               End Sub)
        Assert.Equal({"Alpha Tool", "Beta Tool"}, form.txtApp.Items.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub RememberMeKeepsThePasswordAndTheEyeShowsIt()
        ' remember:=True checks cbMems, so the login stores the password in the settings.
        Open(remember:=True)
        ' Kept, but not as plain text.
        Assert.NotEmpty(CumulusUpdateManager.My.MySettings.Default.passw)
        Assert.DoesNotContain("demo.pass", CumulusUpdateManager.My.MySettings.Default.passw)
        ' What the dialog shows is read there and checked here, where a failed check fails the test.
        Dim shown As New List(Of String)
        ' Reopening the login shows the stored password. Clicking the eye once unmasks it (a
        ' PasswordChar of 0), and clicking again masks it again. Unchecking remember and logging
        ' in empties the stored password.
        Click(form.btnLogin, Sub(dialog)
                                 Dim login = DirectCast(dialog, frmLogin)
                                 Dim onClick = GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance)
                                 shown.Add(login.txtPassw.Text & "|" & AscW(login.txtPassw.PasswordChar))
                                 onClick.Invoke(login.btnPassVis, {EventArgs.Empty})
                                 shown.Add(login.txtPassw.Text & "|" & AscW(login.txtPassw.PasswordChar))
                                 onClick.Invoke(login.btnPassVis, {EventArgs.Empty})
                                 shown.Add(login.txtPassw.Text & "|" & AscW(login.txtPassw.PasswordChar))
                                 login.cbMems.Checked = False
                                 login.btnLogin.PerformClick()
                             End Sub)
        Assert.Equal({"demo.pass|8226", "demo.pass|0", "demo.pass|8226"}, shown)
        Assert.Equal("", CumulusUpdateManager.My.MySettings.Default.passw)
    End Sub

    <Fact>
    Public Sub SelectingAnAppShowsItsFilesAndVersions()
        ' The server holds 1.2.3 for ALPHA01; Beta has no version, so it shows N/A with 1.0.0 as
        ' the next version.
        StandIn.Publish("ALPHA01", "1.2.3")
        AddToBuild("Alpha Tool", Path.Combine("data", "a.bin"), 2048)
        Open()

        SelectApp("Beta Tool")
        ' Selecting an app creates its Build folder if it is missing.
        Assert.True(Directory.Exists(Path.Combine(home, "Build", "Beta Tool")))
        Assert.Equal("N/A", form.lblVersion.Text)
        Assert.Equal("1.0.0", form.lblNewVer.Text)
        Assert.Equal("Total Size: 0bytes", form.lblSize.Text)
        Assert.True(form.pnlApp.Enabled AndAlso form.btnPublish.Enabled)

        SelectApp("Alpha Tool")
        Assert.Equal("1.2.3", form.lblVersion.Text)
        Assert.Equal("1.2.4", form.lblNewVer.Text)
        ' The 2048 bytes of a.bin are shown as 2kb; Beta's empty folder shows 0bytes.
        Assert.Equal("Total Size: 2kb", form.lblSize.Text)
        Dim root = form.tvAppStruct.Nodes(0)
        Assert.Equal("Alpha Tool - Root Version", root.Text)
        ' The root node is "<app> - Root Version"; its first child is the data folder, whose first
        ' child is a.bin.
        Assert.Equal("a.bin", root.Nodes(0).Nodes(0).Text)
    End Sub

    <Fact>
    Public Sub AnAppOnTheServerWithAnEmptyFolderOffersItsDownload()
        ' A server version with an empty Build folder makes the selection ask a question. After
        ' Yes, the window stays open, the panel disabled and the folder empty.
        StandIn.Publish("ALPHA01", "1.2.3")
        Open()
        Using dialogs As New Dialogs(Yes())
            form.txtApp.SelectedItem = "Alpha Tool"
            Assert.StartsWith("This app is marked as active in the database", Assert.Single(dialogs.Seen))
        End Using
        Assert.False(form.IsDisposed)
        Assert.False(form.pnlApp.Enabled)
        Assert.Empty(Directory.GetFileSystemEntries(Path.Combine(home, "Build", "Alpha Tool")))
    End Sub

    <Fact>
    Public Sub VersionTypeGivesTheNextVersion()
        StandIn.Publish("ALPHA01", "1.2.3")
        AddToBuild("Alpha Tool", "a.txt", 1)
        Open()
        SelectApp("Alpha Tool")
        ' From 1.2.3, Major resets the lower parts (2.0.0), Minor resets build (1.3.0) and Build
        ' adds one (1.2.4).
        For Each pair In {({"Major", "2.0.0"}), ({"Minor", "1.3.0"}), ({"Build", "1.2.4"})}
            form.txtVersionType.SelectedItem = pair(0)
            Assert.Equal(pair(1), form.lblNewVer.Text)
        Next
    End Sub

    <Fact>
    Public Sub FilesAndFoldersAreAddedAndRemoved()
        ' assets lies inside a random temp folder, and readme.txt sits beside it, one level up.
        Dim source = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "assets")).FullName
        File.WriteAllText(Path.Combine(source, "logo.txt"), "logo")
        Dim readme = Path.Combine(Path.GetDirectoryName(source), "readme.txt")
        File.WriteAllText(readme, "readme")
        Dim app = Path.Combine(home, "Build", "Beta Tool")
        Open()
        SelectApp("Beta Tool")

        ' Preset so that answering the folder dialog with OK adds this folder; its contents are
        ' copied under the app's Build folder.
        form.FolderBrowserDialog1.SelectedPath = source
        Click(form.btnAdd, OK())
        Assert.Equal("logo", File.ReadAllText(Path.Combine(app, "assets", "logo.txt")))
        ' Adding files leaves the next version at 1.0.0, since Beta has no server version.
        Assert.Equal("1.0.0", form.lblNewVer.Text)

        ' The file dialog is answered through private fields of Mono's FileDialog: the path is
        ' typed into its name box and its open button is clicked.
        Click(form.btnAddFile, Sub(dialog)
                                   Dim field = Function(name As String) GetType(FileDialog).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form.OpenFileDialog1)
                                   DirectCast(field("fileNameComboBox"), ComboBox).Text = readme
                                   DirectCast(field("openSaveButton"), Button).PerformClick()
                               End Sub)
        Assert.Equal("readme", File.ReadAllText(Path.Combine(app, "readme.txt")))

        ' Only readme.txt is selected, so only it is deleted after the Yes; the assets folder
        ' stays.
        form.tvAppStruct.SelectedNode = form.tvAppStruct.Nodes(0).Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "readme.txt")
        Assert.StartsWith("Are you sure you want to delete the file", Click(form.btnRemove, Yes()).Single())
        Assert.False(File.Exists(Path.Combine(app, "readme.txt")))
        Assert.True(Directory.Exists(Path.Combine(app, "assets")))
    End Sub

    <Fact>
    Public Sub AddingOrRemovingNeedsAnApp()
        Open()
        ' Without a selected app, each button shows only a message, closed here with OK.
        Assert.Equal({"Please select an app before adding items."}, Click(form.btnAdd, OK()))
        Assert.Equal({"Please select an app before adding items."}, Click(form.btnAddFile, OK()))
        Assert.Equal({"Please select an app before removing items."}, Click(form.btnRemove, OK()))
    End Sub

    <Fact>
    Public Sub PublishPushesTheNewVersionAndRemovesThePreviousOne()
        ' The server holds 1.0.0. 700 KB of random bytes gives a zip that the manager sends in two
        ' packets, as the info answer's count shows.
        StandIn.Publish("ALPHA01", "1.0.0")
        AddToBuild("Alpha Tool", "app.bin", 700 * 1024)
        Open()
        SelectApp("Alpha Tool")
        ' Two dialogs: the publish question (Yes) and the result message (OK).
        Assert.Equal(2, Click(form.btnPublish, Yes(), OK()).Count)
        ' Only 1.0.1 remains, so the previous version was removed when the next was pushed.
        Assert.Equal({"1.0.1"}, StandIn.Versions("ALPHA01"))
        Assert.EndsWith("*2|", StandIn.Ask("products/updates/update.php?action=info&appid=ALPHA01"))
        Assert.Equal("1.0.1", form.lblVersion.Text)
    End Sub

    <Fact>
    Public Sub PublishRefusesAZipOver50MB()
        AddToBuild("Beta Tool", "big.bin", 51 * 1024 * 1024)
        Open()
        SelectApp("Beta Tool")
        ' The second dialog is the size refusal; the zip of 51 MB of random bytes stays above the
        ' limit, and nothing reaches the server.
        Assert.StartsWith("File size is too large to upload to server.", Click(form.btnPublish, Yes(), OK())(1))
        Assert.Empty(StandIn.Versions("BETA02"))
    End Sub

    <Fact>
    Public Sub TestUpdateJoinsThePublishedZip()
        ' The test polls up to 50 times, 100 ms apart, until the file named by EXPLORER_LOG
        ' appears, then compares its arguments.
        Dim log = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Environment.SetEnvironmentVariable("EXPLORER_LOG", log)
        ' A zip of five packets, the last one shorter than the others.
        AddToBuild("Beta Tool", "app.bin", 2200 * 1024 + 2)
        Open()
        SelectApp("Beta Tool")
        Click(form.btnPublish, Yes(), OK())
        ' Publishing leaves the zip in a folder named after the app, beside Build.
        Dim zip = Path.Combine(home, "Beta Tool", "Beta Tool_patch.zip")
        Dim published = File.ReadAllBytes(zip)

        Assert.Equal({"Files successfully merged!"}, Click(form.btnTestUpdate, OK()))
        ' Test update rebuilds the zip from the server's packets, byte for byte, and leaves only
        ' the zip in that folder.
        Assert.Equal(published, File.ReadAllBytes(zip))
        Assert.Equal({zip}, Directory.GetFiles(Path.Combine(home, "Beta Tool")))
        For i = 1 To 50
            If File.Exists(log) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        ' Mono hands the arguments on as a shell would, so the backslash before the file name is lost.
        Assert.Equal("/select," & Path.Combine(home, "Beta Tool") & "Beta Tool_patch.zip", File.ReadAllText(log).Trim())
    End Sub

    <Fact>
    Public Sub TestUpdateWorksWhereTheAppWasNotPublished()
        StandIn.Publish("ALPHA01", "1.2.3")
        AddToBuild("Alpha Tool", "a.txt", 1)
        Open()
        SelectApp("Alpha Tool")
        Assert.Equal({"Files successfully merged!"}, Click(form.btnTestUpdate, OK()))
        ' Alpha's server entry was not made by the manager, so the joined file is named after the
        ' app code and holds a single zero byte.
        Assert.Equal({CByte(0)}, File.ReadAllBytes(Path.Combine(home, "Alpha Tool", "ALPHA01_patch.zip")))

        ' An app with no version on the server has nothing to join.
        SelectApp("Beta Tool")
        ' Beta has no server version, so no dialog opens.
        Assert.Empty(Click(form.btnTestUpdate))
    End Sub

    <Fact>
    Public Sub RemoveAppRemovesTheCurrentVersionOnce()
        StandIn.Publish("ALPHA01", "1.4.0")
        AddToBuild("Alpha Tool", "a.txt", 1)
        Open()
        SelectApp("Alpha Tool")
        Assert.Equal({"Are you sure you want to remove the current version of this app from the update database?", "Application successfully removed"}, Click(form.btnRemoveApp, Yes(), OK()))
        Assert.Empty(StandIn.Versions("ALPHA01"))
        Assert.Equal("Failed to remove application", Click(form.btnRemoveApp, Yes(), OK())(1))
    End Sub
End Class
