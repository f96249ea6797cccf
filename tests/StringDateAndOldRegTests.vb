Imports AlveNo.Secure

Public Class StringDateAndOldRegTests

    <Fact>
    Public Sub DatesAndStringsSurviveTheRoundTrip()
        Dim d As New Date(2026, 12, 15, 17, 35, 56)
        ' The fields are packed as year, day, month, second, hour, minute: 2026, 15, 12, 56, 17,
        ' 35.
        Assert.Equal("20261512561735", c_StringDate.dateToString(d))
        Assert.Equal(d, c_StringDate.StringToDate(c_StringDate.dateToString(d)))
        ' Text that does not parse gives Nothing instead of an exception.
        Assert.Equal(Nothing, c_StringDate.StringToDate("kein Datum"))

        Dim encoded = c_StringDate.stringEncode("20261512561735")
        Assert.NotEqual("20261512561735", encoded)
        Assert.Equal("20261512561735", c_StringDate.stringDecode(encoded))
    End Sub

    <Fact>
    Public Sub OldFingerprintHasTwelveCharactersPerApplication()
        ' The old fingerprint has 12 characters from 1–9 and A–Z. It repeats for the same
        ' application ID and differs between IDs.
        Dim print = c_oldReg.pgetFingerprint("Statik")
        Assert.Matches("^[1-9A-Z]{12}$", print)
        Assert.Equal(print, c_oldReg.pgetFingerprint("Statik"))
        Assert.NotEqual(print, c_oldReg.pgetFingerprint("Dach"))
    End Sub
End Class
