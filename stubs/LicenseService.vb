' Stand-in for the maker's licence server client (Landaren.LicenseService), which cannot be had here: it always refuses.
Namespace Landaren

    Public Class LicenseService

        ''' <summary>Always False: no licence server is reachable, so every key is refused.</summary>
        Public Function Validate(ByVal ClientName As String, ByVal LicenseKey As String) As Boolean
            Return False
        End Function

    End Class

End Namespace
