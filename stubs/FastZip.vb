' Stand-in for the maker's wrapper Landaren.SharpZipLib.Zip.FastZip; it hands on to SharpZipLib's FastZip.
Namespace Landaren.SharpZipLib.Zip

    Public Class FastZip

        ''' <summary>Extracts the entries of zipFileName matching fileFilter ("" = all) into targetDirectory.</summary>
        Public Sub ExtractZip(ByVal zipFileName As String, ByVal targetDirectory As String, ByVal fileFilter As String)
            Dim inner As New Global.ICSharpCode.SharpZipLib.Zip.FastZip()
            inner.ExtractZip(zipFileName, targetDirectory, fileFilter)
        End Sub

    End Class

End Namespace
