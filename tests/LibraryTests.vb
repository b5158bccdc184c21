Imports System.IO
Imports System.Net
Imports System.Threading.Tasks
Imports lorravik
Imports System.Windows.Forms
Imports Xunit

' The library against the stand-in server, whose licence service refuses everything.
Public Class LibraryTests
    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so StandIn.Start runs before every
    ''' test.
    ''' </summary>
    Public Sub New()
        StandIn.Start()
    End Sub

    <Fact>
    Public Sub CountCharacterCountsEachOccurrence()
        Dim licence As New services("demo.user", "demo.pass", "ALPHA01", True)
        ' The text holds three '|', so the count is 3; an empty string gives 0.
        Assert.Equal(3, licence.CountCharacter("a*b|c*d|e|", "|"c))
        Assert.Equal(0, licence.CountCharacter("", "|"c))
    End Sub

    <Fact>
    Public Sub LicenceCheckIsRefusedWithTheServersAnswer()
        ' strMessages is shared, so it is cleared first; the "0" checked next can then only come
        ' from this licence check.
        services.strMessages = Nothing
        Dim details As services.UserLicense = New services("demo.user", "demo.pass", "ALPHA01", True).ReturnLicenseDetails()
        Assert.False(details.gotLicense)
        Assert.Equal("0", services.strMessages)

        ' The constructor with False shows the server's "0" in a dialog, which Dialogs answers
        ' with OK. Seen is checked inside the Using, while the Dialogs is still alive.
        Using dialogs As New Dialogs(Dialogs.Click(DialogResult.OK))
            Dim shown As New services("demo.user", "demo.pass", "ALPHA01", False)
            Assert.Equal({"0"}, dialogs.Seen)
        End Using
    End Sub

    <Fact>
    Public Sub TrialIsRefusedAndTheSessionCloses()
        Dim licence As New services("demo.user", "demo.pass", "ALPHA01", True)
        Assert.False(licence.ActivateTrial())
        Assert.NotEqual("0", services.strMessages)
        Assert.NotEmpty(services.strMessages)
        Assert.True(licence.CloseLicenseSession())
    End Sub

    <Fact>
    Public Sub UpdateCheckFindsNoVersionAndDownloadsNothing()
        ' A fresh random folder, so the emptiness check at the end sees only what downloadUpdate
        ' wrote.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Dim update As New CumulusUpdate("ALPHA01")
        Assert.Equal("N/A", update.returnCurrentWebVersion())
        Dim answer As String = update.downloadUpdate(folder)
        Assert.NotEqual("Success!", answer)
        Assert.NotEmpty(answer)
        Assert.Empty(Directory.GetFileSystemEntries(folder))
    End Sub

    <Fact>
    Public Sub UpdateCheckFindsNoVersionWhenTheServiceIsDownOrAnswersWithoutOne()
        ' The same address the manager tests use for a server that is down.
        Dim down As New HttpListener()
        down.Prefixes.Add("http://127.0.0.1:18081/")
        down.Start()
        ' Answers just the first request, with a plain error page instead of the data the library
        ' expects.
        Dim answering = Task.Run(Sub()
                                     Dim context = down.GetContext()
                                     Dim page = Text.Encoding.UTF8.GetBytes("Service Unavailable")
                                     context.Response.OutputStream.Write(page, 0, page.Length)
                                     context.Response.Close()
                                 End Sub)
        Try
            StandIn.PointAt("http://127.0.0.1:18081/")
            ' An error page, then nothing listening.
            Assert.Equal("N/A", New CumulusUpdate("ALPHA01").returnCurrentWebVersion())
            ' After Stop nothing listens at that port, so the second check meets a refused
            ' connection rather than an error page.
            down.Stop()
            Assert.Equal("N/A", New CumulusUpdate("ALPHA01").returnCurrentWebVersion())
        Finally
            StandIn.PointAt(Nothing)
            down.Close()
        End Try
        ' Waiting after the Try surfaces any exception from the answering task as a test failure.
        answering.Wait()
    End Sub
End Class
