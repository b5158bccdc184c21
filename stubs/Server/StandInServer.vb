' Stand-in for the servers on this machine: the update manager's sign-in and update server, and the
' maker's licence and update service, which refuses every request ("0") and knows none of its
' addresses. Accounts and apps come from accounts.txt; published packets are kept in memory.
Imports System.Collections.Generic
Imports System.Configuration
Imports System.IO
Imports System.Linq
Imports System.Net
Imports System.Text
Imports System.Threading

Public Module StandInServer
    Private Class StoredVersion
        Public AppId As String
        Public Version As String
        Public Created As String
        Public IsActive As String
        Public Packets As New List(Of String)
    End Class

    Private ReadOnly versions As New List(Of StoredVersion)

    Sub Main()
        Start()
        Console.WriteLine("Stand-in server listening at " & ConfigurationManager.AppSettings("StandInServer"))
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ' Listens at the config's StandInServer address and answers on a background thread.
    Public Function Start() As HttpListener
        Dim listener As New HttpListener()
        listener.Prefixes.Add(ConfigurationManager.AppSettings("StandInServer"))
        listener.Start()
        Dim worker As New Thread(Sub()
                                     While listener.IsListening
                                         Dim context As HttpListenerContext = listener.GetContext()
                                         Dim answer As Byte() = Encoding.UTF8.GetBytes(Respond(context.Request))
                                         context.Response.ContentType = "text/plain; charset=utf-8"
                                         context.Response.ContentLength64 = answer.Length
                                         context.Response.OutputStream.Write(answer, 0, answer.Length)
                                         context.Response.Close()
                                     End While
                                 End Sub)
        worker.IsBackground = True
        worker.Start()
        Return listener
    End Function

    Private Function Respond(request As HttpListenerRequest) As String
        Dim query = request.QueryString
        SyncLock versions
            Select Case request.Url.AbsolutePath
                Case "/app/api.php"
                    If query("type") = "get" AndAlso query("dataReq") = "auth" Then
                        Return If(Accounts().Contains(query("username") & "*" & query("password")), "1", "0")
                    ElseIf query("type") = "getApps" AndAlso query("dataReq") = "applist" Then
                        Return String.Concat(Accounts().Where(Function(line) line.Split("*"c).Length = 7 AndAlso line.StartsWith(query("username") & "*")).Select(Function(line) line.Substring(line.IndexOf("*"c) + 1) & "|"))
                    End If
                Case "/products/updates/update.php"
                    Select Case query("action")
                        Case "push"
                            Return Push(New StreamReader(request.InputStream, Encoding.UTF8).ReadToEnd())
                        Case "info"
                            Return String.Join("@", versions.Where(Function(v) v.AppId = query("appid")).Select(Function(v) v.Created & "*" & v.IsActive & "*" & v.Version & "*" & v.Packets.Count & "|"))
                        Case "check"
                            Dim found = versions.Find(Function(v) v.AppId = query("appid") AndAlso v.Version = query("version"))
                            Return If(found Is Nothing, "", String.Join("@", found.Packets.OrderBy(Function(p) p, StringComparer.Ordinal).Select(Function(p) query("appid") & "," & query("version") & "," & p)))
                        Case "remove"
                            Return If(versions.RemoveAll(Function(v) v.AppId = query("appid") AndAlso v.Version = query("version")) > 0, "Success", "Failed")
                    End Select
            End Select
        End SyncLock
        Return "0"
    End Function

    ' The form, URL-encoded as its content type says: appid, username, xdata, isactive, newversion,
    ' with xdata as CODE*VERSION*NAME*NNNNN.ext@¬BASE64.
    Private Function Push(body As String) As String
        Dim form As New Dictionary(Of String, String)
        For Each pair In body.Split("&"c)
            Dim eq As Integer = pair.IndexOf("="c)
            If eq > 0 Then form(pair.Substring(0, eq)) = WebUtility.UrlDecode(pair.Substring(eq + 1))
        Next
        Dim cut As Integer = form("xdata").IndexOf("@¬")
        Dim meta As String() = form("xdata").Substring(0, cut).Split("*"c)
        Dim stored = versions.Find(Function(v) v.AppId = form("appid") AndAlso v.Version = form("newversion"))
        If stored Is Nothing Then
            stored = New StoredVersion With {.AppId = form("appid"), .Version = form("newversion"), .IsActive = form("isactive"), .Created = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")}
            versions.Add(stored)
        End If
        stored.Packets.Add(meta(2) & "¬" & meta(3) & ".cdxf|" & form("xdata").Substring(cut + 2))
        Return "Success"
    End Function

    Private Function Accounts() As String()
        Return File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "accounts.txt")).Where(Function(line) Not line.StartsWith("#")).ToArray()
    End Function
End Module
