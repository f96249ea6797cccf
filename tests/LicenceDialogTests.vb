Imports System.IO

''' <summary>
''' Inherits StoreTest, so the settings file that records acceptance starts absent in each test.
''' </summary>
Public Class LicenceDialogTests
    Inherits StoreTest

    Private Shared Function LicenceText(f As Form) As String
        Return Dialogs.Find(Of TextBox)(f, "TextBox1").Text
    End Function

    ''' <summary>
    ''' Ticks the accept box, then is done only once a visible, enabled OK button takes the click.
    ''' </summary>
    Private Shared Function Accept(f As Form) As Boolean
        Dialogs.Find(Of CheckBox)(f, "cbxAcceptTerms").Checked = True
        Return Dialogs.Click("OK")(f)
    End Function

    ''' <summary>
    ''' Waits for the countdown of an accepted licence: the seconds stand on the OK button.
    ''' </summary>
    Private Shared Function CountingDown(f As Form) As Boolean
        ' Clicks nothing: the step is done once seconds stand on OK, as the dialog then closes by
        ' itself.
        Return IsNumeric(Dialogs.Find(Of Button)(f, "btnOK").Text)
    End Function

    <Fact>
    Public Sub DefaultLicenceMustBeAcceptedOnceAndThenClosesItself()
        Dim wmr = NewReg("Statik")
        Dim text As String = Nothing
        ' OK without the ticked box leaves the dialog open for the second step, which needs its
        ' checkbox.
        Using d As New Dialogs(
            Function(f)
                text = LicenceText(f)
                Return Dialogs.Click("OK")(f)
            End Function,
            AddressOf Accept)
            Assert.True(wmr.UI_ShowLicence())
            Assert.True(d.Done)
            Assert.Contains("Abbrechen", d.Texts(0))
            Assert.Contains(vbLf & "Statik" & vbLf, d.Texts(0))
        End Using
        Assert.StartsWith("Haftungsausschluss", text)
        ' Acceptance is written to the settings file as the resource key followed by ,True.
        Assert.Contains("RES_LIC_WM.txt,True", File.ReadAllText(SettingsFile))

        Using d As New Dialogs(AddressOf CountingDown)
            Assert.True(wmr.UI_ShowLicence())
            Assert.True(d.Done)
        End Using
    End Sub

    <Fact>
    Public Sub AcceptanceIsKeptPerResourceAndReplacementValues()
        Dim wmr = NewReg("Statik")
        Dim text As String = Nothing
        Using d As New Dialogs(
            Function(f)
                text = LicenceText(f)
                Return Accept(f)
            End Function)
            ' Resource 102 puts the replacement values into the text in their order.
            Assert.True(wmr.UI_ShowLicence(Nothing, "102", New String() {"Statik;1", "Vendor,2"}))
        End Using
        Assert.Contains("Haftungsausschluss für Statik;1", text)
        Assert.Contains("übernimmt Vendor,2 keine Haftung", text)
        ' The key joins the values, writing ; and , as \char(59) and \char(44), as the line itself
        ' ends in ,True.
        Assert.Contains("RES_LIC_ReplaceStatik\char(59)1Vendor\char(44)2,True", File.ReadAllText(SettingsFile))

        Using d As New Dialogs(AddressOf CountingDown)
            Assert.True(wmr.UI_ShowLicence(Nothing, "102", New String() {"Statik;1", "Vendor,2"}))
        End Using
        Using d As New Dialogs(Dialogs.Click("Abbrechen"))
            ' Other values make another key, so the dialog comes back and Cancel returns False.
            Assert.False(wmr.UI_ShowLicence(Nothing, "102", New String() {"Dach", "Vendor"}))
            Assert.True(d.Done)
        End Using
        Using d As New Dialogs(Dialogs.Click("Abbrechen"))
            ' Accepting resource 102 left the default licence unaccepted.
            Assert.False(wmr.UI_ShowLicence())
            Assert.True(d.Done)
        End Using
    End Sub

    <Fact>
    Public Sub LicenceTextComesFromAGivenFile()
        Dim licenceFile = Path.GetTempFileName()
        File.WriteAllText(licenceFile, "Eigene Lizenzbedingungen")
        Dim text As String = Nothing
        Using d As New Dialogs(
            Function(f)
                text = LicenceText(f)
                Return Dialogs.Click("Abbrechen")(f)
            End Function)
            ' A given file's text is shown as it stands; Cancel makes the call return False.
            Assert.False(NewReg("Statik").UI_ShowLicence(licenceFile))
        End Using
        File.Delete(licenceFile)
        Assert.Equal("Eigene Lizenzbedingungen", text)

        Using d As New Dialogs(AddressOf Accept)
            Assert.True(NewReg("Statik").UI_ShowLicence(licenceFile))
        End Using
        ' A file's acceptance is keyed by FILE_ and its full path.
        Assert.Contains("FILE_" & licenceFile & ",True", File.ReadAllText(SettingsFile))
    End Sub
End Class
