Imports System.Configuration
Imports System.Net
Imports System.Reflection

' The stand-in server, started once in this process, and what the tests ask it directly.
Public Module StandIn
    Private ReadOnly server As New Lazy(Of HttpListener)(AddressOf StandInServer.Start)
    Private ReadOnly serverAddress As String = ConfigurationManager.AppSettings("StandInServer")

    Public Sub Start()
        Dim started As HttpListener = server.Value
    End Sub

    Public Function Ask(pathAndQuery As String, Optional form As String = Nothing) As String
        Start()
        Using client As New WebClient With {.Encoding = Text.Encoding.UTF8}
            Dim address As String = ConfigurationManager.AppSettings("StandInServer") & pathAndQuery
            Return If(form Is Nothing, client.DownloadString(address), client.UploadString(address, form))
        End Using
    End Function

    ' Sends the programs' requests to another address; Nothing sends them to the stand-in again.
    ' (Mono builds the appSettings at each call from the config it read once: that one is changed.)
    Public Sub PointAt(other As String)
        Dim system As Object = GetType(ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Dim config = DirectCast(system.GetType().GetProperty("Configuration", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(system), Configuration)
        config.AppSettings.Settings("StandInServer").Value = If(other, serverAddress)
    End Sub

    ' The versions of an app on the update server, oldest first.
    Public Function Versions(appid As String) As String()
        Return Ask("products/updates/update.php?action=info&appid=" & appid).Split("@"c).Where(Function(entry) entry.Contains("|")).Select(Function(entry) entry.Split("*"c)(2)).ToArray()
    End Function

    ' Leaves on the update server only the given version of an app (a one-byte packet), or none.
    Public Sub Publish(appid As String, version As String)
        For Each old In Versions(appid)
            Ask("products/updates/update.php?action=remove&appid=" & appid & "&version=" & old)
        Next
        If version Is Nothing Then Return
        Ask("products/updates/update.php?action=push", "appid=" & appid & "&username=demo.user&isactive=true&newversion=" & version &
            "&xdata=" & appid & "*" & version & "*" & appid & "_patch*00000.zip@¬AA==")
    End Sub
End Module
