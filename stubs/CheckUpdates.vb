' Stand-in for the maker's update-service client (Landaren.CheckUpdates), which is not available here.
Imports System.Configuration
Imports System.Net

Namespace Landaren

    Public Class CheckUpdates

        Private Const DefaultServiceUrl As String = "http://localhost:8080/version"

        ''' <summary>Asks the update service (appSettings "UpdateServiceUrl", else http://localhost:8080/version)
        ''' for the latest version of Product and returns its reply trimmed, e.g. "5.9". Errors propagate.</summary>
        Public Function GetLatestVersion(ByVal Product As String) As String
            Dim serviceUrl As String = ConfigurationManager.AppSettings("UpdateServiceUrl")
            If String.IsNullOrWhiteSpace(serviceUrl) Then serviceUrl = DefaultServiceUrl
            serviceUrl = serviceUrl.Trim()
            Dim separator As String = If(serviceUrl.Contains("?"), "&", "?")
            Dim requestUrl As String = serviceUrl & separator & "product=" & Uri.EscapeDataString(If(Product, ""))
            Using client As New WebClient()
                Return client.DownloadString(requestUrl).Trim()
            End Using
        End Function

    End Class

End Namespace
