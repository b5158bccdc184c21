Imports System.IO
Imports System.Text
Imports Resources

Namespace lorravik
''' <summary>
''' Asks a web service for the newest release of an app code, then downloads that release into a
''' folder. The download comes as text records: they are saved, Base64-decoded into part files, and
''' joined into one file whose path is exposed afterwards.
''' </summary>
Public Class CumulusUpdate

    ''' <summary>
    ''' Holds one parsed release record from the version lookup. Only Version is read after parsing.
    ''' </summary>
    Private Structure UpdateEntry
        Dim UpdateCode As String
        Dim FileName As String
        Dim Version As String
        Dim Source As String
    End Structure

    ''' <summary>
    ''' These fields start at the GetText6 value, which the class uses as its "no value" sentinel.
    ''' downloadUpdate compares against it to detect a failed lookup.
    ''' </summary>
    Private webpageVersion As String = StringTable.GetText6()
    Private appCode As String = StringTable.GetText6()
    Private CumulusZippedPath As String = StringTable.GetText6()

    ''' <summary>
    ''' Does a blocking web request while it is constructed. A WebException during the request
    ''' leaves webpageVersion at the sentinel rather than throwing.
    ''' </summary>
    Public Sub New(xcode As String)
        webpageVersion = LookupVersionInFileContent(xcode)
        appCode = xcode
    End Sub
    Public Function returnCurrentWebVersion()
        Return webpageVersion
    End Function
    Public Function returnZipFilePath()
        Return CumulusZippedPath
    End Function
    ''' <summary>
    ''' Returns a status text and does not throw for download errors. When lblStatus is passed, frm
    ''' must be passed too, because every progress update calls frm.Refresh().
    ''' </summary>
    Public Function downloadUpdate(destinationFolder As String, Optional ByRef lblStatus As Label = Nothing, Optional ByRef frm As Form = Nothing) As String
        Dim strAns As String = StringTable.GetText38()
        If lblStatus IsNot Nothing Then
            lblStatus.Text = StringTable.GetText39()
            frm.Refresh()
        End If
        ' Stops early if the version lookup failed or no app code is set, so no files in
        ' destinationFolder get deleted or overwritten.
        If webpageVersion = StringTable.GetText6() Or appCode = StringTable.GetText6() Then
            If lblStatus IsNot Nothing Then
                lblStatus.Text = strAns
                frm.Refresh()
            End If
            Return (strAns & StringTable.GetText40())
        End If
        Try
            strAns = DownloadFiles(appCode, webpageVersion, destinationFolder, lblStatus, frm)
        Catch ex As Exception
            strAns = StringTable.GetText41() & ex.ToString
        End Try

        Return strAns
    End Function
    ''' <summary>
    ''' Splits the response into "@" records. Records that contain the GetText7 text are split on
    ''' "*", and each must have at least three fields: 0 is the file name, 1 the source and 2 the
    ''' version.
    ''' </summary>
    Private Function LookupVersionInFileContent(appCode As String) As String
        Dim strAns As String = StringTable.GetText6()

        Dim strFile As String = LoadUpdateRelease(appCode)
        ' A response of five characters or fewer, including the empty string returned on
        ' WebException, is treated as no release, and the sentinel is returned.
        If (strFile.Length > 5) Then
            Dim HoldVersionList As List(Of UpdateEntry) = New List(Of UpdateEntry)
            Dim arrRelease As String() = strFile.Split("@"c)
            Dim arrUnique As New List(Of String)
            Dim tempName As String
            For Each R In arrRelease
                If R.Contains(StringTable.GetText7()) Then
                    Dim arrRDelimited As String() = R.Split("*"c)
                    tempName = arrRDelimited(1) & StringTable.GetText7() & arrRDelimited(2)
                    ' Records with the same source and version are kept once. The first one seen
                    ' wins.
                    If arrUnique.Contains(tempName) = False Then
                        arrUnique.Add(tempName)
                        Dim myVersion As UpdateEntry = New UpdateEntry
                        myVersion.FileName = arrRDelimited(0)
                        myVersion.UpdateCode = appCode
                        myVersion.Version = arrRDelimited(2)
                        myVersion.Source = arrRDelimited(1)
                        HoldVersionList.Add(myVersion)
                    End If
                End If
            Next
            ' The result is the version of the last unique record in server order. No versions are
            ' compared, so the server must list the newest one last.
            Dim I As Int32 = HoldVersionList.Count - 1
            If I >= 0 Then strAns = HoldVersionList(I).Version
        End If

        Return strAns
    End Function
    Private Function LoadUpdateRelease(appCode As String) As String
        Dim strURL As String = StringTable.GetText42()
        Dim strQuery As String = StringTable.GetText15() & appCode
        Dim objW, myURL As String
        myURL = strURL + strQuery
        Dim webRequest As System.Net.HttpWebRequest
        webRequest = System.Net.HttpWebRequest.Create(myURL)
        Dim webResponse As System.Net.HttpWebResponse
        Try
            ' Only WebException is caught, and it becomes an empty result. Any other error reaches
            ' the constructor.
            webResponse = webRequest.GetResponse()
        Catch ex As System.Net.WebException
            Return ""
        End Try
        Dim receiveStream As System.IO.Stream
        receiveStream = webResponse.GetResponseStream()
        Using receiveSR As New System.IO.StreamReader(receiveStream)
            objW = receiveSR.ReadToEnd()
        End Using
        Return objW
    End Function
    Private Function DownloadFiles(appCode As String, versionAvailable As String, destinationFolder As String, Optional ByRef lblStatus As Label = Nothing, Optional ByRef frm As Form = Nothing) As String

        Dim tmpDir As String = destinationFolder
        ' Before the download starts, this deletes every file in the folder that matches the
        ' GetText43 pattern, permanently and without a recycle bin.
        Dim files = Directory.GetFiles(tmpDir, StringTable.GetText43())
        For Each f In files
            My.Computer.FileSystem.DeleteFile(f, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
        Next

        Dim strFile As String = GetUpdateFiles(appCode, versionAvailable)

        Dim arrFile As String() = strFile.Split("@"c)
        Dim strSaveData As String
        Dim intCounter As Integer = 1
        Dim strFileSaveName As String

        For Each F In arrFile

            ' Only "@" records that contain the GetText2 text are saved. The progress total uses
            ' arrFile.Count, which also counts records that are skipped.
            If F.Contains(StringTable.GetText2()) Then
                If lblStatus IsNot Nothing Then
                    lblStatus.Text = StringTable.GetText44() & intCounter & StringTable.GetText45() & arrFile.Count
                    frm.Refresh()
                End If
                ' The text before the first "*" is saved whole. Its first "|" field is split on
                ' "," and item 2 is the target file name.
                strSaveData = F.Split("*"c)(0)
                Dim arrHeadFields As String() = strSaveData.Split("|"c)
                Dim arrDetails As String() = arrHeadFields(0).Split(","c)
                strFileSaveName = tmpDir & StringTable.GetText46() & arrDetails(2)
                ' Checks the target before writing, so a name containing ".." or a rooted path
                ' that would land outside tmpDir aborts the whole download.
                If Not IsInsideFolder(tmpDir, strFileSaveName) Then
                    Throw New IOException("Invalid update file name: " & arrDetails(2))
                End If
                File.WriteAllText(strFileSaveName, strSaveData)
                intCounter += 1

            End If
        Next

        Dim files2 = Directory.GetFiles(tmpDir, StringTable.GetText47())
        Dim intCounter2 As Integer = 1
        For Each f In files2
            If lblStatus IsNot Nothing Then
                lblStatus.Text = StringTable.GetText48() & intCounter2 & StringTable.GetText45() & files2.Count
                frm.Refresh()
            End If
            Dim encodedString As String
            encodedString = File.ReadAllText(f)
            ' The rewritten file keeps only the text between the first and second "|". That text
            ' must be Base64, or DecodeFromBase64 throws FormatException.
            Dim arrContent As String() = encodedString.Split("|"c)
            File.WriteAllText(f, arrContent(1), Encoding.UTF8)

            Dim strFileSource As String
            ' The decoded output goes to the same path with GetText49 replaced by GetText50.
            ' unzipFile later picks up these output files.
            strFileSource = f.Replace(StringTable.GetText49(), StringTable.GetText50())
            Dim strDecodedContent As String
            strDecodedContent = DecodeFromBase64(File.ReadAllText(f))
            ' The Base64 bytes are read as UTF-8 text and then re-encoded as code page 1252. The
            ' written bytes match the originals only for characters that both encodings map.
            Dim bytes() As Byte = System.Text.Encoding.GetEncoding(1252).GetBytes(strDecodedContent)
            File.WriteAllBytes(strFileSource, bytes)
            intCounter2 += 1
        Next

        If lblStatus IsNot Nothing Then
            lblStatus.Text = StringTable.GetText51()
            frm.Refresh()
        End If

        unzipFile(tmpDir)

        Return StringTable.GetText1()
    End Function
    Private Function IsInsideFolder(folder As String, candidate As String) As Boolean
        Dim basePath As String = Path.GetFullPath(If(String.IsNullOrEmpty(folder), ".", folder)).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim fullPath As String = Path.GetFullPath(candidate)
        Return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase) AndAlso fullPath.Length > basePath.Length
    End Function
    Private Function DecodeFromBase64(strInputString As String) As String

        Dim BinaryData As Byte() = System.Convert.FromBase64String(strInputString)
        Return System.Text.Encoding.UTF8.GetString(BinaryData)

    End Function
    Private Function unzipFile(zipPath As String) As Boolean
        Dim result As Boolean = False
        'create a new filestream needed to open the split zip
        Dim strCurrentFile As String = StringTable.GetText3()
        ' Part files are appended in the order Directory.GetFiles returns them. The group key is
        ' the name up to the first GetText53 character.
        Dim zippedFileParts As String() = Directory.GetFiles(zipPath, StringTable.GetText52())
        Dim fs As FileStream = Nothing
        Dim strPreviousFile As String = StringTable.GetText3()
        For Each zFile As String In zippedFileParts
            Dim strFile As String = Path.GetFileNameWithoutExtension(zFile)
            Dim strCpFileName As String = strFile.Substring(0, strFile.IndexOf(Convert.ToChar(StringTable.GetText53())))
            Dim strExtension As String = Path.GetExtension(strFile)
            ' A new output file starts whenever the key changes. OpenOrCreate writes from the
            ' start of an existing file without truncating it first.
            If Not strPreviousFile.Equals(strCpFileName) Then
                If Not fs Is Nothing Then
                    fs.Flush()
                    fs.Close()
                End If
                ' The extension is taken from the name with its last extension already removed. So
                ' a part named a.ext.p1 gives ".ext" for the joined file.
                strCurrentFile = zipPath & StringTable.GetText46() & strCpFileName & strExtension
                fs = New FileStream(strCurrentFile, FileMode.OpenOrCreate, FileAccess.Write)
            End If
            'counter to track data length after reading
            Dim len As Integer = 0
            'set the buffer (1KB)
            Dim buffer(1023) As Byte
            'create a filestream to read in the file part
            Dim fsRead As FileStream = New FileStream(zFile, FileMode.OpenOrCreate, FileAccess.Read)
            'read from the input stream in 1KB chunks
            'and write to output stream
            len = fsRead.Read(buffer, 0, 1024)
            Do While len > 0
                'write a chunk of 1KB
                fs.Write(buffer, 0, len)
                'read the next chunk
                len = fsRead.Read(buffer, 0, 1024)
            Loop
            'close the input stream
            fsRead.Close()
            'delete the file part
            File.Delete(zFile)
            ' Also deletes the matching downloaded text file, whose path is found by reversing the
            ' GetText49/GetText50 swap.
            File.Delete(zFile.Replace(StringTable.GetText50(), StringTable.GetText49()))
            'next input file path
            strPreviousFile = strCpFileName
        Next
        'close the output file
        fs.Close()
        ' Only the last joined file is recorded. returnZipFilePath gives the empty sentinel until
        ' a download has completed.
        CumulusZippedPath = strCurrentFile
        ' This value is never set to True, so callers should check returnZipFilePath instead.
        Return result
    End Function
    Private Function GetUpdateFiles(appCode As String, _updaterVersion As String) As String
        Dim strUrl As String = StringTable.GetText54()
        Dim urlQuery As String = StringTable.GetText15() & appCode & StringTable.GetText55() & _updaterVersion
        Dim myURL As String
        Dim objW As String

        myURL = strUrl + urlQuery
        Dim webRequest As System.Net.HttpWebRequest
        webRequest = System.Net.HttpWebRequest.Create(myURL)
        Dim webResponse As System.Net.HttpWebResponse
        ' Network errors here are not caught locally. They reach downloadUpdate's catch and come
        ' back as its returned text.
        webResponse = webRequest.GetResponse()
        Dim receiveStream As System.IO.Stream
        receiveStream = webResponse.GetResponseStream()
        Using receiveSR As New System.IO.StreamReader(receiveStream)
            objW = receiveSR.ReadToEnd()
        End Using
        Return objW
    End Function
End Class
End Namespace
