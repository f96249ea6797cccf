Imports System.IO
Imports AlveNo.Secure

''' <summary>
''' xUnit makes a new instance for each test, so each test gets its own temporary folder, deleted
''' with its files in Dispose.
''' </summary>
Public Class IniTests
    Implements IDisposable

    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "wmINI-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly mainFile As String = Path.Combine(folder, "main.ini")
    Private ReadOnly userFile As String = Path.Combine(folder, "user.ini")

    Public Sub New()
        Directory.CreateDirectory(folder)
        File.WriteAllText(mainFile, String.Join(vbCrLf, "# Kommentar", "[Werte]", "ja=<YES>", "nein=<NO>", "zahl=42", "komma=2.5", "gross=5000000001",
                                                 "genau=0.1", "text=Holz", "leer=", "[Wand]", "a=main", "b=main", "[Dach]", "c=1", ""))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub ReadsTypedValuesAndDefaults()
        Dim ini As New c_wmINI(mainFile)
        ' The expected values carry the type each line must come back as: <YES>/<NO> Boolean, 42
        ' Integer, 2.5 Single, 5000000001 Long, 0.1 Double.
        Assert.Equal(True, ini.getINI("Werte", "ja"))
        ' Section and key names match regardless of case.
        Assert.Equal(False, ini.getINI("werte", "NEIN"))
        Assert.Equal(42, ini.getINI("Werte", "zahl"))
        Assert.Equal(2.5F, ini.getINI("Werte", "komma"))
        Assert.Equal(5000000001L, ini.getINI("Werte", "gross"))
        Assert.Equal(0.1, ini.getINI("Werte", "genau"))
        Assert.Equal("Holz", ini.getINI("Werte", "text"))
        ' True as the fourth argument returns the raw text instead of a number.
        Assert.Equal("42", ini.getINI("Werte", "zahl", "", True))
        ' An empty value counts as missing and yields the default, as does a missing file.
        Assert.Equal("fehlt", ini.getINI("Werte", "leer", "fehlt"))
        Assert.Equal(7, ini.getINI("Werte", "gibtsnicht", 7))
        Assert.Equal("fehlt", New c_wmINI(Path.Combine(folder, "none.ini")).getINI("Werte", "text", "fehlt"))
    End Sub

    <Fact>
    Public Sub UserFileOverlaysTheMainFileAndReadsAreBuffered()
        File.WriteAllText(userFile, "[Wand]" & vbCrLf & "a=user" & vbCrLf & "b=" & vbCrLf)
        ' A bare user file name lands in the main file's folder; a user value wins, but the empty
        ' b= falls through to the main file.
        Dim ini As New c_wmINI(mainFile, "user.ini")
        Assert.Equal(userFile, ini.userIniFileName)
        Assert.Equal("user", ini.getINI("Wand", "a"))
        Assert.Equal("main", ini.getINI("Wand", "b"))

        File.WriteAllText(userFile, "[Wand]" & vbCrLf & "a=neu" & vbCrLf)
        ' Reads come from the instance's buffer, not the changed file, until flushBuffer.
        Assert.Equal("user", ini.getINI("Wand", "a"))
        ini.flushBuffer()
        Assert.Equal("neu", ini.getINI("Wand", "a"))

        Dim absent = Path.Combine(folder, "none.ini")
        Assert.Equal("main", New c_wmINI(mainFile, absent).getINI("Wand", "a"))
        ' Either file may be absent; the other is then read alone.
        Assert.Equal("neu", New c_wmINI(absent, userFile).getINI("Wand", "a"))
    End Sub

    <Fact>
    Public Sub WritesEscapeLineBreaksIntoTheUserFileAndResetFallsBackToMain()
        Dim ini As New c_wmINI(mainFile, userFile)
        ' Writes go to the user file only, storing CRLF as @@r@@n and turning it back on reading.
        ini.writeINI("Wand", "a", "eins" & vbCrLf & "zwei")
        Assert.Equal("eins" & vbCrLf & "zwei", ini.getINI("Wand", "a"))
        ini.writeINI("Neu", "zahl", 3)
        Dim day = #2026-12-15 12:00#
        ini.writeINI("Neu", "datum", day)
        Assert.Contains("a=eins@@r@@nzwei", File.ReadAllText(userFile))
        Assert.DoesNotContain("Neu", File.ReadAllText(mainFile))
        Dim reader As New c_wmINI(mainFile, userFile)
        Assert.Equal("eins" & vbCrLf & "zwei", reader.getINI("Wand", "a"))
        Assert.Equal(3, reader.getINI("Neu", "zahl"))
        ' A date comes back as its OLE Automation number, not as a Date.
        Assert.Equal(day, Date.FromOADate(reader.getINI("Neu", "datum")))

        ' Removing the user override lets the main file's value show again.
        ini.resetUserINI("Wand", "a")
        Assert.Equal("main", ini.getINI("Wand", "a"))
    End Sub

    <Fact>
    Public Sub RemoveDeletesTheEntryAndReturnsItsValue()
        Dim ini As New c_wmINI(mainFile)
        Assert.Equal("main", ini.getINI("Wand", "b"))
        ' removeINI deletes the key from the main file and returns its last value; on a missing
        ' file it throws, unlike getINI.
        Assert.Equal("main", ini.removeINI("Wand", "b"))
        Assert.Equal("weg", ini.getINI("Wand", "b", "weg"))
        Assert.Contains("a=main", File.ReadAllText(mainFile))
        Assert.Throws(Of FileNotFoundException)(Function() New c_wmINI(Path.Combine(folder, "none.ini")).removeINI("Wand", "a"))
    End Sub

    <Fact>
    Public Sub ListsSectionsByPatternAndTheirValues()
        File.WriteAllText(userFile, "[Wandaufbau]" & vbCrLf & "x=1" & vbCrLf & "[Wand]" & vbCrLf & "z=1" & vbCrLf)
        Dim ini As New c_wmINI(mainFile, userFile)
        ' Matching ignores case across both files: the main file's sections in file order, then
        ' those only the user file has.
        Assert.Equal({"Werte", "Wand", "Wandaufbau"}, ini.getINISections("w*"))
        Assert.Equal("", ini.getINISections("Boden"))
        ' Keys are merged from both files: a and b from main, z from the user file.
        Assert.Equal({"a", "b", "z"}, ini.getINISectionValues("wand"))
        ' Without the main file there are no sections; without the user file, the main file's are
        ' listed.
        Assert.Null(New c_wmINI(Path.Combine(folder, "none.ini")).getINISections())
        Assert.Equal({"Werte", "Wand", "Dach"}, New c_wmINI(mainFile, Path.Combine(folder, "none.ini")).getINISections())

        ' After readAllValues the values are served from memory even once the main file is gone.
        Assert.True(ini.readAllValues())
        File.Delete(mainFile)
        Assert.Equal(1, ini.getINI("Dach", "c"))
    End Sub

    <Fact>
    Public Sub EncodesEachCharacterBehindRandomDigits()
        Dim ini As New c_wmINI(mainFile)
        Dim encoded = ini.ini_encode("Holz 1")
        ' Each character becomes two unfixed digits and its character code, space separated: H 72,
        ' o 111, l 108, z 122, space 32, '1' 49.
        Assert.Matches("^\d\d 72 \d\d 111 \d\d 108 \d\d 122 \d\d 32 \d\d 49$", encoded)
        Assert.Equal("Holz 1", ini.ini_decode(encoded))
    End Sub

    <Fact>
    Public Sub FileNamesFollowTheGivenPaths()
        ' A bare main name stays as given, and so does a user name beside it.
        Assert.Equal("bare.ini", New c_wmINI("bare.ini").iniFileName)
        Assert.Equal("user.ini", New c_wmINI("bare.ini", "user.ini").userIniFileName)
        Dim ini As New c_wmINI(mainFile)
        Assert.Equal(mainFile, ini.iniFileName)
        Assert.Equal(folder, ini.iniFilePath)
        ini.userIniFileName = "user.ini"
        Assert.Equal(userFile, ini.userIniFileName)
        Assert.EndsWith("ben_main.ini", ini.setDefaultIniFileName())
        Assert.EndsWith("ben_user.ini", ini.setDefaultUserIniFileName())
        ' A file path set as folder keeps only its directory; useDllPath gives the assembly's
        ' folder with a trailing separator.
        ini.iniFilePath = Path.Combine(folder, "sub", "x.ini")
        Assert.Equal(Path.Combine(folder, "sub"), ini.iniFilePath)
        ini.useDllPath = True
        Assert.Equal(Path.GetDirectoryName(GetType(c_wmINI).Assembly.Location) & Path.DirectorySeparatorChar, ini.iniFilePath)
        Assert.NotEmpty(ini.version)
        Assert.Equal(If(IntPtr.Size = 8, "X64", "X32"), ini.bitness)
    End Sub
End Class
