''' <summary>
''' Holds process-wide shared state: the signed-in credentials, the raw app-list text from the
''' server, and that list parsed into xApp records.
''' </summary>
Public Class SharedParams
    Public Shared username As String
    Public Shared password As String
    Public Shared appData As String
    Public Structure xApp
        Dim xid As String
        Dim xvendor As String
        Dim xproduct As String
        Dim xcode As String
        Dim xcreatedat As String
        Dim xdisabled As String
    End Structure
    Public Shared currApp As xApp
    Public Shared lstxApps As List(Of xApp)
End Class
