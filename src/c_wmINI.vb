Imports System.Text
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Reads and writes INI entries by scanning the files line by line, and every write rewrites the
''' whole file. Reads merge the main file with an optional user file whose non-empty entries win.
''' Results are cached per "[section]item" until flushBuffer, readAllValues or a change of
''' iniFileName.
''' </summary>
Public Class c_wmINI

    Private Const INI_BOOL_TRUE As String = "<YES>"
    Private Const INI_BOOL_FALSE As String = "<NO>"
    Private Const INI_VBCR As String = "@@r"
    Private Const INI_VBLF As String = "@@n"


    Private p_iniFileName As String
    Private p_userIniFileName As String
    Private p_useDllPath As Boolean
    Public Property useDllPath As Boolean
        Set(value As Boolean)
            p_useDllPath = value
            ' Setting False leaves the current path unchanged.
            If p_useDllPath = True Then
                p_iniFilePath = My.Application.Info.DirectoryPath & Path.DirectorySeparatorChar
            End If
        End Set
        Get
            Return p_useDllPath
        End Get
    End Property

    '####################################################################################################################
    '# Public values - IO-functions
    '####################################################################################################################

    Private p_iniFilePath As String
    Public Property iniFilePath As String
        Set(value As String)
            ' Only the directory part is kept: "C:\cfg\x.ini" and "C:\cfg\" store "C:\cfg", while
            ' "C:\cfg" stores "C:\".
            p_iniFilePath = Path.GetDirectoryName(value)
        End Set
        Get
            Return p_iniFilePath
        End Get
    End Property

    Public Property iniFileName As String
        Set(value As String)
            If Not p_iniFileName = value Then
                p_iniFileName = Path.GetFileName(value)
                ' A bare file name keeps the current directory.
                If Not Path.GetDirectoryName(value) = "" Then
                    p_iniFilePath = Path.GetDirectoryName(value)
                End If
                ' Cached values belong to the previous file, so the buffer is emptied when the
                ' name changes.
                p_buffer.Clear()
            End If
        End Set
        Get
            If p_iniFileName = "" Then
                Return ""
            Else
                Return Path.Combine(If(p_iniFilePath, ""), p_iniFileName)
            End If
        End Get
    End Property
    Private p_userinifilePath As String
    Public Property userIniFileName As String
        Set(value As String)
            ' Unlike iniFileName, changing the user file keeps the buffer.
            Try
                If value = "" Then
                    p_userIniFileName = ""
                    p_userinifilePath = ""
                Else
                    p_userIniFileName = Path.GetFileName(value)
                    ' A bare name takes the main file's directory as it is now, and later changes
                    ' to iniFilePath do not move the user file.
                    If Path.GetDirectoryName(value) = "" Then
                        p_userinifilePath = p_iniFilePath
                    Else
                        p_userinifilePath = Path.GetDirectoryName(value)
                    End If
                End If
            Catch ex As Exception
                ' An invalid path leaves no user file configured instead of throwing.
                p_userIniFileName = ""
                p_userinifilePath = ""
            End Try
        End Set
        Get
            If p_userIniFileName = "" Then
                Return ""
            ElseIf p_userinifilePath = "" Then
                ' Reached when the name was set while the main path was empty, so the current main
                ' path is used, or the current directory when that is empty too.
                Return Path.Combine(If(p_iniFilePath, ""), p_userIniFileName)
            Else
                Return p_userinifilePath & Path.DirectorySeparatorChar & p_userIniFileName
            End If
        End Get
    End Property

    Public Function setDefaultIniFileName() As String
        iniFileName = My.Application.Info.DirectoryPath & "\" & DEFAULT_INI
        Return iniFileName
    End Function
    Public Function setDefaultUserIniFileName() As String
        userIniFileName = My.Application.Info.DirectoryPath & "\" & DEFAULT_USERINI
        Return userIniFileName
    End Function

    Private Const DEFAULT_INI As String = "ben_main.ini"
    Private Const DEFAULT_USERINI As String = "ben_user.ini"




    '####################################################################################################################
    '# Public values - INI-Reader-Buffer
    '####################################################################################################################
    Dim p_buffer As New Hashtable
    Dim p_bufferLoaded As Boolean = False

    '####################################################################################################################
    '# Private values - used from GetINISTring and GetINIValue
    '####################################################################################################################
    Private Function GetINIString(ByVal filename As String, _
                                  ByVal section As String, _
                                  ByVal item As String _
                                    ) As String
        Dim b As Integer        ' serveral uses for string-scan
        Dim c As Integer        ' serveral uses for string-scan
        Dim d As Integer        ' serveral uses for string-scan
        Dim l As String         ' read until l is Nothing
        Dim e As String = String.Empty       ' use for extracted section-title in []
        Dim f As String         ' use for extracted before equal-marks
        Dim r As String = String.Empty       ' will return this to the caller AFTER reading the entire file.
        ' A file that does not exist yet holds no entries.
        If Not File.Exists(filename) Then Return r

        '####################################################################################################################
        '## Read lines from the file until EndOfFile (given by sr.EndOfStream)
        '####################################################################################################################
        ' tu use the .net streamReader instead of allways opening and closing...
        Using sr As StreamReader = New StreamReader(filename, Encoding.Default)
            Do
                '## Läse die nächsten Zeile aus der Datei
                l = sr.ReadLine()
                '## Triming the beginning spacesno matter for the data-value
                l = LTrim(l)
                '## Zeile auswerten...

                If Not (Left$(l, 1) = ";" Or Left$(l, 1) = "#") Then
                    '## Suche Position der letzten ] im String
                    b = InStr(l, "[", CompareMethod.Binary)
                    c = InStrRev(l, "]", -1, CompareMethod.Binary)

                    '## Suche nach Gleichheitszeichen (für (späteres) Wert-Zeilen-parsing)
                    d = InStr(l, "=", CompareMethod.Binary)

                    '## [ muss vor ] stehen...
                    If b > 0 And c > b And (((b < d) Or (d = 0))) Then
                        e = Mid$(l, b + 1, c - b - 1)
                    Else
                        '## It's not a Heading line so it can be checked to found the searching-item-line!
                        If String.Compare(section, LCase(e), True) = 0 Then
                            '## Mark the found section-item
                            b = InStr(l, "=", CompareMethod.Binary)
                            If b > 0 Then
                                ' LTrim removed leading spaces and RTrim removes trailing ones
                                ' here, so " Key = v" matches item "Key". The returned value keeps
                                ' its leading space.
                                f = RTrim(Microsoft.VisualBasic.Left(l, b - 1))
                                If String.Compare(item, f, True) = 0 Then
                                    '## found it!
                                    r = Mid$(l, b + 1)
                                    ' The first matching line wins, and later duplicates are
                                    ' ignored.
                                    Exit Do
                                End If
                            End If
                        End If
                    End If
                End If
            Loop Until sr.EndOfStream
            sr.Close()
        End Using
        '####################################################################################################################
        '## Wert wurde im Abschnitt aber nicht im Bezeichner gefunden
        '####################################################################################################################
        Return r
    End Function

    Private Function GetINIValue(ByVal filename As String, _
                                ByVal section As String, _
                                ByVal item As String _
                                ) As <MarshalAs(UnmanagedType.Struct)> Object
        Dim singleResult As Boolean
        Dim integerResult As Boolean
        Dim lValue As Object

        '## baue den Wert auf und lese ihn aus der Datei aus... 
        Dim sGetINIStringResult As String
        Dim singleValue As Single = 0
        Dim integerValue As Integer = 0
        Dim longValue As Long = 0
        Dim doubleValue As Double = 0
        Dim localizedStringValue As String

        sGetINIStringResult = GetINIString(filename, section, item)
        ' Both a missing and an empty entry end here, so callers cannot tell them apart.
        If sGetINIStringResult = "" Then
            Return ""
        End If
        Try
            ' The file stores "." as decimal point (see deLocalize), so it is swapped for the
            ' local separator before parsing. Example: under a comma locale, "2.5" becomes "2,5"
            ' and parses to Single 2.5.
            localizedStringValue = reLocalize(sGetINIStringResult)
        Catch
            '## den einfach nur richtigen string nehmen...
            localizedStringValue = sGetINIStringResult
        End Try
        '## Prüfen, ob der Wert eine Zahl ist...
        If IsNumeric(localizedStringValue) Then
            Try
                Try
                    singleValue = Single.Parse(localizedStringValue)
                    singleResult = True
                Catch
                    singleResult = False
                End Try
                Try
                    integerValue = Integer.Parse(localizedStringValue)
                    integerResult = True
                Catch
                    integerResult = False
                End Try
            Catch
                Exit Try
            End Try
        End If
        Try
            ' Flags are compared against the raw text, case-sensitive, exactly as WriteINIValue
            ' writes them.
            If sGetINIStringResult = INI_BOOL_TRUE Then
                lValue = True
                Return lValue
            End If

            If sGetINIStringResult = INI_BOOL_FALSE Then
                lValue = False
                Return lValue
            End If
            '#Specific if string_is_transferred_as_integer
            If integerResult And Not singleResult Then
                lValue = integerValue
                Return lValue
            End If
            '#Specific if string_is_transferred_as_integer or as single
            If singleResult And integerResult AndAlso (Single.Parse(integerValue) = singleValue) Then
                lValue = integerValue
                Return lValue
            End If
            '#Specific if not integerResult else
            If singleResult Then
                ' Whole numbers beyond Integer come back as Long, and numbers that Single would
                ' round as Double.
                If Long.TryParse(localizedStringValue, longValue) Then
                    lValue = longValue
                ElseIf Double.TryParse(localizedStringValue, doubleValue) AndAlso CDbl(singleValue) <> doubleValue Then
                    lValue = doubleValue
                Else
                    lValue = singleValue
                End If
                Return lValue
            End If

        Catch
            Exit Try
        End Try

        '## Value is string
        Return sGetINIStringResult
    End Function


    Private Function WriteINIString(ByVal filename As String, _
                                    ByVal section As String, _
                                    ByVal item As String, _
                                    ByVal value As String
                                    ) As Integer
        Dim b As Integer        ' serveral uses for string-scan
        Dim c As Integer        ' serveral uses for string-scan
        Dim d As Integer        ' serveral uses for string-scan
        Dim l As String         ' read until l is Nothing
        Dim f As String         ' use for extracted before equal-marks
        Dim ss As String = String.Empty      ' will hold the new file for
        Dim e As String = String.Empty      ' use for extracted section-title in []
        Dim LeseZeile As String
        Dim bGotSection As Boolean = False   ' to indicate if we found the essential section while parsing the file
        Dim bEditSuccess As Boolean = False  ' to indicate if we succeeded to change any item at all


        '## Datei nicht vorhanden, an neue Datei anpassen (create new file)
        If File.Exists(filename) = False Then
            ss = "#" & vbCrLf
            ss = ss & "# AlveNo.NET File created on " & (Microsoft.VisualBasic.Now.ToShortDateString()) & vbCrLf
            ss = ss & "#" & vbCrLf
        Else
            '#######################################################################################
            '## Check for existing entries in the inifile and modify this line
            '#######################################################################################
            Using sr As StreamReader = New StreamReader(filename, Encoding.Default)
                Do
                    LeseZeile = sr.ReadLine()
                    l = LTrim(LeseZeile)
                    If (Left$(l, 1) = ";") Or (Left$(l, 1) = "#") Then
                        '## Nothing to do for comments
                    Else
                        '## Find any position of the last ] within the String
                        b = InStr(l, "[", CompareMethod.Binary)
                        c = InStrRev(l, "]", -1, CompareMethod.Binary)

                        '## Find any position of the first equal sign)
                        d = InStr(l, "=", CompareMethod.Binary)

                        '## [ MUST be in front of ] to be a valid section-point-line
                        If (b > 0) And (c > b) And ((b < d) Or (d = 0)) Then
                            e = Mid$(l, b + 1, c - b - 1)
                            '## We found a section-point-line
                            If String.Compare(section, LCase(e), True) = 0 Then
                                '## Set the switch to mark that we are in the right section
                                bGotSection = True
                            Else
                                '#####
                                '## We left the right section.
                                '## If the item wasn't found and the value set in this section, do it know.
                                If bGotSection And Not bEditSuccess Then
                                    '## give value: 
                                    LeseZeile = item & "=" & value & vbCrLf & LeseZeile
                                    '## deactivate searching for the item because we added it at the beginning of the section.
                                    bEditSuccess = True
                                End If
                                '#####
                                '## Found a NEW section... which is NOT the searched one! off
                                bGotSection = False
                            End If
                        Else
                            '## Did NOT found a section-point-line
                            '## Search for IniItem in given Section
                            If bGotSection Then
                                '## Search for successive = sign
                                b = InStr(l, "=", CompareMethod.Binary)
                                If b > 0 Then
                                    f = RTrim(Microsoft.VisualBasic.Left(l, b - 1))
                                    If String.Compare(item, f, True) = 0 Then
                                        ' The line is rebuilt from the caller's item spelling,
                                        ' dropping indentation and the old key casing.
                                        ' bEditSuccess is not checked here, so every matching line
                                        ' in a matching section gets the value.
                                        LeseZeile = item & "=" & value
                                        bEditSuccess = True
                                    End If
                                End If
                            End If
                        End If
                        '#####################################################################
                        '## Add this line to the filestring for the complete writeback...
                    End If
                    ' Every line is written back with CRLF, so the file always ends with a line
                    ' break whatever its original line endings.
                    ss = ss & LeseZeile + (vbCrLf)

                Loop Until sr.EndOfStream
                sr.Close()
            End Using
        End If
        '###################################################################################################################
        '## Values wasn't found while reading... write it to the file at the end 
        '###################################################################################################################
        If Not bGotSection And Not bEditSuccess Then
            ss = ss & "[" & section & "]" + vbCrLf
            ss = ss & item & "=" & value + vbCrLf
        End If
        ' The section was the last one in the file, so no following header triggered the insertion
        ' above.
        If bGotSection And Not bEditSuccess Then
            ss = ss & item & "=" & value + vbCrLf
        End If
        '##############################################################################
        '## Verzeichnis und Datei neu anlegen, falls sie nicht vorhanden sind
        '##############################################################################
        If File.Exists(filename) = False Then
            ' Only reached for a new file, so the target directory exists before WriteAllText.
            Directory.CreateDirectory(Path.GetDirectoryName(filename))
        End If
        '##############################################################################
        '## Das System schreibt die Datei zurück
        File.WriteAllText(filename, ss, System.Text.Encoding.Default)
        Return 1
    End Function

    Private Function WriteINIValue(ByVal filename As String, _
                                    ByVal section As String, _
                                    ByVal item As String, _
                                    <MarshalAs(UnmanagedType.Struct)> ByVal value As Object
                                    ) As Integer
        Dim returnedData As String = String.Empty
        Dim valueAsString As String
        Dim typeString As String = TypeName(value)

        '## Convert the given userValue to the string which is stored to INI

        Select Case typeString
            Case "Byte", "Integer", "Long"
                returnedData = CStr(value)
                ' Numbers are stored culture-neutral. Example: 1234.5 under a comma locale gives
                ' "1234,5" from CStr and is stored as "1234.5".
                returnedData = deLocalize(returnedData)
            Case "Single", "Currency", "Double", "Decimal"
                returnedData = CStr(value)
                returnedData = deLocalize(returnedData)
            Case "Date"
                returnedData = CStr(CDate(value).ToOADate())
                returnedData = deLocalize(returnedData)
            Case "String"
                returnedData = CStr(value)
            Case "Boolean"
                ' Booleans are stored as the tags that GetINIValue maps back to True and False.
                returnedData = CStr(IIf(CBool(value), INI_BOOL_TRUE, INI_BOOL_FALSE))
            Case "Nothing"
                returnedData = ""
            Case Else
                returnedData = value.ToString
        End Select
        valueAsString = returnedData

        '############################################################################################################	
        WriteINIValue = WriteINIString(filename, section, item, valueAsString)
        '############################################################################################################	
    End Function

    Private Function wm_ThousandsSeparator() As String
        Dim result As String
        ' 1000 is rendered with a group separator, e.g. "1,000.00" or "1.000,00", and character 2
        ' is that separator.
        result = Mid(Microsoft.VisualBasic.Strings.Format(1000, "0,000.00"), 2, 1)
        Return result
    End Function
    Private Function wm_DecimalSeparator() As String
        Dim result As String
        ' CStr(1.1) is "1.1" or "1,1" depending on culture, and character 2 is the decimal
        ' separator.
        result = Mid(CStr(1.1), 2, 1)
        Return result
    End Function
    Private Function deLocalize(numString As String) As String
        Dim b As String
        '############################################################################################
        '## remove unwanred dots - but not in japanese where a comma is used as decimal-separator
        b = Replace(numString, wm_ThousandsSeparator(), "")
        '## Replance decimal-separator with point-character (english)
        b = Replace(b, wm_DecimalSeparator(), ".")
        Return b
    End Function
    Private Function reLocalize(numString As String) As String
        '############################################################################################
        '## Replance decimal-separator with point-character (english)
        Dim b As String = Replace(numString, ".", wm_DecimalSeparator())
        Return b
    End Function

    Private Function escapeINIString(value As String) As String
        Dim result As String
        ' Values must stay on one line because the readers split on line breaks. CR and LF become
        ' text tags, which unEscapeINIString turns back.
        result = value.Replace(vbCr, INI_VBCR)
        result = result.Replace(vbLf, INI_VBLF)
        Return result
    End Function
    Private Function unEscapeINIString(value As String) As String
        Dim result As String
        result = value.Replace(INI_VBCR, vbCr)
        result = result.Replace(INI_VBLF, vbLf)
        Return result
    End Function

    ' ####################################################################################################
    ' ### Habe neue vereinfachte write-funktion geschrieben. WriteINI
    ' ### diese gibt es für STRING, INTEGER, SINGLE und DOUBLE werte
    ' ####################################################################################################


    Public Function writeINI(ByVal section As String, _
                               ByVal item As String, _
                    <MarshalAs(UnmanagedType.Struct)> Optional ByVal value As Object = "" _
                    ) As Long
        writeINI = 0
        Dim fileValue As Object = value
        Try
            ' Only strings are escaped; other types are converted by WriteINIValue. The buffer
            ' keeps the value as given.
            If TypeName(value) = "String" Then
                fileValue = escapeINIString(CStr(value))
            End If
            ' Writes go to the user file when one is set, otherwise to the main file. The main
            ' file is never changed while a user file is set.
            writeINI = WriteINIValue(CStr(IIf(userIniFileName = "", iniFileName, userIniFileName)), section, item, fileValue)
            Trace.WriteLine("WriteINIValue(" & IIf(userIniFileName = "", iniFileName, userIniFileName) & ", " & section & ", " & item & ", " & fileValue & ")")

            '### UPDATE IN BUFFER
            Trace.WriteLine(writeINI & vbTab & Err.Number)
            ' The buffer is updated only after the write returned without exception. Keys live in
            ' a case-sensitive Hashtable, so differently cased names get separate entries even
            ' though the file matching ignores case.
            If p_buffer.Contains("[" & section & "]" & item) Then
                p_buffer.Item("[" & section & "]" & item) = value
            Else
                p_buffer.Add("[" & section & "]" & item, value)
            End If

        Catch ex As Exception
            writeINI = 0
        End Try
    End Function

    Public Function resetUserINI(ByVal section As String, _
            ByVal item As String) As Long
        resetUserINI = 0
        ' Errors are resumed, so the buffer is updated even when the write failed. The Err check
        ' below only turns the return value into 0.
        On Error Resume Next
        resetUserINI = WriteINIValue(CStr(IIf(userIniFileName = "", iniFileName, userIniFileName)), section, item, "")
        '### UPDATE IN BUFFER
        ' The cached value is dropped, so getINI reads the main-file value or its default again.
        p_buffer.Remove("[" & section & "]" & item)

        If Err.Number <> 0 Then
            resetUserINI = 0
        End If
        On Error GoTo 0
    End Function


    ''' <summary>
    ''' Reads all ini-values and puts them to the buffer for higher performance...
    ''' </summary>
    Public Function readAllValues() As Boolean
        Dim section As String
        Dim sectionValue As Object
        Dim item As String
        ' Cleared first so that getINI below reads from the files instead of the old cache.
        p_buffer.Clear()
        Try
            ' getINISections returns "" when there are no sections, which For Each walks as zero
            ' characters. It returns Nothing on a read error, which throws here and yields False.
            For Each section In getINISections("*")
                For Each item In getINISectionValues(section)
                    sectionValue = getINI(section, item)
                    '### UPDATE IN BUFFER
                    If p_buffer.Contains("[" & section & "]" & item) Then
                        p_buffer.Item("[" & section & "]" & item) = sectionValue
                    Else
                        ' Empty values are cached here too, although getINI itself does not cache
                        ' values that fell back to its default.
                        p_buffer.Add("[" & section & "]" & item, sectionValue)
                    End If
                Next
            Next
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Public Sub flushBuffer()
        p_buffer.Clear()
    End Sub
    ''' <summary>
    ''' Deletes a request from the INI-FILE
    ''' </summary>
    Public Function removeINI(ByVal section As String, _
                               ByVal item As String) As <MarshalAs(UnmanagedType.Struct)> Object

        '##############################################################################
        removeINI = ""
        '## parameter: 
        Dim sLine As String         ' read until l is Nothing

        Dim lineIsSection As Boolean            ' aktuelle Zeile beginnt mit [ und endet mit ] => Neuer Abschnitt
        Dim copyLine As Boolean      ' Kann die Zeile kopiert werden?
        '##############################################################################
        '## Variablen
        Dim foundIniItem As Boolean                ' Anzeigen, daß der gesuchte
        ' Value found and loaded in section

        Dim FILENAME As String = String.Empty
        Trace.WriteLine("removeINI(" & section & ", " & item & ")")
        '############################################################################################################	
        '## Create a String with all INI-Values (for writeback) to removeINI any item from INI
        '############################################################################################################	
        FILENAME = CStr(IIf(Not (userIniFileName = ""), userIniFileName, iniFileName))
        Dim sReadFileString As String = String.Empty     ' Nötig für die Sortfunktion?
        Dim iNextPointPosition As Integer

        ' The file is read completely before the StreamWriter below truncates the same path. A
        ' missing file throws out of this method.
        Using LeseStream As StreamReader = New StreamReader(FILENAME, Encoding.Default)
            With LeseStream

                lineIsSection = False
                Do
                    '## Next line
                    sLine = LeseStream.ReadLine
                    copyLine = True

                    '########################################################
                    '## einen Section [] - Punkt (der oberen Ebene) gefunden
                    If Not lineIsSection Then
                        '## find the start-to-search-section....
                        If Left$(sLine, 1) = "[" And Right$(sLine, 1) = "]" Then
                            If LCase(section) = LCase(Mid(sLine, 2, Len(sLine) - 2)) Then
                                lineIsSection = True
                            End If    ' is it the searched section?
                        End If
                    Else
                        '## Copy the next lines only to the output-file if the following item is .NOT. found
                        '## Find the closing brackets anyway, 
                        If Left$(sLine, 1) = "[" And Right$(sLine, 1) = "]" Then lineIsSection = False

                        iNextPointPosition = InStr(sLine, "=")
                        If iNextPointPosition > 0 Then
                            ' Names compare trimmed and case-insensitive. Every matching line in
                            ' the section is dropped, and the value of the last one is returned.
                            If Trim(LCase(Microsoft.VisualBasic.Left(sLine, iNextPointPosition - 1))) = Trim(LCase(item)) Then
                                '## the searched (to change) item found. Copy the RESTvalue to the output, 
                                '## don't copy the line starting with the item
                                copyLine = False
                                removeINI = Mid(sLine, iNextPointPosition + 1)
                            Else
                                copyLine = True
                            End If
                        End If
                    End If

                    '##########################################################
                    '## Copy Line to Cache-String (apply when it isn't the one to remove
                    If copyLine AndAlso Trim(sLine) = "" Then
                        '## don't copy empty lines....
                    ElseIf copyLine Then
                        If Not sReadFileString = "" Then
                            ' Lines are joined with CRLF, so the rewritten file has no trailing
                            ' line break.
                            sReadFileString = sReadFileString & (vbCrLf)
                        End If
                        sReadFileString = sReadFileString & (sLine)
                    End If
                    '## Copy Line to Cache-String (apply when it isn't the one to remove
                    '##########################################################
                Loop Until LeseStream.EndOfStream
                .Close()
            End With
        End Using
        '############################################################################################################	
        '# Write sReadFileString back to file
        '############################################################################################################	
        Using WriteStream As StreamWriter = New StreamWriter(FILENAME, False, Encoding.Default)
            With WriteStream
                .Write(sReadFileString)
                .Close()
            End With
        End Using

        '### UPDATE IN BUFFER
        If p_buffer.Contains("[" & section & "]" & item) Then
            p_buffer.Remove("[" & section & "]" & item)
        End If
    End Function

    ''' <summary>
    ''' Getting values from the buffer, setting default values
    ''' </summary>
    Public Function getINI(ByVal section As String, _
                           ByVal item As String, _
                           <MarshalAs(UnmanagedType.Struct)> Optional ByVal defaultValue As Object = "", _
                           Optional forceString As Boolean = False, _
                           Optional ByRef usedDefaultValue As Boolean = False _
                            ) As <MarshalAs(UnmanagedType.Struct)> Object
        '##############################################################################
        ' RETURN VALUE
        Dim result As Object = Nothing
        Dim userResult As Object
        '## Return Correct DataType
        '############################################################################################################	
        '## search for the value in the buffer
        '############################################################################################
        Try
            ' Cached values win over both files and are returned as stored, whatever forceString
            ' says. Changes made to the files from elsewhere are only seen after flushBuffer or
            ' readAllValues.
            If p_buffer.Count > 0 AndAlso p_buffer.Contains("[" & section & "]" & item) Then
                result = p_buffer.Item("[" & section & "]" & item)
                Return result
            End If
        Catch ex As Exception
        End Try

        '############################################################################################################	
        '## read data from ini
        '############################################################################################################    
        Try


            If forceString Then
                ' A missing main file reads as empty, so the user file below still counts. An
                ' unreadable one throws, and the catch below returns defaultValue.
                result = GetINIString(iniFileName, section, item)
                result = CStr(result)
            Else
                result = GetINIValue(iniFileName, section, item)
            End If

            '#######################################################################################
            '## Check for userini and get value from it
            If Not userIniFileName = "" Then
                ' Skips a second read when both names are the same.
                If iniFileName <> userIniFileName Then
                    '## readin value from usersetting
                    If forceString Then
                        userResult = GetINIString(userIniFileName, section, item)
                    Else
                        '## only overwrite the result if the result is not String or not "" when string
                        userResult = GetINIValue(userIniFileName, section, item)
                    End If
                    ' An empty string from the user file never overrides the main file, so an
                    ' entry emptied by resetUserINI falls back to the main value. Numbers and
                    ' <YES>/<NO> from the user file always override.
                    If TypeName(userResult) = "String" Then
                        If userResult <> "" Then
                            result = userResult
                        End If
                    Else
                        result = userResult
                    End If
                End If
            End If
            '#######################################################################################
            '## Set default value, if default value is used
            '#######################################################################################
            If TypeName(result) = "String" AndAlso result = "" Then
                result = defaultValue
                ' usedDefaultValue is only ever set to True in this function and is left unchanged
                ' on a cache hit, so the caller must pass it in as False.
                usedDefaultValue = True
            End If
            '############################################################################################################
            '## Unescape String, but only if the value is string. Numbers will be converted before this...
            '############################################################################################################
            If TypeName(result) = "String" Then
                result = unEscapeINIString(CStr(result))
            End If
        Catch ex As Exception
            result = defaultValue
            usedDefaultValue = True
        End Try
        '############################################################################################################
        '## Write to buffer
        '############################################################################################################
        If Not IsNothing(result) Then
            If Not usedDefaultValue Then
                If Not p_buffer.Contains("[" & section & "]" & item) Then
                    p_buffer.Add("[" & section & "]" & item, result)
                End If
            End If
        Else
            result = ""
        End If
        Return result
    End Function
    Public ReadOnly Property version As String
        Get
            Return My.Application.Info.Version.ToString
        End Get
    End Property
    ''' <summary>
    ''' List all values in a given section inside the inifile
    ''' </summary>
    ''' <returns>Returns an array(string)</returns>
    Public Function getINISectionValues(section As String) As <MarshalAs(UnmanagedType.Struct)> Object
        '##############################################################################
        Dim ResultListe As New List(Of String)
        '## Lesen der Daten, für jede INI-Datei aus schleife()
        Dim l As String         ' read until l is Nothing

        Dim lineIsSection As Boolean            ' aktuelle Zeile beginnt mit [ und endet mit ] => Neuer Abschnitt
        Dim foundSearchedSection As Boolean            ' Anzeigen, daß der gesuchte


        '##############################################################################
        '## Variablen
        Dim b As Integer                ' mehrfach benutzte Variable, hauptsächlich zum Suchen von Zeichen
        ' Item names of the main file and then the user file are merged into one list.
        Dim readAllinis As New List(Of String)

        '############################################################################################################	
        '## Collect the INI files to read
        '############################################################################################################	
        readAllinis.Add(iniFileName)
        If Not (userIniFileName = "") Then
            readAllinis.Add(userIniFileName)
        End If
        For Each FILENAME As String In readAllinis
            foundSearchedSection = False
            ' A file that cannot be opened, such as an absent user file, is skipped.
            Try
                Using LeseStream As StreamReader = New StreamReader(FILENAME, Encoding.Default)
                    With LeseStream
                        lineIsSection = False
                        '########################################################
                        '## zeilenweise lesen, bis das System meldet, daß der Filepointer
                        '## am Ende des Textes angekommen ist und
                        Do
                            '## Next line
                            l = .ReadLine
                            If Not (Left$(l, 1) = ";" Or Left$(l, 1) = "#") Then
                                '########################################################
                                If Not lineIsSection Then
                                    '## find the start-to-search-section....
                                    If Left$(l, 1) = "[" And Right$(l, 1) = "]" Then
                                        If LCase(section) = LCase(Mid(l, 2, Len(l) - 2)) Then
                                            lineIsSection = True
                                        End If    ' is it the searched section?
                                    End If
                                Else
                                    '## lookup entire section to find the searched (to change) item
                                    If Left$(l, 1) = "[" And Right$(l, 1) = "]" Then
                                        lineIsSection = False
                                        ' Only the first occurrence of the section in each file is
                                        ' listed.
                                        Exit Do
                                    End If
                                    b = InStr(l, "=")
                                    If b > 0 Then
                                        ' Names keep everything before the first =, including
                                        ' spaces, and duplicates are matched case-sensitively.
                                        ' Lines without = are listed whole, so a blank line inside
                                        ' the section adds "".
                                        If Not ResultListe.Contains(Microsoft.VisualBasic.Left(l, b - 1)) Then
                                            ResultListe.Add(Microsoft.VisualBasic.Left(l, b - 1))
                                        End If
                                    ElseIf Not ResultListe.Contains(l) Then
                                        '## item w/o =
                                        ResultListe.Add(l)
                                    End If
                                End If

                            End If 'Not (Left$(l, 1) = ";" Or Left$(l, 1) = "#") 
                        Loop Until .EndOfStream
                        '## Closing brackets must be found...
                    End With

                End Using
            Catch ex As Exception
            End Try
        Next
        Return ResultListe.ToArray

    End Function


    ''' <summary>
    ''' liefert eine Liste aller gefundenen INI-Abschnitte der INI-Datei() als String()
    ''' </summary>
    Public Function getINISections(Optional LikePattern As String = "*") As <MarshalAs(UnmanagedType.Struct)> Object

        Dim ResultListe As New List(Of String)
        '## Lesen der Daten, für jede INI-Datei aus schleife()
        Dim l As String         ' read until l is Nothing
        Dim e As String         ' use for extracted section-title in []


        Dim readAllinis As New List(Of String)

        '############################################################################################################	
        '## Collect the INI files to read
        '############################################################################################################	
        readAllinis.Add(iniFileName)
        If Not (userIniFileName = "") AndAlso File.Exists(userIniFileName) Then
            readAllinis.Add(userIniFileName)
        End If

        Try

            For Each filename As String In readAllinis
                Using LeseStream As StreamReader = New StreamReader(filename, Encoding.Default)
                    With LeseStream
                        '********************************************************
                        '## zeilemnweise lesen, bis das System meldet, daß der Filepointer
                        '## am Ende des Textes angekommen ist und
                        Do
                            '## Next line
                            l = .ReadLine
                            If Not (Left$(l, 1) = ";" Or Left$(l, 1) = "#") Then
                                '########################################################
                                '## einen Section [] - Punkt (der oberen Ebene) gefunden
                                If Left$(l, 1) = "[" And Right$(l, 1) = "]" Then
                                    e = Mid(l, 2, Len(l) - 2)
                                    ' Both sides are lowercased, so the Like pattern matches
                                    ' case-insensitively, and "*" lists every section.
                                    If LCase(e) Like LCase(LikePattern) Then
                                        ' A repeated name is caught only when spelled identically
                                        ' or in all lower or upper case, so "Foo" and "fOO" are
                                        ' both listed.
                                        If Not (ResultListe.Contains(e) Or ResultListe.Contains(LCase(e)) Or ResultListe.Contains(UCase(e))) Then
                                            ResultListe.Add(e)
                                        End If
                                    End If
                                End If    ' is it the searched section?

                            End If
                        Loop Until .EndOfStream
                        '## Closing brackets must be found...

                    End With
                End Using

            Next

            If ResultListe.Count = 0 Then
                ' Callers get three shapes: a String array, "" when nothing matched, or Nothing
                ' when a file failed to open. A user file that does not exist yet is skipped.
                getINISections = ""
            Else
                getINISections = ResultListe.ToArray
            End If
        Catch ex As Exception
            getINISections = Nothing
            Exit Function
        End Try
    End Function

    Public Function ini_encode(iStr As String) As String
        Dim cs As Long
        Dim cc As String
        ini_encode = ""
        For cs = 1 To Len(iStr)
            cc = Mid(iStr, cs, 1)
            If ini_encode <> "" Then ini_encode = ini_encode & " "
            ' Each character becomes two random digits followed by its Asc code, all
            ' space-separated. "AB" gives "dd 65 dd 66" with each dd random, so the same input
            ' encodes differently each time.
            ini_encode = ini_encode & rStr(2) & " " & Asc(cc)
        Next cs
    End Function
    Private Function rStr(length As Integer)
        Dim i As Integer, dT As Integer
        ' Randomize reseeds from the system timer on every call.
        Randomize()
        Dim chrList = New String(10) {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "0"}
        rStr = ""
        For i = 1 To length
            ' Int(11 * Rnd()) picks index 0 to 10, and index 10 holds "0" again.
            dT = Int((UBound(chrList, 1) - LBound(chrList, 1) + 1) * Rnd() + LBound(chrList, 1))
            rStr = rStr & chrList(dT)
        Next i
        Return rStr
    End Function


    Public ReadOnly Property bitness() As String
        Get
            Try
                ' IntPtr.Size is 8 in a 64-bit process and 4 in a 32-bit one.
                If IntPtr.Size = 8 Then
                    Return "X64"
                ElseIf IntPtr.Size = 4 Then
                    Return "X32"
                Else
                    Return "-"
                End If
            Catch ex As Exception
                Return "error"
            End Try
        End Get
    End Property

    Public Function ini_decode(iStr As String) As String

        Dim iWord
        Dim cn As Integer
        ini_decode = ""
        Try
            For Each iWord In Split(Trim(iStr), " ")
                cn = cn + 1

                ' Only every second token is decoded, skipping the random prefixes. Tokens must be
                ' separated by single spaces, because the empty token from a double space shifts
                ' the pairing.
                If cn Mod 2 = 0 Then

                    If iWord <> "" Then
                        If IsNumeric(iWord) Then
                            ' Non-numeric tokens are skipped. A code that Chr rejects throws, and
                            ' the characters decoded so far are returned.
                            ini_decode = ini_decode & Chr(iWord)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception

        End Try

        Return ini_decode
    End Function


#Region "CONSTRUCTOR"
    Public Sub New()
        useDllPath = False
        setDefaultIniFileName()
    End Sub
    Public Sub New(ByVal iniFileName As String)
        useDllPath = False
        Me.iniFileName = iniFileName
    End Sub
    Public Sub New(ByVal iniFileName As String, _
                   ByVal userIniFileName As String)
        useDllPath = False
        ' The main file is set first so that a bare user file name on the next line picks up its
        ' directory.
        Me.iniFileName = iniFileName
        Me.userIniFileName = userIniFileName
    End Sub
#End Region

End Class
