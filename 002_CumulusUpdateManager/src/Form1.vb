Imports System.IO

''' <summary>
''' Publishing window for app releases. It builds each app's files under Build\&lt;app&gt;, zips and
''' splits them into Base64 text packets for upload, pulls published packets back to test them, and
''' checks for a newer copy of itself at startup.
''' </summary>
Public Class Form1
    Public fs As FileStream
    ''' <summary>
    ''' Folder that btnTestUpdate_Click hands to MergeFile.
    ''' </summary>
    Dim mergeFolder As String
    ''' <summary>
    ''' File length scaled to one unit: a value rounded to two decimals plus a unit label, or 0 and
    ''' "?" when the file is missing.
    ''' </summary>
    Public Structure xfileSize
        Dim dblsize As Double
        Dim strType As String
    End Structure
    ''' <summary>
    ''' Packet header text; SplitFile rebuilds it for every chunk.
    ''' </summary>
    Dim xmetadata = ""
    ''' <summary>
    ''' Collects one name per packet written by SplitFile; it is not cleared between publishes.
    ''' </summary>
    Dim Packets As New List(Of String)
    ''' <summary>
    ''' Startup folder until an app is chosen, then Build\&lt;app&gt;; the tree, the size label and
    ''' the zip source all read it.
    ''' </summary>
    Dim rootDir As String = Application.StartupPath
    ''' <summary>
    ''' Base folder for the &lt;app&gt;\&lt;app&gt;_patch.zip path used by publish and test.
    ''' </summary>
    Dim buildDir As String = Application.StartupPath
    ''' <summary>
    ''' Set once the user accepts a self-update, so Form1_Shown skips the login dialog.
    ''' </summary>
    Dim boolUpdating As Boolean

    Public Sub New()
        InitializeComponent()
        Dim updater = New lorravik.CumulusUpdate("YOUR_APP_ID")
        ' On first run version.txt is seeded with 1.0.0, so the comparison below always has a
        ' local value.
        If Not My.Computer.FileSystem.FileExists(Application.StartupPath & "\version.txt") Then
            File.WriteAllText(Application.StartupPath & "\version.txt", "1.0.0")
        End If
        Dim currentVersion As String = File.ReadAllText(Application.StartupPath & "\version.txt")
        Dim webVersion As String = updater.returnCurrentWebVersion()
        Me.Text = Me.Text & " - ver " & currentVersion
        ' Any textual difference counts as new, so a server version lower than the local one also
        ' prompts; "N/A" from the updater skips the check.
        If currentVersion <> webVersion And webVersion <> "N/A" Then
            Dim response As DialogResult = MessageBox.Show("A new version of the update manager is available. Update now?", "Cumulus Update Manager", MessageBoxButtons.YesNo)
            If response = DialogResult.Yes Then
                ' Set before the download and left set even when the status is not "Success!".
                boolUpdating = True
                Dim currentStatus As String = updater.downloadUpdate(Application.StartupPath & "\Build\", lblStatus, Me)
                If currentStatus = "Success!" Then
                    Dim startInfo = New ProcessStartInfo
                    startInfo.FileName = Application.StartupPath & "\Closer.bat"

                    Dim installerPath As String = updater.returnZipFilePath()
                    Dim tempFolder As String = Application.StartupPath
                    Dim runnerPath As String = Application.StartupPath & "\MadreRunner.exe"
                    Dim runnerName As String = "MadreRunner.exe"  ' name of the runner file to delete

                    ' Closer.bat receives five quoted arguments in this order: downloaded zip,
                    ' startup folder, runner path, runner file name and new web version; the
                    ' quotes keep paths with spaces intact.
                    startInfo.Arguments = """" & installerPath & """" & " " & """" & tempFolder & """" & " " & """" & runnerPath & """" & " " & """" & runnerName & """" & " " & """" & webVersion & """"
                    ' After the batch file starts, End stops the whole process at once, so no
                    ' further form code runs.
                    Process.Start(startInfo)

                    End
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Base64 of the UTF-8 bytes of the text; Base64Decode reverses it, e.g. "Hi" becomes "SGk="
    ''' and back.
    ''' </summary>
    Public Shared Function Base64Encode(ByVal plainText As String) As String
        Dim plainTextBytes = System.Text.Encoding.UTF8.GetBytes(plainText)
        Return System.Convert.ToBase64String(plainTextBytes)
    End Function
    Public Shared Function Base64Decode(ByVal base64EncodedData As String) As String
        Dim base64EncodedBytes = System.Convert.FromBase64String(base64EncodedData)
        Return System.Text.Encoding.UTF8.GetString(base64EncodedBytes)
    End Function
    ''' <summary>
    ''' One version record parsed by RefreshFolders from the server's info response.
    ''' </summary>
    Public Structure xAppInfo
        Dim strAppId As String
        Dim strAppDate As String
        Dim strAppVer As String
        Dim strIsActive As String
    End Structure
    ''' <summary>
    ''' Scratch value shared by GetFileSize and RefreshFolders for scaled sizes.
    ''' </summary>
    Dim DoubleBytes As Double
    ''' <summary>
    ''' Picks the largest binary unit the length reaches: 1024^4 for TB, 1024^3 for GB, 1024^2 for
    ''' MB, 1024 for KB. For example, 1,572,864 bytes falls in the MB range and gives 1.5 "MB". An
    ''' empty path or a missing file returns 0 with type "?", which btnPublish_Click matches to none
    ''' of its units.
    ''' </summary>
    Function GetFileSize(ByVal TheFile As String) As xfileSize

        Dim filSize As New xfileSize
        Dim xlength As ULong
        filSize.dblsize = 0
        filSize.strType = "?"
        If TheFile.Length = 0 Then
            Return filSize
        End If
        If Not System.IO.File.Exists(TheFile) Then
            Return filSize
        End If
        xlength = My.Computer.FileSystem.GetFileInfo(TheFile).Length
        Try
            Select Case xlength
                Case Is >= 1099511627776
                    DoubleBytes = xlength / 1099511627776
                    ' FormatNumber yields a two-decimal string that is converted back to Double on
                    ' assignment.
                    filSize.dblsize = FormatNumber(DoubleBytes, 2)
                    filSize.strType = "TB"
                    Return filSize
                Case 1073741824 To 1099511627775
                    DoubleBytes = xlength / 1073741824
                    filSize.dblsize = FormatNumber(DoubleBytes, 2)
                    filSize.strType = "GB"
                    Return filSize
                Case 1048576 To 1073741823
                    DoubleBytes = xlength / 1048576
                    filSize.dblsize = FormatNumber(DoubleBytes, 2)
                    filSize.strType = "MB"
                    Return filSize
                Case 1024 To 1048575
                    DoubleBytes = xlength / 1024
                    filSize.dblsize = FormatNumber(DoubleBytes, 2)
                    filSize.strType = "KB"
                    Return filSize
                Case 0 To 1023
                    DoubleBytes = xlength
                    filSize.dblsize = FormatNumber(DoubleBytes, 2)
                    filSize.strType = "Bytes"
                    Return filSize
            End Select
            Return filSize
        Catch ex As Exception
            Return filSize
        End Try

    End Function
    ''' <summary>
    ''' Cuts the file into nNoofFiles chunks of ceil(length/n) bytes; for example, 1,200,000 bytes
    ''' in 3 parts gives 400,000 each. The last chunk may be shorter, and an iteration with nothing
    ''' left to read writes nothing. Each chunk becomes a text packet beside the source, named
    ''' &lt;name&gt;¬&lt;5-digit index&gt;&lt;ext&gt;.cdxf. The result is False unless an exception
    ''' occurs, which is rethrown as ArgumentException with the same message.
    ''' </summary>
    Public Function SplitFile(ByVal SourceFile As String, ByVal nNoofFiles As Integer) As Boolean

        ' lblStatus.Text holds the zip path set by btnPublish_Click, which reads it again after
        ' this call, so it is saved here and put back at the end.
        Dim sCurrOp As String = lblStatus.Text

        Dim Strdata As String = ""
        SplitFile = False

        Try

            Dim fs As New FileStream(SourceFile, FileMode.Open, FileAccess.Read)
            Dim ChunkSize As Integer = Math.Ceiling((fs.Length / nNoofFiles))
            Dim data As Byte()
            Dim lBytesRead As Integer = 0
            Dim iter As Integer
            Dim Extension As String
            For iter = 0 To nNoofFiles - 1
                lblStatus.Text = "Publishing Packet " & (iter + 1) & " of " & nNoofFiles


                Dim strFilename As String = Path.GetFileNameWithoutExtension(SourceFile)
                Extension = Path.GetExtension(SourceFile)

                data = New Byte(ChunkSize - 1) {}
                lBytesRead = fs.Read(data, 0, ChunkSize)

                If lBytesRead > 0 Then
                    ' Header fields are separated by "*" and end with "@": app code, new version,
                    ' file base name and the padded chunk file name.
                    xmetadata = SharedParams.currApp.xcode & "*" & lblNewVer.Text & "*" & strFilename & "*" & iter.ToString.PadLeft(5, "0") & Extension & "@"
                    ' Bytes map one to one onto characters through code page 1252, then
                    ' Base64Encode turns those characters into UTF-8 and Base64.
                    ' btnTestUpdate_Click reverses both steps with the same code page. The packet
                    ' text is the header, "¬", then the payload.
                    Strdata = xmetadata & "¬" & Base64Encode(System.Text.Encoding.GetEncoding(1252).GetString(data, 0, lBytesRead))
                    ' This list uses three-digit padding, while the file on disk uses five.
                    Dim strFilenamenoMetadata = strFilename & "¬" & iter.ToString.PadLeft(3, "0") & Extension
                    Packets.Add(strFilenamenoMetadata)

                    ' Five-digit zero padding keeps the packets in index order under the name sort
                    ' that MergeFile applies.
                    File.WriteAllText(Path.GetDirectoryName(SourceFile) & "\" & strFilename & "¬" & iter.ToString.PadLeft(5, "0") & Extension & ".cdxf", Strdata, System.Text.Encoding.UTF8)
                End If
            Next iter

            fs.Close()
        Catch ex As Exception
            Throw New ArgumentException(ex.Message)
        End Try
        lblStatus.Text = sCurrOp
        Return SplitFile

    End Function
    ''' <summary>
    ''' POSTs one packet as form fields appid, username, xdata, isactive and newversion (taken from
    ''' lblNewVer). Each field is URL-encoded because Base64 payloads contain "+", "/" and "=".
    ''' Returns the server's reply body, which btnPublish_Click does not read.
    ''' </summary>
    Private Function PushAppData(appid As String, xdata As String, isactive As String) As String
        Dim request As Net.HttpWebRequest = Net.WebRequest.Create("http://updates.example/products/updates/update.php?action=push")
        request.ContentType = "application/x-www-form-urlencoded"
        request.Method = "POST"

        ' The Using block closes the request stream before GetResponse, which finishes sending the
        ' body.
        Using wr = New StreamWriter(request.GetRequestStream())
            Dim requestcontent = String.Format("appid={0}&username={1}&xdata={2}&isactive={3}&newversion={4}", Net.WebUtility.UrlEncode(appid), Net.WebUtility.UrlEncode(SharedParams.username), Net.WebUtility.UrlEncode(xdata), Net.WebUtility.UrlEncode(isactive), Net.WebUtility.UrlEncode(lblNewVer.Text))
            wr.Write(requestcontent)
        End Using


        Dim response As Net.HttpWebResponse = request.GetResponse()

        Using sr = New StreamReader(response.GetResponseStream)
            PushAppData = sr.ReadToEnd
        End Using

    End Function
    ''' <summary>
    ''' currNode is the target for the add and remove buttons; the label shows the node path built
    ''' from node texts.
    ''' </summary>
    Private Sub tvAppStruct_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvAppStruct.AfterSelect
        currNode = e.Node
        lblStatus.Text = tvAppStruct.SelectedNode.FullPath

    End Sub

    Private Sub btnLogin_Click(sender As Object, e As EventArgs) Handles btnLogin.Click
        Dim loginForm = New frmLogin(False)
        loginForm.ShowDialog()

    End Sub
    ''' <summary>
    ''' Rebuilds the tree from rootDir under a root node whose Tag stays Nothing, which the add and
    ''' remove handlers use to recognise the root. It then reads the server's version list for the
    ''' current app, shows the last entry as the current version and proposes the next build number.
    ''' Finally it shows the total size of rootDir.
    ''' </summary>
    Sub RefreshFolders(ByVal rootname As String)
        tvAppStruct.Nodes.Clear()
        Dim rootNode = tvAppStruct.Nodes.Add(rootname & " - Root Version")
        PopulateTreeView(rootDir, tvAppStruct.Nodes(0))
        Dim strAppinfo = GetAppInfo(SharedParams.currApp.xcode)
        ' A reply of five characters or fewer is treated as having no published versions.
        If strAppinfo.Length > 5 Then
            Dim appList = New List(Of xAppInfo)
            Dim databaseParts = strAppinfo.Split("@")
            Dim comboParts = New List(Of String)
            For Each entry In databaseParts
                If entry.Contains("|") Then
                    ' Records are "@"-separated. Each one containing "|" is split on "*" as date,
                    ' active flag and version, and a repeated flag/version pair is kept only once.
                    Dim info = entry.Split("*")
                    If comboParts.Contains(info(1) & "|" & info(2)) Then
                        Continue For
                    End If
                    comboParts.Add(info(1) & "|" & info(2))
                    Dim x = New xAppInfo With {.strAppDate = info(0), .strAppId = SharedParams.currApp.xcode, .strAppVer = info(2), .strIsActive = info(1)}
                    appList.Add(x)
                End If


            Next
            ' The last kept record is the current version, and its build number is bumped: "1.2.7"
            ' proposes "1.2.8". CInt needs all three parts to be numeric.
            lblVersion.Text = appList(appList.Count - 1).strAppVer
            Dim currentVerParts = lblVersion.Text.Split(".")
            Dim major = CInt(currentVerParts(0))
            Dim minor = CInt(currentVerParts(1))
            Dim build = CInt(currentVerParts(2))
            Dim compositeInfo = major & "." & minor & "." & (build + 1)
            lblNewVer.Text = compositeInfo
            ' Changing SelectedIndex raises txtVersionType_SelectedIndexChanged, which recomputes
            ' lblNewVer from lblVersion for the selected type.
            txtVersionType.SelectedIndex = 2


        Else
            ' With no versions on the server, the first release is proposed as 1.0.0.
            lblVersion.Text = "N/A"
            lblNewVer.Text = "1.0.0"
            txtVersionType.SelectedIndex = 0
        End If
        pnlApp.Enabled = True
        pnlVersion.Enabled = True
        Dim response As DialogResult
        ' An empty local build folder while the server lists a version means the files must be
        ' fetched before a new release can be built from them.
        If rootNode.Nodes.Count = 0 And lblVersion.Text <> "N/A" Then
            txtVersionType.SelectedIndex = 2
            pnlApp.Enabled = False
            response = MessageBox.Show("This app is marked as active in the database but cannot be located on the client side. It is recommended that you remove the active flag from the app, once you download and extract the initial version of the madre file, you can re-upload the newer version of this app to the database, recreating the files as necessary. Would you like to download the required madre version from the cloud?", "Cumulus Update Manager", MessageBoxButtons.YesNo)
            If response = DialogResult.Yes Then


                Dim xappupdate = SharedParams.lstxApps.Find(Function(x) x.xproduct = txtApp.Text)
                Dim updater = New lorravik.CumulusUpdate(xappupdate.xcode)

                Dim currentStatus As String = updater.downloadUpdate(Application.StartupPath & "\Build\", lblStatus, Me)
                If currentStatus = "Success!" Then
                    Dim startInfo = New ProcessStartInfo
                    startInfo.FileName = Application.StartupPath & "\Closer.bat"


                    Dim installerPath As String = updater.returnZipFilePath()
                    Dim tempFolder As String = Application.StartupPath
                    Dim folderToDelete As String = Application.StartupPath & "\Build\" & txtApp.Text
                    Dim runnerPath As String = Application.StartupPath & "\MadreRunner.exe" ' if it is in the temp folder
                    Dim runnerName As String = "MadreRunner.exe"  ' name of the runner file to delete, will be different if it's still in the client apps directory or not.
                    ' then the product version to launch.

                    startInfo.Arguments = """" & installerPath & """" & " " & """" & tempFolder & """" & " " & """" & folderToDelete & """" & " " & """" & runnerPath & """" & " " & """" & runnerName & """" & " " & """" & lblVersion.Text & """"
                    ' Unlike the self-update in New, Closer.bat gets six arguments here, adding
                    ' the app's build folder and passing the version from lblVersion; the form
                    ' then closes instead of ending the process.
                    Process.Start(startInfo)

                    Me.Close()
                End If

            End If
        End If
        Dim di As DirectoryInfo = New DirectoryInfo(rootDir)
        Dim dirSize As Long = DirectorySize(di, True)


        ' Uses the same thresholds as GetFileSize, but rounds with Math.Round and shows lowercase
        ' units; byte counts are shown as they are.
        Select Case dirSize
            Case Is >= 1099511627776
                DoubleBytes = dirSize / 1099511627776
                lblSize.Text = "Total Size: " & Math.Round(DoubleBytes, 2) & "tb"
            Case 1073741824 To 1099511627775
                DoubleBytes = dirSize / 1073741824
                lblSize.Text = "Total Size: " & Math.Round(DoubleBytes, 2) & "gb"
            Case 1048576 To 1073741823
                DoubleBytes = dirSize / 1048576
                lblSize.Text = "Total Size: " & Math.Round(DoubleBytes, 2) & "mb"
            Case 1024 To 1048575
                DoubleBytes = dirSize / 1024
                lblSize.Text = "Total Size: " & Math.Round(DoubleBytes, 2) & "kb"
            Case 0 To 1023
                DoubleBytes = dirSize
                lblSize.Text = "Total Size: " & DoubleBytes & "bytes"
            Case Else
                lblSize.Text = "Total Size: ?"
        End Select


        tvAppStruct.ExpandAll()
        ' After Nodes.Clear, selecting the root raises AfterSelect, so currNode points at the root
        ' after each refresh.
        tvAppStruct.SelectedNode = tvAppStruct.Nodes(0)
    End Sub

    ''' <summary>
    ''' Adds the lengths of the files directly in dInfo and, when includeSubDir is True, recurses
    ''' into each subfolder; an empty tree gives 0.
    ''' </summary>
    Private Function DirectorySize(ByVal dInfo As DirectoryInfo, ByVal includeSubDir As Boolean) As Long
        ' Enumerate all the files
        Dim totalSize = dInfo.EnumerateFiles().Sum(Function(ByVal fi As FileInfo) fi.Length)

        ' If Including Subdirectories
        If includeSubDir Then
            ' Enumerate all sub-directories
            totalSize += dInfo.EnumerateDirectories().Sum(Function(ByVal subDir As DirectoryInfo) DirectorySize(subDir, True))
        End If

        Return totalSize
    End Function

    ''' <summary>
    ''' Sends a GET to the server's info action with appid appended as given, and returns the raw
    ''' body that RefreshFolders parses.
    ''' </summary>
    Function GetAppInfo(ByVal appid As String) As String
        Dim request As System.Net.WebRequest = System.Net.WebRequest.Create("http://updates.example/products/updates/update.php?action=info&appid=" & appid)

        Dim response As System.Net.HttpWebResponse = request.GetResponse()
        Dim dataStream = response.GetResponseStream()
        Using reader = New StreamReader(dataStream)
            Return reader.ReadToEnd()
        End Using

    End Function

    ''' <summary>
    ''' Adds the files first, then the folders, recursing depth-first into each folder. Tag holds
    ''' the full path and ImageIndex marks the kind (1 for a file, 0 for a folder), which
    ''' btnRemove_Click uses to choose what to delete.
    ''' </summary>
    Private Sub PopulateTreeView(ByVal folderPath As String, ByVal parentNode As TreeNode)
        Dim folder As String = String.Empty
        Try
            Dim files() As String = Directory.GetFiles(folderPath)
            If files.Length <> 0 Then
                Dim fileNode As TreeNode = Nothing
                For Each filePath As String In files
                    fileNode = parentNode.Nodes.Add(Path.GetFileName(filePath))
                    fileNode.Tag = filePath
                    fileNode.ImageIndex = 1
                Next
            End If
            Dim folders() As String = Directory.GetDirectories(folderPath)
            If folders.Length <> 0 Then
                Dim folderNode As TreeNode = Nothing
                Dim folderName As String = String.Empty
                For Each folder In folders
                    folderName = Path.GetFileName(folder)
                    folderNode = parentNode.Nodes.Add(folderName)
                    folderNode.Tag = folder
                    folderNode.ImageIndex = 0
                    PopulateTreeView(folder, folderNode)
                Next
            End If
        Catch ex As UnauthorizedAccessException
            ' A folder that cannot be listed gets a placeholder node without a Tag, which
            ' btnRemove_Click then refuses like the root.
            parentNode.Nodes.Add("Access denied")
        End Try
    End Sub

    ''' <summary>
    ''' Joins decoded pieces back into whole files. Each .cdxf in the folder is paired with the file
    ''' of the same path minus ".cdxf", written by btnTestUpdate_Click. That piece is appended to an
    ''' output named from the text before "¬" plus the piece's own extension, so
    ''' "App_patch¬00000.zip.cdxf" and "App_patch¬00001.zip.cdxf" both feed "App_patch.zip". Both
    ''' files of a pair are deleted after copying. The result is False on every path.
    ''' </summary>
    Public Function MergeFile(ByVal inputfoldername As String) As Boolean
        MergeFile = False
        Dim inputfilelist() As String
        Dim oldoutputfilename As String = ""
        Dim sourcefilename As String
        Dim sourceoutputfilename As String
        Dim sourceextension As String

        Dim finalfilename As String

        Dim finalfile As FileStream = Nothing

        inputfilelist = Directory.GetFiles(inputfoldername, "*.cdxf")
        ' Sorting puts the pieces of one output next to each other and in index order, which the
        ' grouping below depends on.
        Array.Sort(inputfilelist)

        For Each s As String In inputfilelist

            sourcefilename = Path.GetFileNameWithoutExtension(s)

            sourceoutputfilename = sourcefilename.Substring(0, sourcefilename.IndexOf("¬"c)) ' this gives an output file name.
            sourceextension = Path.GetExtension(sourcefilename)

            ' A new prefix closes the previous output and opens the next one.
            If (Not oldoutputfilename.Equals(sourceoutputfilename)) Then
                If Not (finalfile Is Nothing) Then

                    finalfile.Flush()
                    finalfile.Close()
                End If

                finalfilename = inputfoldername & "\" & sourceoutputfilename & sourceextension
                ' btnTestUpdate_Click deletes the .zip files in this folder beforehand, so
                ' OpenOrCreate starts from a new file there.
                finalfile = New FileStream(finalfilename, FileMode.OpenOrCreate, FileAccess.Write)
            End If

            Dim byteread As Integer = 0
            ' Copies in 1,024-byte blocks until Read returns 0.
            Dim buffer(1023) As Byte
            Dim fs As FileStream = New FileStream(s.Replace(".cdxf", ""), FileMode.OpenOrCreate, FileAccess.Read)
            byteread = fs.Read(buffer, 0, 1024)
            Do While (byteread > 0)
                finalfile.Write(buffer, 0, byteread)
                byteread = fs.Read(buffer, 0, 1024)
            Loop

            fs.Close()
            System.IO.File.Delete(s)
            System.IO.File.Delete(s.Replace(".cdxf", ""))
            oldoutputfilename = sourceoutputfilename

        Next

        ' If no .cdxf files were found, nothing was opened and no message is shown.
        If finalfile Is Nothing Then
            Exit Function
        End If
        finalfile.Close()
        MsgBox("Files successfully merged!")

        ' Opens Explorer with the last merged file selected.
        System.Diagnostics.Process.Start("explorer.exe", "/select," & finalfilename)

    End Function

    ''' <summary>
    ''' Selecting an app makes Build\&lt;app&gt; under the startup folder the rootDir, creating it
    ''' if needed, and reloads the tree and versions. Empty selection text is ignored.
    ''' </summary>
    Private Sub txtApp_SelectedIndexChanged(sender As Object, e As EventArgs) Handles txtApp.SelectedIndexChanged
        If txtApp.Text.Length = 0 Then
            Exit Sub
        End If
        SharedParams.currApp = SharedParams.lstxApps.Find(Function(x) x.xproduct = txtApp.Text)
        If Not My.Computer.FileSystem.DirectoryExists(Application.StartupPath & "\Build\" & txtApp.Text) Then
            My.Computer.FileSystem.CreateDirectory(Application.StartupPath & "\Build\" & txtApp.Text)
        End If
        rootDir = Application.StartupPath & "\Build\" & txtApp.Text
        ' The panel caption is cut to 20 characters plus "..." for long names.
        If txtApp.Text.Length > 20 Then
            pnlApp.Text = txtApp.Text.Substring(0, 20) & "..."
        Else
            pnlApp.Text = txtApp.Text & " Update"
        End If
        RefreshFolders(txtApp.Text)
    End Sub
    Dim currNode As TreeNode
    ''' <summary>
    ''' Copies a chosen folder, keeping its name, under the selected node. The root node has no Tag,
    ''' so its path is rebuilt by replacing the root caption with the build folder path; other nodes
    ''' use their Tag path.
    ''' </summary>
    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        If txtApp.Text = "" Then
            MsgBox("Please select an app before adding items.", MsgBoxStyle.Critical, "Developers do not know what the hell they are programming")
            Exit Sub
        End If
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            Dim sourceDir = FolderBrowserDialog1.SelectedPath
            Dim targetDir As String
            If currNode.Tag Is Nothing Then
                targetDir = currNode.Text.Replace((txtApp.Text & " - Root Version"), Application.StartupPath & "\Build\" & txtApp.Text)
            Else
                targetDir = currNode.Tag
            End If
            My.Computer.FileSystem.CopyDirectory(sourceDir, targetDir & "\" & Path.GetFileName(sourceDir))
            RefreshFolders(txtApp.Text)
        End If

    End Sub

    ''' <summary>
    ''' Copies each chosen file into the selected node's folder, first deleting any file of the same
    ''' name there.
    ''' </summary>
    Private Sub btnAddFile_Click(sender As Object, e As EventArgs) Handles btnAddFile.Click
        If txtApp.Text = "" Then
            MsgBox("Please select an app before adding items.", MsgBoxStyle.Critical, "For real you really should not be admin")
            Exit Sub
        End If

        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            For Each F In OpenFileDialog1.FileNames
                Dim sourceDir = F
                Dim targetDir As String
                If currNode.Tag Is Nothing Then
                    targetDir = currNode.Text.Replace((txtApp.Text & " - Root Version"), Application.StartupPath & "\Build\" & txtApp.Text)
                Else
                    targetDir = currNode.Tag
                End If
                If My.Computer.FileSystem.FileExists(targetDir & "\" & Path.GetFileName(F)) Then
                    My.Computer.FileSystem.DeleteFile(targetDir & "\" & Path.GetFileName(F))
                End If
                My.Computer.FileSystem.CopyFile(sourceDir, targetDir & "\" & Path.GetFileName(F))
            Next
            RefreshFolders(txtApp.Text)
        End If

    End Sub

    ''' <summary>
    ''' Nodes without a Tag (the root and "Access denied" placeholders) are refused. Folders are
    ''' deleted with all their contents and files one at a time, each after a Yes confirmation. The
    ''' tree is reloaded in every case.
    ''' </summary>
    Private Sub btnRemove_Click(sender As Object, e As EventArgs) Handles btnRemove.Click
        If txtApp.Text = "" Then
            MsgBox("Please select an app before removing items.", MsgBoxStyle.Critical, "Welcome to the Developers Room")
            Exit Sub
        End If

        If currNode.Tag Is Nothing Then
            MsgBox("Please select a folder or file that is not the root version folder.")
        Else
            If currNode.ImageIndex = 0 Then
                Dim response As DialogResult
                response = MessageBox.Show("Are you sure you want to delete the folder and all of its files and subfolders: " & currNode.Tag, "Cumulus Update Manager", MessageBoxButtons.YesNo)
                If response = DialogResult.Yes Then
                    My.Computer.FileSystem.DeleteDirectory(currNode.Tag, FileIO.DeleteDirectoryOption.DeleteAllContents)
                ElseIf response = DialogResult.No Then
                    MessageBox.Show("Action canceled.")
                End If

            End If
            If currNode.ImageIndex = 1 Then
                Dim response As DialogResult
                response = MessageBox.Show("Are you sure you want to delete the file stored at the following location: " & currNode.Tag, "Cumulus Update Manager", MessageBoxButtons.YesNo)
                If response = DialogResult.Yes Then
                    My.Computer.FileSystem.DeleteFile(currNode.Tag)
                ElseIf response = DialogResult.No Then
                    MessageBox.Show("Action canceled.")
                End If

            End If
        End If
        RefreshFolders(txtApp.Text)
    End Sub
    ''' <summary>
    ''' Sends a GET to the check action with appid and version, returning the raw packet list that
    ''' btnTestUpdate_Click parses.
    ''' </summary>
    Function GetAppData(ByVal appid As String, ByVal version As String) As String
        Dim request As System.Net.WebRequest = System.Net.WebRequest.Create("http://updates.example/products/updates/update.php?action=check&appid=" & appid & "&version=" & version)

        Dim response As System.Net.HttpWebResponse = request.GetResponse()
        Dim dataStream = response.GetResponseStream()
        Using reader = New StreamReader(dataStream)
            Return reader.ReadToEnd()
        End Using

    End Function


    ''' <summary>
    ''' Rebuilds lblNewVer from lblVersion, reading "N/A" as 0.0.0. From 1.4.2, Major gives 2.0.0,
    ''' Minor 1.5.0 and Build 1.4.3; from "N/A", Major gives 1.0.0. Any other text leaves the
    ''' version unchanged.
    ''' </summary>
    Private Sub txtVersionType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles txtVersionType.SelectedIndexChanged
        Dim currentVerParts = lblVersion.Text.Replace("N/A", "0.0.0").Split(".")
        Dim major = CInt(currentVerParts(0))
        Dim minor = CInt(currentVerParts(1))
        Dim build = CInt(currentVerParts(2))

        If txtVersionType.Text = "Major" Then
            major = major + 1
            minor = 0
            build = 0
        End If
        If txtVersionType.Text = "Minor" Then
            minor = minor + 1
            build = 0
        End If

        If txtVersionType.Text = "Build" Then
            build = build + 1
        End If
        Dim compositeInfo = major & "." & minor & "." & build
        lblNewVer.Text = compositeInfo
        xmetadata = SharedParams.currApp.xcode & "*" & compositeInfo
    End Sub

    ''' <summary>
    ''' Zips rootDir, splits the zip into packets and uploads each as active. It then removes the
    ''' previous version from the server and reloads. lblStatus.Text carries the zip path between
    ''' these steps, so the order of writes to it matters.
    ''' </summary>
    Private Sub btnPublish_Click(sender As Object, e As EventArgs) Handles btnPublish.Click
        Dim response As DialogResult
        response = MessageBox.Show("After publishing the application, run the Update Test to ensure the files are being installed to the correct directories and are working as expected. Do you wish to publish your new release to the update server?", "Cumulus Update Manager", MessageBoxButtons.YesNo)

        If response = DialogResult.Yes Then
            gbAppStruct.Enabled = False
            pnlApp.Enabled = False
            pnlAccount.Enabled = False
            TabPage2.Enabled = False
            ' The zip goes to <startup>\<app>\<app>_patch.zip, a folder beside Build rather than
            ' inside rootDir, so the archive is not zipped into itself.
            lblStatus.Text = buildDir & "\" & txtApp.Text & "\" & txtApp.Text & "_patch.zip"
            If Not My.Computer.FileSystem.DirectoryExists(buildDir & "\" & txtApp.Text) Then
                My.Computer.FileSystem.CreateDirectory(buildDir & "\" & txtApp.Text)
            End If
            ' Old packets and the old zip are cleared first: ZipFile.CreateFromDirectory fails
            ' when the target file exists, and stale packets would be uploaded along with the new
            ' ones.
            Dim allfiles() As String = Directory.GetFiles(Path.GetDirectoryName(lblStatus.Text), "*.cdxf")
            For Each strFile In allfiles
                My.Computer.FileSystem.DeleteFile(strFile, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
            Next
            If My.Computer.FileSystem.FileExists(lblStatus.Text) = True Then
                My.Computer.FileSystem.DeleteFile(lblStatus.Text)
            End If
            System.IO.Compression.ZipFile.CreateFromDirectory(rootDir, lblStatus.Text)
            Dim zipSize = GetFileSize(lblStatus.Text)
            Dim packetCount As Integer
            ' Archives of 1 GB or more, or over 50 MB, are refused, and the panels are enabled
            ' again before leaving.
            If zipSize.strType = "GB" Or zipSize.strType = "TB" Then
                MsgBox("File size is too large to upload to server. Current size after compression of new version is: " & zipSize.dblsize & zipSize.strType & ". Please split and re-upload the file.", MsgBoxStyle.Critical, "Oh no")
                gbAppStruct.Enabled = True
                pnlApp.Enabled = True
                pnlAccount.Enabled = True
                TabPage2.Enabled = True
                Exit Sub

            ElseIf zipSize.strType = "MB" Then
                If (zipSize.dblsize > 50) Then
                    MsgBox("File size is too large to upload to server. Current size after compression of new version is: " & zipSize.dblsize & zipSize.strType & ". Please split and re-upload the file.", MsgBoxStyle.Critical, "Oh no")
                    gbAppStruct.Enabled = True
                    pnlApp.Enabled = True
                    pnlAccount.Enabled = True
                    TabPage2.Enabled = True
                    Exit Sub

                End If
            End If


            ' Packets are about 0.5 MB each: 12.3 MB gives ceil(24.6) = 25 packets, 730 KB gives
            ' ceil(1.46) = 2, and anything under 1 KB gives one.
            If zipSize.strType = "MB" Then
                packetCount = Math.Ceiling(zipSize.dblsize / 0.5)
            End If
            If zipSize.strType = "KB" Then
                packetCount = Math.Ceiling(zipSize.dblsize / 500)
            End If
            If zipSize.strType = "Bytes" Then
                packetCount = 1
            End If

            SplitFile(lblStatus.Text, packetCount)

            Dim patchFile = lblStatus.Text


            Dim sourceApp = SharedParams.lstxApps.Find(Function(x) x.xproduct = txtApp.Text)
            ' Packets are uploaded in the order GetFiles returns them; each one carries its index
            ' in its header.
            Dim inputfilelist() As String = System.IO.Directory.GetFiles(Path.GetDirectoryName(lblStatus.Text), "*.cdxf")
            Dim i As Integer = 0
            For Each s As String In inputfilelist

                lblStatus.Text = "Publishing packet " & i + 1 & " of " & inputfilelist.Count
                Me.Refresh()

                Dim xdata = File.ReadAllText(s)
                PushAppData(sourceApp.xcode, xdata, "true")
                i = i + 1
            Next

            MsgBox("Application successfully uploaded to the update server. It is HIGHLY recommended that you run the test update procedure and examine the outcome before removing older versions of this application from the update server.", MsgBoxStyle.Information, "Focus on the bigger picture")
            gbAppStruct.Enabled = True
            pnlApp.Enabled = True
            pnlAccount.Enabled = True
            TabPage2.Enabled = True
            lblStatus.Text = patchFile
            ' lblVersion still holds the version that was current before this publish, so that
            ' version is removed; RefreshFolders then reads the new one from the server.
            RemoveApp(sourceApp.xcode, lblVersion.Text)
            RefreshFolders(txtApp.Text)
        ElseIf response = DialogResult.No Then
            MessageBox.Show("Action cancelled.")

        End If

    End Sub

    ''' <summary>
    ''' Downloads the packets of the version in lblVersion into the patch folder and decodes each
    ''' into the piece MergeFile expects, then merges them into the zip. Existing .zip files there
    ''' are deleted first.
    ''' </summary>
    Private Sub btnTestUpdate_Click(sender As Object, e As EventArgs) Handles btnTestUpdate.Click
        lblStatus.Text = buildDir & "\" & txtApp.Text & "\" & txtApp.Text & "_patch.zip"
        Dim originalPath As String = lblStatus.Text
        If Not My.Computer.FileSystem.DirectoryExists(buildDir & "\" & txtApp.Text) Then
            My.Computer.FileSystem.CreateDirectory(buildDir & "\" & txtApp.Text)
        End If
        Dim allfiles() As String = Directory.GetFiles(Path.GetDirectoryName(lblStatus.Text), "*.zip")
        For Each strFile In allfiles
            My.Computer.FileSystem.DeleteFile(strFile, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
        Next
        Dim appData As SharedParams.xApp = SharedParams.lstxApps.Find(Function(x) x.xproduct = txtApp.Text)
        Dim listData = GetAppData(appData.xcode, lblVersion.Text)
        Dim dataParts = listData.Split("@")
        Dim ct = 1
        For Each entry In dataParts
            If entry.Contains("|") Then
                lblStatus.Text = "Downloading packet " & ct & " of " & dataParts.Count
                Me.Refresh()
                Dim entryParts = entry.Split("*")
                ' Each "@"-separated record containing "|" is cut at the first "*". From the text
                ' before the "*", the part before "|" is split on ",", and its third field names
                ' the packet file. The whole text before the "*" is saved as the packet.
                Dim headerParts = entryParts(0).Split("|")
                Dim metadataParts = headerParts(0).Split(",")
                Dim writepath As String = (Path.GetDirectoryName(originalPath) & "\" & metadataParts(2))
                ' Names that resolve outside the patch folder, such as ones containing "..", are
                ' skipped.
                If Not IsInsideFolder(Path.GetDirectoryName(originalPath), writepath) Then
                    Continue For
                End If
                File.WriteAllText(writepath, (entryParts(0)))
                ct = ct + 1
            End If


        Next
        lblStatus.Text = buildDir & "\" & txtApp.Text & "\" & txtApp.Text & "_patch.zip"
        Dim allfiles2 = Directory.GetFiles(Path.GetDirectoryName(lblStatus.Text), "*.cdxf")
        Dim i = 1
        For Each entry In allfiles2

            lblStatus.Text = "Unpacking packet " & i & " of " & allfiles2.Count
            ' The text after the first "|" is the Base64 payload. It replaces the file, is
            ' decoded, and its characters map back to bytes through code page 1252, mirroring
            ' SplitFile.
            Dim contentParts = File.ReadAllText(entry).Split("|")
            File.WriteAllText(entry, contentParts(1), System.Text.Encoding.UTF8)
            Dim newFilePath = entry.Replace(".cdxf", "")
            Dim fileContents = Base64Decode(File.ReadAllText(entry))
            Dim bytes() As Byte
            bytes = System.Text.Encoding.GetEncoding(1252).GetBytes(fileContents)
            ' The piece is written under the packet path minus ".cdxf", which is where MergeFile
            ' looks for it.
            File.WriteAllBytes(newFilePath, bytes)
            i = i + 1
        Next
        lblStatus.Text = buildDir & "\" & txtApp.Text & "\" & txtApp.Text & "_patch.zip"
        mergeFolder = Path.GetDirectoryName(lblStatus.Text)
        MergeFile(mergeFolder)
    End Sub

    ''' <summary>
    ''' Compares full paths case-insensitively after forcing one trailing separator on the base, so
    ''' "C:\a\b" accepts "C:\a\b\x.zip" but not "C:\a\bc\x.zip".
    ''' </summary>
    Private Function IsInsideFolder(ByVal baseFolder As String, ByVal candidate As String) As Boolean
        Dim baseFull As String = Path.GetFullPath(baseFolder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim candidateFull As String = Path.GetFullPath(candidate)
        Return candidateFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click

        Dim loginForm = New frmLogin(False)
        loginForm.ShowDialog()

    End Sub

    ''' <summary>
    ''' Prompts for login on start unless a self-update was accepted in New.
    ''' </summary>
    Private Sub Form1_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        If Not boolUpdating Then
            Dim loginForm = New frmLogin(False)
            loginForm.ShowDialog()
        End If

    End Sub

    ''' <summary>
    ''' Removes the version in lblVersion from the server; only the exact reply "Success" is
    ''' reported as a success.
    ''' </summary>
    Private Sub btnRemoveApp_Click(sender As Object, e As EventArgs) Handles btnRemoveApp.Click
        Dim response As DialogResult
        response = MessageBox.Show("Are you sure you want to remove the current version of this app from the update database?", "Cumulus Update Manager", MessageBoxButtons.YesNo)

        If response = DialogResult.No Then
            MessageBox.Show("Action cancelled.")
            Exit Sub
        End If
        Dim appData As SharedParams.xApp = SharedParams.lstxApps.Find(Function(x) x.xproduct = txtApp.Text)
        Dim status As String = RemoveApp(appData.xcode, lblVersion.Text)
        If status = "Success" Then
            MsgBox("Application successfully removed")
        Else
            MsgBox("Failed to remove application")
        End If
        RefreshFolders(txtApp.Text)
    End Sub
    ''' <summary>
    ''' Sends a GET to the remove action with appid and version, returning the reply body.
    ''' </summary>
    Function RemoveApp(ByVal appid As String, ByVal version As String) As String
        Dim request As System.Net.WebRequest = System.Net.WebRequest.Create("http://updates.example/products/updates/update.php?action=remove&appid=" & appid & "&version=" & version)

        Dim response As System.Net.HttpWebResponse = request.GetResponse()
        Dim dataStream = response.GetResponseStream()
        Using reader = New StreamReader(dataStream)
            Return reader.ReadToEnd()
        End Using

    End Function
End Class
