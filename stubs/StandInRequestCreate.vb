' Stand-in network: registered in the programs' config (system.net/webRequestModules) off Windows,
' it sends every http and https request to the stand-in server (appSettings "StandInServer"),
' keeping path and query.
Imports System.Configuration
Imports System.Net
Imports System.Reflection

Public Class StandInRequestCreate
    Implements IWebRequestCreate

    Public Function Create(uri As Uri) As WebRequest Implements IWebRequestCreate.Create
        Dim target As New Uri(ConfigurationManager.AppSettings("StandInServer").TrimEnd("/"c) & uri.PathAndQuery)
        ' The framework's own http module is cleared from the config, so build the request directly.
        Return CType(Activator.CreateInstance(GetType(HttpWebRequest), BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Object() {target}, Nothing), HttpWebRequest)
    End Function
End Class
