Imports Xunit

''' <summary>The number and date rules the parsers rest on.</summary>
Public Class UtilsTests

    ''' <summary>
    ''' Each row pairs text as it appears on a page with the number it should give; the three "0"
    ''' rows require unreadable, empty and Nothing text to return zero rather than throw.
    ''' </summary>
    <Theory>
    <InlineData("1,234.50", "1234.5")>
    <InlineData("+0.47%", "0.47")>
    <InlineData("-2.5", "-2.5")>
    <InlineData("N/A", "0")>
    <InlineData("", "0")>
    <InlineData(Nothing, "0")>
    Public Sub ToNumber_ReadsPageNumbersAndNeverThrows(text As String, expected As String)
        ' Val reads only a period as the decimal point, so the expected "1234.5" is the same
        ' number whatever the current culture.
        Assert.Equal(CDec(Val(expected)), Utils.ToNumber(text))
    End Sub

    <Fact>
    Public Sub Dates_ReadAndWriteEachServicesFormat()
        ' Every service's format is read into the same day, and text that is not a date gives
        ' Date.MinValue instead of an exception.
        Assert.Equal(#1/2/2014#, Utils.FormatYahooDate("2014-01-02"))
        Assert.Equal(#1/2/2014#, Utils.FormatGoogleDate("2-Jan-14"))
        Assert.Equal("Jan+2,+2014", Utils.QueryGoogleDate(#1/2/2014#))
        Assert.Equal(Date.MinValue, Utils.FormatYahooDate("no date"))
        Assert.Equal(#1/18/2014#, Utils.ExpireDateToDate("14 JanPMSFT1418A-EP18"))
        Assert.Equal("2014-01", Utils.ConvertExpireDateToYahooFrmat("Jan 14"))
        Assert.Equal(New Date(2014, 1, 17, 21, 0, 0, DateTimeKind.Utc), Utils.FromGoogleDate("20140117", "210000"))
    End Sub

End Class
