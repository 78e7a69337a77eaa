Imports Microsoft.Win32
Imports Xunit

Public Class GeneralTests

    ''' <summary>
    ''' xUnit makes a new instance for every test, so the tag table is built again before each one.
    ''' GetExifValueFromCode depends on that table, as the KeyNotFoundException test shows.
    ''' </summary>
    Public Sub New()
        General.InitializeExifTags()
    End Sub

    <Fact>
    Public Sub ExifCodesAreDecodedByTagName()
        ' Under the Exif standard, 0x9208 is LightSource, 0x9209 is Flash and 0x8822 is
        ' ExposureProgram. A code listed in a tag's table is turned into its text.
        Assert.Equal("Daylight", General.GetExifValueFromCode(&H9208, "1"))
        Assert.Equal("Flash fired, compulsory flash mode", General.GetExifValueFromCode(&H9209, "9"))
        Assert.Equal("reserved", General.GetExifValueFromCode(&H9209, "2"))
        ' ExposureProgram has the program table; ApertureValue is a number and stays as it is.
        Assert.Equal("Aperture priority", General.GetExifValueFromCode(&H8822, "3"))
        Assert.Equal("2.8", General.GetExifValueFromCode(&H9202, "2.8"))
    End Sub

    <Fact>
    Public Sub UnlistedAndBlankExifCodes()
        ' A code that the tag's table doesn't list comes back as it is.
        Assert.Equal("4", General.GetExifValueFromCode(&HA406, "4"))
        ' A code made only of whitespace comes back as an empty string, not as the spaces.
        Assert.Equal("", General.GetExifValueFromCode(&H9208, "  "))
    End Sub

    <Fact>
    Public Sub TagNumberMissingFromExifTagsThrows()
        ' A tag number missing from the table makes the lookup throw, instead of the code being
        ' returned unchanged.
        Assert.Throws(Of KeyNotFoundException)(Function() General.GetExifValueFromCode(&H7FFF, "1"))
    End Sub

    <Fact>
    Public Sub FractionsAreReduced()
        ' ToString reduces by the common divisor, so 6/4 gives "3/2". A denominator of 1 after
        ' reducing shows only the numerator (10/5 gives "2"), and so does a zero denominator (5/0
        ' gives "5").
        Assert.Equal("3/2", New UFraction(6, 4).ToString)
        Assert.Equal("5", New UFraction(5, 0).ToString)
        Assert.Equal("2", New UFraction(10, 5).ToString)
        Assert.Equal("0", New UFraction(0, 7).ToString)
    End Sub

    <Fact>
    Public Sub EnglishPhrasesAreReadAndTheFreeEditionForcesEnglish()
        ' The stored language is "de", yet Lang must read "en", because the free edition forces
        ' English. The Finally block removes the value so that later runs start without it.
        Main.SetRegValue(Registry.CurrentUser, "Software\Landaren\uMark 5", "Lang", "de")
        Try
            General.ReadLanguage()
            Assert.Equal("en", General.Lang)
            Assert.Equal("Set Auto Load", General.Phrases("334"))
            Assert.Equal("Add Images", General.Phrases("7"))
        Finally
            Main.DeleteRegValue(Registry.CurrentUser, "Software\Landaren\uMark 5", "Lang")
        End Try
    End Sub

    <Fact>
    Public Sub DateMacrosBecomeDotNetFormats()
        ' %d, %m and %Y become dd, MM and yyyy, and likewise %y, %H and %M become yy, HH and mm.
        Assert.Equal("dd-MM-yyyy", Main.GetDateFormatFromMacro("%d-%m-%Y"))
        Dim taken As New Date(2024, 3, 7, 14, 5, 9)
        ' The trailing "h" must come out literally. A bare h in a .NET format is the 12-hour hour,
        ' which would print 2 here, so the converter has to keep literal text out of the format
        ' codes.
        Assert.Equal("07/03/24 14:05 h", taken.ToString(Main.GetDateFormatFromMacro("%d/%m/%y %H:%M h"), Globalization.CultureInfo.InvariantCulture))
    End Sub
End Class
