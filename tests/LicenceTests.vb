Imports Reports

''' <summary>The licence rules of Common.vb, through its own Encrypt and Decrypt.</summary>
Public Class LicenceTests

    ' Customer 000123, expires 2020-01-01, 50 staff, reporting flag on, created 2020-01-02: refused on every date,
    ' first as created in the future, then as expired.
    Public Const ExpiredKeyText As String = "000123" & "200101" & "000050" & "000001" & "200102"

    <Fact>
    Public Sub EncryptionRoundTripsThirtyCharactersInSixtyFourHexDigits()
        Dim Key As String = Common.Encrypt(ExpiredKeyText)
        Assert.Equal(64, Key.Length)
        Assert.Matches("^[0-9A-F]{64}$", Key)
        Assert.Equal(ExpiredKeyText, Common.Decrypt(Key))
        Assert.ThrowsAny(Of Exception)(Function() Common.Decrypt("Z" & Key.Substring(1)))
    End Sub

    <Theory>
    <InlineData("000123" & "281231" & "000050" & "000001" & "291231")> ' created in the future, after its expiry
    <InlineData("500000" & "291231" & "000050" & "000001" & "190101")> ' customer number in the refused range
    <InlineData("000123" & "291231" & "000050" & "000201" & "190101")> ' a flag above 1
    <InlineData("000123" & "291231" & "000050" & "00 001" & "190101")> ' a space
    <InlineData("000123" & "291231" & "0000A0" & "000001" & "190101")> ' not numeric
    <InlineData("000123" & "291331" & "000050" & "000001" & "190101")> ' no such expiry date
    Public Sub RefusesEachFaultyKey(ByVal KeyText As String)
        Assert.False(Common.IsValidLicenseKey(Common.Encrypt(KeyText)))
    End Sub

    <Fact>
    Public Sub RefusesKeysOfWrongLengthOrThatDoNotDecrypt()
        Assert.False(Common.IsValidLicenseKey(Common.Encrypt(ExpiredKeyText).Substring(2)))
        Assert.False(Common.IsValidLicenseKey(New String("0"c, 64)))
        Assert.False(Common.IsValidLicenseKey(New String("Z"c, 64)))
    End Sub

    <Fact>
    Public Sub ReadsTheFieldsOfAKey()
        Dim Key As String = Common.Encrypt(ExpiredKeyText)
        Assert.Equal("C000123", Common.GetCustomerIDFromLicenseKey(Key))
        Assert.Equal(50L, Common.GetStaffLimitFromLicenseKey(Key))
        Assert.Equal(#1/1/2020#, Common.GetExpirationDateFromLicenseKey(Key))
        Assert.Equal(#1/2/2020#, Common.GetCreationDateFromLicenseKey(Key))
        Assert.Equal("000001", Common.GetFeaturesFromLicenseKey(Key))
        Assert.True(Common.HasReportingFeature(Key))
        Assert.False(Common.HasReportingFeature(Common.Encrypt(ExpiredKeyText.Replace("000001", "000010"))))
    End Sub
End Class
