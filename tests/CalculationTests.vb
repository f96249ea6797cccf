Imports System.IO

''' <summary>
''' Inherits StoreTest, so the registration files are set aside before each test and put back after
''' it.
''' </summary>
Public Class CalculationTests
    Inherits StoreTest

    Private Shared Sub AssertScaled(expected As Double, actual As Double)
        ' Passes for results from 15% below to 25% above the expected value, e.g. 0.935 to 1.375
        ' for 1.1; expected must not be zero.
        Assert.InRange(actual / expected, 0.85, 1.25)
    End Sub

    <Fact>
    Public Sub UnregisteredResultsAreScaledOrZeroed()
        Dim wmr = NewReg("Statik")
        AssertScaled(1.1, wmr.wmd_kh(10, "GL24h"))
        ' The expected value is 1.5 ^ 0.2, about 1.084.
        AssertScaled((15 / 10) ^ 0.2, wmr.wmd_kh(10, "C24"))
        AssertScaled(1.0, wmr.wmd_kh(80, "GL24h"))
        Assert.Equal(0.0F, wmr.snow_z("2/3"))
        Assert.InRange(CDbl(wmr.kBlur()), 1.0, 1.3)
        Assert.InRange(CDbl(wmr.blur), 0.85, 1.25)
        Assert.Equal(1.0, wmr.kh())
        Assert.Equal(CSng(Math.PI), wmr.pi())

        ' Here the factor before the root is 172.8 and the root term less one is about 2.412, so
        ' hse is about 416.9; both variants must land in the same band.
        Dim hse = 24 * 1.2 * 10 * 0.6 * (Math.Sqrt(2 + 4 * 5000 / (24 * 0.6 * (1.2 * 10) ^ 2)) - 1)
        AssertScaled(hse, wmr.wmd_VSSti_HSE_c(1.2, 0.6, 24, 5000))
        AssertScaled(hse, wmr.wmd_VSSti_HSE_j(1.2, 0.6, 24, 5000))
        Assert.True(wmr.wmd_VSSti_HHE_c(1.2, 2.4, 0.6, 24, 1.0) > 0)
        Assert.True(wmr.wmd_VSSti_HHZ_j(1.2, 2.4, 0.6, 24, 1.0, 5000) > 0)
    End Sub

    <Fact>
    Public Sub TestcryptIsItsOwnInverseAndHidesNumbers()
        Dim wmr = NewReg()
        Assert.Equal("Registrierung 12345", wmr.testcrypt(wmr.testcrypt("Registrierung 12345")))
        Assert.False(IsNumeric(wmr.testcrypt("12346")))
    End Sub

    <Fact>
    Public Sub DriveTypeAndSerialNumberOfThisMachine()
        Dim wmr = NewReg()
        Assert.Contains(wmr.driveType("/"), {"CDrom", "Fixed", "Network", "Ram", "Removable", "Other"})
        Dim serial As String = wmr.GetDriveSerialNumber()
        Assert.Matches("^[0-9A-F]+$", serial)
        ' The serial must differ from the hex of -1, sixteen F's, and a second instance must
        ' report the same one.
        Assert.NotEqual(Hex(-1L), serial)
        Assert.Equal(serial, NewReg().GetDriveSerialNumber())
    End Sub

    <Fact>
    Public Sub FilePathListCreatesTheFileInTheRegistrationFolder()
        Dim wmr = NewReg()
        Dim found As List(Of String) = wmr.filePathList("fileList.txt")
        Assert.Single(found)
        Assert.True(File.Exists(Path.Combine(RegFolder, "fileList.txt")))
        ' removeAlpha drops letters and the hyphen alike, keeping the digits in their order.
        Assert.Equal("0815", wmr.removeAlpha("a0b8-1x5"))
        Assert.True(wmr.testWritePermission())
        Assert.False(File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TestPermission.txt")))
    End Sub
End Class
