''' <summary>
''' Pins, by exact strings, the shown and masked license key and the customer number without its
''' spaces and prefix.
''' </summary>
Public Class FormattingTests

    <Theory>
    <InlineData("ABCDEFGHIJKLMNOPQRST", "ABCD-EFGH-IJKL-MNOP-QRST", "ABCD-EFGH-XXXX-XXXX-XXST")>
    <InlineData("ABCDEFGHIJKLMN", "ABCD-EFGH-IJKL", "ABCD-EFGH-XXXX")>
    <InlineData("", "", "")>
    Public Sub FormatCode_ShowsCompleteBlocks(licenseKey As String, formatted As String, hidden As String)
        ' The 14-character key keeps only its three complete blocks, so its trailing MN is
        ' dropped.
        Assert.Equal(formatted, HelpersLicenseForm.Formatting.FormatCode(licenseKey))
        Assert.Equal(hidden, HelpersLicenseForm.Formatting.FormatCodeHidden(licenseKey))
    End Sub

    <Fact>
    Public Sub CustomerNumberWithoutPrefix_DropsSpacesAndPrefix()
        Assert.Equal("123", HelpersLicenseForm.CustomerNumberWithoutPrefix("7107 - 123"))
    End Sub

End Class
