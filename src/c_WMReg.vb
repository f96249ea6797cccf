Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.IO
Imports Microsoft.Win32
Imports System.Security
Imports System.Security.AccessControl
Imports System.Security.Permissions
Imports System.Security.Principal
Imports System
Imports System.Net
Imports System.Management
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

''' <summary>
''' The class is exposed to COM under a fixed GUID and ProgId with an AutoDual class interface, so
''' COM clients bind to its public members as laid out here. Renaming, reordering or removing public
''' members, or changing the GUID or ProgId, changes what existing clients and registrations see.
''' The five long-named public properties further down must stay Public, because they are reached by
''' name through CallByName's late binding.
''' </summary>
<Guid("f5c617b2-d019-4d29-9f90-1b7bcd17f577"), ClassInterface(ClassInterfaceType.AutoDual), ProgId("LanreTro.c_wmReg")> _
Public Class c_WMReg
    Private Const MAXDAYS As Integer = 30
    ''' <summary>
    ''' A registration result is reused for this many minutes before it is checked again.
    ''' pisRegisteredInterval_10 compares the age of p_isRegisteredTStamp against 15 × 60 = 900
    ''' seconds and reads the stores again only when that is exceeded, when the timestamp is zero,
    ''' or when a non-zero level offset is requested.
    ''' </summary>
    Private Const CHECKINTERVAL_MINUTES As Integer = 15

    ''' <summary>
    ''' Passed as the default to the INI and registry reads. Getting this text back means the value
    ''' is absent; getValue then blanks the local value and marks that source as failed instead of
    ''' returning the sentinel text.
    ''' </summary>
    Private Const VALUE_NOT_FOUND As String = "# Value not found"
    ''' <summary>
    ''' filePathList looks for these file names in the program folder and the shared documents
    ''' folder, and falls back to the Windows temp folder when neither location yields a file.
    ''' </summary>
    Private Const INI_REGFILE As String = "register.ini"
    Private Const XML_REGFILE As String = "netReg.xml"

    ''' <summary>
    ''' Element and attribute names of the XML store. writeToXLMFile creates a root element named by
    ''' XML_ALVENO holding Application elements that carry an ID attribute. readFromFile instead
    ''' expects an Applications root with a Fingerprint attribute on the Application element.
    ''' </summary>
    Private Const XML_ALVENO As String = "AlveNo"
    Private Const XML_APPLICATIONS As String = "Applications"
    Private Const XML_APPLICATION As String = "Application"
    Private Const XML_ID As String = "ID"
    Private Const XML_FINGERPRINT As String = "Fingerprint"
    Private Const NETWORK_LICENCE_FILENAME As String = "networkLicence.xml"

    ''' <summary>
    ''' Registry root under HKLM. pRegPathName appends the application ID with its dots turned into
    ''' backslashes, and the INI code strips this prefix plus a backslash to build section names.
    ''' </summary>
    Private Const WINREG_PATH As String = "SOFTWARE\AlveNo"
    Private Const WINREG_KEY As String = "Registration"

    ''' <summary>
    ''' Used whenever the application ID is empty, and as the prefix for IDs that are assigned with
    ''' a leading dot.
    ''' </summary>
    Private Const DEFAULT_APPLICATIONID As String = "Bemessung Holzbau"

    ''' <summary>
    ''' Limit for the demo use counter. demoIncCounter compares the already incremented count with
    ''' this value, so use 10000 still passes and use 10001 is the first one refused.
    ''' </summary>
    Private Const DEMO_USES As Long = 10000
    ''' <summary>
    ''' Value name of the stored registration-attempt count. register raises it on each call that
    ''' gets past the already-registered check, and fingerprint divides it by REG_MAX_ATTEMPTS to
    ''' form the attempt code.
    ''' </summary>
    Private Const REG_ATTEMPTS As String = "U4d46E5"
    Private Const REG_MAX_ATTEMPTS As Long = 10


    ''' <summary>
    ''' Value names for the demo data. The counter is stored encrypted by p_register, while the two
    ''' dates and the two counts go through c_StringDate encoding before they are stored.
    ''' </summary>
    Private Const DEMO_REGCOUNTER As String = "dc"

    Private Const DEMO_REGISTRATION_DATE As String = "dSerial"
    Private Const DEMO_LASTACCESS As String = "dMayor"
    Private Const DEMO_DAYSUSED As String = "dMinor"
    Private Const DEMO_REGUSES As String = "dBuild"

    ''' <summary>
    ''' Set once the demo date and use checks have passed in this object. After that,
    ''' pisRegisteredInterval_10 skips those checks, so one object counts one demo use and not one
    ''' per recheck.
    ''' </summary>
    Private p_DemoAccessedThisTime As Boolean
    Private p_DemoAccessCount As Integer


    Private Const INIKEYNOTFOUND As String = "not found"
    Private Const regSeparatorChar As String = "\"
    Private Const xmlSeparatorChar As String = "/"
    Private Const iniSeparatorChar As String = "_"

    ''' <summary>
    ''' Dotted application ID. Each dot adds a level, and a negative level offset strips trailing
    ''' parts so that a parent application's entries can be addressed.
    ''' </summary>
    Private p_applicationId As String
    ''' <summary>
    ''' Cached level-0 fingerprint and its valid flag. reset and a fullUpdate request clear the
    ''' flag, so the next fingerprint call recomputes the value.
    ''' </summary>
    Private p_fingerprint As String
    Private p_fingerPrintCalculated As Boolean

    ''' <summary>
    ''' Last registration result and the time it was computed. A timestamp with zero ticks forces
    ''' pisRegisteredInterval_10 to recompute.
    ''' </summary>
    Private p_isRegistered As Boolean
    Private p_isRegisteredTStamp As Date

    Private p_checked As Boolean
    ''' <summary>
    ''' Written by isNetworkRegistration and shown by showInfoMsg. It keeps the last result until
    ''' that property runs again.
    ''' </summary>
    Private p_isNetworkRegistration As Boolean

    ''' <summary>
    ''' Describes the last successful read: source type, file name, level offset and the matched
    ''' fingerprint version. registrationStatus and showInfoMsg rely on a registration check having
    ''' filled it before they run.
    ''' </summary>
    Private p_ReadResult As WM_READWRITERESULT
    ''' <summary>
    ''' Result of the last setValue call. Its success flag decides whether the INI and registry
    ''' writes still run for a non-empty value.
    ''' </summary>
    Private p_WriteResult As WM_READWRITERESULT

    ''' <summary>
    ''' In-memory mirror of the stored attempt count. It is also used as the default when no stored
    ''' count can be read.
    ''' </summary>
    Private p_RegAttemptsCounter As Integer

#Region "Kontaktdaten"
    ''' <summary>
    ''' Built-in contact defaults. The Contact_* properties return these when no Contact\... values
    ''' are stored for the application, and the Do flags are what the Contact_Do* properties return
    ''' in that case.
    ''' </summary>
    Private Const TEL_NUMBER As String = "+00  0000 / 0000000"
    Private Const TEL_REG_1 = "Contact\Phone"
    Private Const TEL_DO = True
    Private Const TEL_REG_2 = "Contact\DoPhone"

    Private Const MAIL_ADDRESS As String = "bestellen@vendor.example"
    Private Const MAIL_REG_1 = "Contact\Mail"
    Private Const MAIL_DO = True
    Private Const MAIL_REG_2 = "Contact\DoMail"

    Private Const WEB_ADDRESS As String = "www.vendor.example"
    Private Const WEB_DO = False
    Private Const WEB_REG_1 = "Contact\URL"
    Private Const WEB_REG_2 = "Contact\DoURL"

    Private Const MAIL_SUBJECT = "Registrierung"
#End Region

#Region "Prefix / Suffix"
    Private Const LICKEY_PREFIX As String = " ·["
    Private Const LICKEY_SUFFIX As String = "]· "
#End Region

#Region "Algorithm Control"
    ''' <summary>
    ''' Defaults used when no Config values are stored. Index 0 selects the digit-sum scheme in
    ''' isReturncodeValid. Parameters A and B default to 1 and C to 0, and the prefix letter stays
    ''' hidden unless showprefix is stored as true.
    ''' </summary>
    Private Const ALGORITHM_DEFAULT_INDEX As Integer = 0
    Private Const ALGORITHM_DEFAULT_PARAM_A As Double = 1.0#
    Private Const ALGORITHM_DEFAULT_PARAM_B As Double = 1.0#
    Private Const ALGORITHM_DEFAULT_PARAM_C As Double = 0.0#
    Private Const ALGORITHM_DEFAULT_SHOWPREFIX As Boolean = False

    ''' <summary>
    ''' Value names below the Config subsection of the application's store entry, read by the
    ''' algorithm properties through getValue.
    ''' </summary>
    Private Const SECTION_CONFIG As String = "Config"
    Private Const ALGORITHM_REGPATH_INDEX As String = "idx"
    Private Const ALGORITHM_REGPATH_PARAM_A As String = "a"
    Private Const ALGORITHM_REGPATH_PARAM_B As String = "b"
    Private Const ALGORITHM_REGPATH_PARAM_C As String = "c"
    Private Const ALGORITHM_REGPATH_SHOWPREFIX As String = "showprefix"

#End Region

#Region "Lizenz-Vergabe"
    ''' <summary>
    ''' Length of the demo period in days. The starting value is converted from a fixed substring of
    ''' a literal and is left at 0 if that conversion throws. A word stored under
    ''' DEMO_VARIABLEDAYS_KEY then replaces it, for example "virgo" gives 180 and "scorpio" gives
    ''' 730, while an empty or unknown word keeps the starting value. The value is re-read on every
    ''' use, so a newly stored word takes effect immediately in demoDateValid and
    ''' registrationStatusDetails.
    ''' </summary>
    Private ReadOnly Property DEMO_DAYS() As Integer
        Get
            Dim theDays As Integer
            Try
                theDays = Mid("he30xyEA", 3, 2)
            Catch ex As Exception
            End Try
            Try
                Dim versionKey As String = getValue(0, "", DEMO_VARIABLEDAYS_KEY, "")
                If versionKey <> "" Then
                    Select Case versionKey
                        Case "lyra"
                            theDays = 7
                        Case "cygnus"
                            theDays = 14
                        Case "virgo"
                            theDays = 180
                        Case "gemini"
                            theDays = 240
                        Case "orion"
                            theDays = 302
                        Case "zodiak"
                            theDays = 365
                        Case "scorpio"
                            theDays = 730
                    End Select
                End If
            Catch ex As Exception
            End Try
            Return theDays
        End Get
    End Property

    Private ReadOnly Property DEMO_VARIABLEDAYS_KEY() As String
        Get
            ' Like the key properties below, this value name is cut from a fixed literal at run
            ' time, and the result is what getValue looks up in the stores.
            Return Mid("jkhasdbnmjghwardasdkhasd", 13, 4)
        End Get
    End Property

    ''' <summary>
    ''' The value names and marker strings in this region are produced from literals by Mid or
    ''' Replace, and they are what is written to the stores and compared against them. Altering any
    ''' literal, offset or replacement changes those names and contents, so existing installations
    ''' would then read as demos or as not registered.
    ''' </summary>
    Private ReadOnly Property DEMO_KEY() As String
        Get
            Return Mid("shdjsefvdgdh", 7, 2)
        End Get
    End Property
    ''' <summary>
    ''' Content stored under DEMO_KEY that marks a full version. isDemo and isDemoInitial compare
    ''' against it, and register writes it when a valid code is entered while the installation is in
    ''' its initial demo state.
    ''' </summary>
    Private ReadOnly Property DEMO_KEY_STRING() As String
        Get
            Return Replace("ZJe2mXVpX242X6Q01sw7bEv4Z39DF4", "X", "d")
        End Get
    End Property
    ''' <summary>
    ''' Value name of the marker for an installation that may still register itself as a
    ''' time-limited trial. register clears it when the installation is converted to a full version.
    ''' </summary>
    Private ReadOnly Property DEMOINITIAL_KEY() As String
        Get
            Return Mid("sdrtgedvdgah", 7, 2)
        End Get
    End Property
    Private ReadOnly Property DEMOINITIAL_KEY_STRING() As String
        Get
            Return Replace("GfjdghTzXhjgTgJK58djkhFTkjasop", "X", "d")
        End Get
    End Property

    ''' <summary>
    ''' Value name and expected content for isUserHeadersAllowed. That property reads this value
    ''' directly from the registry, not from the file stores.
    ''' </summary>
    Private ReadOnly Property HEADER_KEY() As String
        Get
            Return Mid("shdjsehedgdh", 7, 2)
        End Get
    End Property
    Private ReadOnly Property HEADER_KEY_STRING() As String
        Get
            Return Replace("ghfgTFoOo678gH6tFz6R5tG8uhF5s2", "oOo", "GHz")
        End Get
    End Property
#End Region

#Region "Kontaktdaten"
    ''' <summary>
    ''' Each contact property reads a Contact\... value through getValue. Its backslash split turns
    ''' "Contact\DoPhone" into subsection Contact and value DoPhone, and the built-in constant is
    ''' returned when no store holds the value. Boolean results rely on Option Strict Off converting
    ''' stored text such as "True".
    ''' </summary>
    ReadOnly Property Contact_DoPhone() As Boolean
        Get
            Return getValue(0, "", TEL_REG_2, TEL_DO)
        End Get
    End Property
    ReadOnly Property Contact_Phone() As String
        Get
            Return getValue(0, "", TEL_REG_1, TEL_NUMBER)
        End Get
    End Property

    ReadOnly Property Contact_DoMail() As Boolean
        Get
            Return getValue(0, "", MAIL_REG_2, MAIL_DO)
        End Get
    End Property
    ReadOnly Property Contact_Mail() As String
        Get
            Return getValue(0, "", MAIL_REG_1, MAIL_ADDRESS)
        End Get
    End Property

    ReadOnly Property Contact_DoURL() As Boolean
        Get
            Return getValue(0, "", WEB_REG_2, WEB_DO)
        End Get
    End Property
    ReadOnly Property Contact_URL() As String
        Get
            Return getValue(0, "", WEB_REG_1, WEB_ADDRESS)
        End Get
    End Property

    ''' <summary>
    ''' Falls back to "user" when the environment cannot supply a name, so mail bodies and URLs
    ''' still get a value.
    ''' </summary>
    Private ReadOnly Property username() As String
        Get
            Try
                Return Environment.UserName
            Catch ex As Exception
                Return "user"
            End Try
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Passes this instance to the form through wmr, so the form works on the same application ID
    ''' and cached registration state. In modal mode the call blocks until the form closes.
    ''' </summary>
    Sub userInterface(Optional showModal As Boolean = False)
        Dim wmr_frm_1 As New frm_Registration
        wmr_frm_1.wmr = Me
        If showModal Then
            wmr_frm_1.ShowDialog()
        Else
            wmr_frm_1.Show()
        End If
    End Sub


    ''' <summary>
    ''' Each of these web checks creates a fresh c_wmVCheck and passes it the shared documents
    ''' folder from basepath.
    ''' </summary>
    Public ReadOnly Property WWWFileExists() As Boolean
        Get
            Dim wmv1 As New c_wmVCheck

            Return wmv1.checkInternetRegistrationFile(basepath)
        End Get
    End Property

    Public ReadOnly Property WWWAccessGranted() As Boolean
        Get
            Dim wmv1 As New c_wmVCheck

            Return wmv1.checkInternetRegistrationWebAccess
        End Get
    End Property

    Public ReadOnly Property isWWWRegistered() As Boolean
        Get
            Dim wmv1 As New c_wmVCheck

            ' Because fullUpdate is True, this call also recomputes the cached level-0 fingerprint
            ' and replaces it, here with a value built without the attempt code.
            Return wmv1.checkInternetRegistration(fingerprint(False, True), basepath)
        End Get
    End Property


    Public ReadOnly Property isNetworkRegistration() As Boolean
        Get
            Dim netRegAllowed As Boolean
            ' CodeBase is a file URI. After Path.GetDirectoryName normalises it, the result starts
            ' with "file:\", and removing that leaves a plain folder path for the licence file
            ' search.
            Dim licencePath As String = Replace(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase), "file:\", "")

            Dim netLicence_FileSpec As String = Path.Combine(licencePath, NETWORK_LICENCE_FILENAME)

            ' If there is no licence file beside the assembly, the shared documents folder is
            ' tried. licencePath is switched as well, so the root check below compares against the
            ' folder that was actually used.
            If Not File.Exists(netLicence_FileSpec) Then
                licencePath = basepath()
                netLicence_FileSpec = Path.Combine(licencePath, NETWORK_LICENCE_FILENAME)
            End If

            Try
                Dim xpd As XPath.XPathDocument
                ' DTD processing is ignored and no resolver is set, so the reader does not fetch
                ' external entities while parsing.
                Using xmlIn As XmlReader = XmlReader.Create(netLicence_FileSpec, New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Ignore, .XmlResolver = Nothing})
                    xpd = New XPath.XPathDocument(xmlIn)
                End Using
                Dim xpr As XPath.XPathNavigator = xpd.CreateNavigator()


                Dim xpathQuery As String = "/network/licence"
                Dim guid As String = String.Empty
                Dim hash As String = String.Empty
                Dim rootlimit As String = String.Empty
                Dim machineuser As String = String.Empty

                Dim xpn As XPath.XPathNavigator = xpr.SelectSingleNode(xpathQuery)
                If xpn IsNot Nothing Then
                    guid = xpn.GetAttribute("guid", "")
                    hash = xpn.GetAttribute("hash", "")
                    rootlimit = xpn.GetAttribute("rootlimit", "")
                    machineuser = xpn.GetAttribute("user", "")
                End If

                ' The licence is valid when the default six-character getHash of guid, user and
                ' rootlimit concatenated in that order equals the hash attribute. A missing
                ' licence node leaves all four strings empty and compares their hash with an empty
                ' attribute.
                If getHash(guid & machineuser & rootlimit) = hash Then
                    If rootlimit <> "" Then
                        ' A rootlimit such as "C:\" ties the licence to a drive.
                        ' Directory.GetDirectoryRoot returns that form for a local path, and the
                        ' comparison ignores case.
                        If UCase(rootlimit) = UCase(Directory.GetDirectoryRoot(licencePath)) Then
                            netRegAllowed = True
                        End If
                    Else
                        netRegAllowed = True
                    End If
                End If
            Catch ex As Exception

            End Try

            ' Any exception while reading or parsing leaves netRegAllowed False. The result is
            ' also stored in p_isNetworkRegistration for showInfoMsg.
            p_isNetworkRegistration = netRegAllowed
            Return netRegAllowed
        End Get
    End Property

    ''' <summary>
    ''' Turns DriveInfo's drive type into a fixed English word, and returns "Other" for unknown and
    ''' no-root-directory drives.
    ''' </summary>
    Function driveType(driveName As String) As String
        Dim dInfo As New DriveInfo(driveName)

        Select Case dInfo.DriveType
            Case System.IO.DriveType.CDRom
                Return "CDrom"
            Case System.IO.DriveType.Fixed
                Return "Fixed"
            Case System.IO.DriveType.Network
                Return "Network"
            Case System.IO.DriveType.Ram
                Return "Ram"
            Case System.IO.DriveType.Removable
                Return "Removable"
            Case Else
                Return "Other"
        End Select
    End Function

    ''' <summary>
    ''' Builds a UNC path for a local path by growing the path one segment at a time and asking WMI
    ''' for a share whose Path matches the prefix so far. The first prefix that matches a share
    ''' becomes \\&lt;computer&gt;\&lt;share&gt;, and the remaining segments are appended after it.
    ''' </summary>
    Function UNCPath(driveName As String) As String
        Dim dirCounter As Integer
        Dim dirs() As String = Split(driveName, "\"c)
        Dim subdir As String = String.Empty
        Dim share As String = String.Empty

        UNCPath = String.Empty

        For dirCounter = 0 To dirs.GetUpperBound(0)
            If subdir = String.Empty Then
                ' Backslashes are doubled because WQL string literals need them escaped, and
                ' single quotes are escaped on the next line for the same reason.
                subdir = dirs(dirCounter) & "\\"
            Else
                subdir = subdir & dirs(dirCounter) & "\\"
            End If

            Dim vwqShares As New ManagementObjectSearcher("select * from win32_share " & "WHERE Path = '" & Replace(subdir, "'", "\'") & "'")

            For Each vboShare As ManagementObject In vwqShares.Get
                share = vboShare.Item("Name").ToString
            Next

            ' dirCounter is advanced past the matched segment before leaving the loop, so the
            ' appending loop below starts with the first segment that lies below the share.
            If share <> String.Empty Then
                dirCounter = dirCounter + 1
                Exit For
            End If
        Next

        ' If no prefix matched, dirCounter has already run past the last index. The result is then
        ' \\<computer>\ with an empty share name and nothing appended after it.
        UNCPath = "\\" & My.Computer.Name & "\" & share

        For dirCounter = dirCounter To dirs.GetUpperBound(0)
            UNCPath = UNCPath & "\" & dirs(dirCounter)
        Next
    End Function

    Public ReadOnly Property algorithmIndex As Integer
        Get
            ' Integer stored under Config\idx. isReturncodeValid uses it to choose the
            ' response-code scheme, and algorithmPrefix uses it to choose a letter.
            Return getValue(0, SECTION_CONFIG, ALGORITHM_REGPATH_INDEX, ALGORITHM_DEFAULT_INDEX)
        End Get

    End Property
    Private ReadOnly Property algorithmPrefix As String
        Get
            If algorithmShowPrefix Then
                ' Index 1 gives "A" and index 2 gives "B". The letter heads requestCode, and
                ' removeAlpha strips it again before the code is checked.
                algorithmPrefix = Chr(64 + algorithmIndex)
            Else
                algorithmPrefix = String.Empty
            End If

        End Get
    End Property
    Private ReadOnly Property algorithmShowPrefix As Boolean
        Get
            Return getValue(0, SECTION_CONFIG, ALGORITHM_REGPATH_SHOWPREFIX, ALGORITHM_DEFAULT_SHOWPREFIX)
        End Get
    End Property
    ''' <summary>
    ''' The stored value is assigned to an Integer, so a fractional parameter is rounded with
    ''' banker's rounding, for example 2.5 becomes 2. The default of 1.0 is kept as 1.
    ''' </summary>
    Private ReadOnly Property algorithmParameterA As Integer
        Get
            Dim theValue As Integer
            theValue = getValue(0, SECTION_CONFIG, ALGORITHM_REGPATH_PARAM_A, ALGORITHM_DEFAULT_PARAM_A)
            Return theValue
        End Get
    End Property
    Private ReadOnly Property algorithmParameterB As Integer
        Get
            Dim theValue As Integer
            theValue = getValue(0, SECTION_CONFIG, ALGORITHM_REGPATH_PARAM_B, ALGORITHM_DEFAULT_PARAM_B)
            Return theValue
        End Get
    End Property
    Private ReadOnly Property algorithmParameterC As Integer
        Get
            Dim theValue As Integer
            theValue = getValue(0, SECTION_CONFIG, ALGORITHM_REGPATH_PARAM_C, ALGORITHM_DEFAULT_PARAM_C)
            Return theValue
        End Get
    End Property

    ''' <summary>
    ''' Registered installations get exactly 1.0. Otherwise the factor is drawn from the range 0.85
    ''' to 1.25, and the calculation functions below multiply their results by it.
    ''' </summary>
    Public ReadOnly Property blur() As Double
        Get
            If isRegistered Then
                Return 1.0#
            End If

            Randomize()
            Return (0.4 * Rnd() + 0.85)
        End Get
    End Property
    Public Property applicationID(Optional level As Integer = 0) As String
        Get
            ' An unset or empty ID reads as the default ID.
            If CStr(p_applicationId) = "" Then
                applicationID = DEFAULT_APPLICATIONID
            Else
                applicationID = p_applicationId
            End If

            ' A negative level trims trailing dotted parts. For "A.B.C", level -1 gives "A.B".
            If level < 0 Then
                applicationID = levelOffsetString(applicationID, ".", level)
            End If

        End Get
        Set(ByVal Value As String)
            Dim appValue As String = String.Empty
            If CStr(Value) = "" Then
                ' An empty value selects the default ID. A value with a leading dot is appended to
                ' the default, so ".X" becomes the default ID followed by ".X".
                appValue = DEFAULT_APPLICATIONID
            ElseIf Left(Value, 1) = "." Then
                appValue = DEFAULT_APPLICATIONID & Value
            Else
                appValue = Value
            End If

            ' The cached fingerprint and the check timestamp belong to the old ID, so they are
            ' cleared when the ID really changes. The comparison ignores case, so a change of case
            ' alone keeps the cache.
            If String.Compare(p_applicationId, appValue, True) <> 0 Then
                reset()
                p_applicationId = appValue
            End If

        End Set
    End Property
    Public ReadOnly Property ApplicationLevels As Integer
        Get
            ' Counts levels as dots plus one. "A.B.C" has 3 levels, and an ID without dots has 1.
            ApplicationLevels = 1
            Dim theAppId As String
            theAppId = applicationID()
            Dim i As Integer
            For i = 0 To theAppId.Length - 1
                If theAppId.Chars(i) = "." Then
                    ApplicationLevels += 1
                End If
            Next

            ApplicationLevels = ApplicationLevels

        End Get
    End Property

    ''' <summary>
    ''' Cuts trailing separated parts from the end of sourceString. For "A.B.C" and offset -1,
    ''' InStrRev finds the last dot at position 4 and Left keeps 4 − 1 = 3 characters, giving "A.B".
    ''' A zero or positive offset returns the input unchanged.
    ''' </summary>
    Private Function levelOffsetString(sourceString As String, Optional SeparatorChar As String = ".", Optional levelOffset As Integer = 0) As String
        If (levelOffset >= 0) Then
            Return sourceString
        End If

        Dim spos As Integer
        Dim pos As Integer
        Dim i As Integer

        spos = Len(sourceString)
        pos = spos

        For i = 1 To (-1 * levelOffset)
            pos = InStrRev(sourceString, SeparatorChar, spos)
            If pos = 0 Then
                pos = spos
                Exit For
            End If
        Next
        Return Left(sourceString, pos - Len(SeparatorChar))

    End Function

    ''' <summary>
    ''' Alias of applicationID at level 0. Setting it follows the same defaulting and reset rules.
    ''' </summary>
    Public Property appId() As String
        Get
            Return applicationID()
        End Get
        Set(ByVal Value As String)
            applicationID = Value
        End Set
    End Property
    Public ReadOnly Property requestCode(Optional fullUpdate As Boolean = False) As String
        Get
            ' The request code is the algorithm prefix, a space, and a five-digit numeric hash of
            ' the fingerprint with the attempt code included. The prefix is empty when showprefix
            ' is off, so the code then starts with the space. isReturncodeValid drops the letters
            ' and the space again before computing the expected response.
            requestCode = algorithmPrefix & " " & getHash(fingerprint(True, fullUpdate), 5, CharLists.numbers)
        End Get
    End Property


    ''' <summary>
    ''' Writes an empty value under WINREG_KEY. An empty value makes setValue go on to the INI and
    ''' registry stores even after the XML write has succeeded, so every enabled store is blanked.
    ''' The cache is reset so the next check reads the blank.
    ''' </summary>
    Public Function unRegister() As Boolean
        If setValue("", WINREG_KEY, "", True, True) Then
            MsgBox("Registrierung entfernt")
            reset()
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Builds the machine fingerprint as a 12-character hash of the Windows product ID, the
    ''' computer name, the attempt code, the demo counter string, the system drive serial and the
    ''' application ID at the given level. Only level-0 results are cached. The cache does not take
    ''' includeRegistrationAttempts into account, so a cached value is returned for either setting
    ''' until fullUpdate or reset clears it.
    ''' </summary>
    Public ReadOnly Property fingerprint(Optional includeRegistrationAttempts As Boolean = True, Optional fullUpdate As Boolean = False, Optional levelOffset As Integer = 0) As String
        Get
            Dim fingerprintSource As String = String.Empty
            Dim attemptCode As String = String.Empty
            Dim hashedPrint As String

            Try
                If fullUpdate Then
                    p_fingerPrintCalculated = False
                End If
            Catch
                p_fingerPrintCalculated = False
            End Try

            ' Parent-level fingerprints (negative offsets) are recomputed on every call, because
            ' only level 0 has a cache slot.
            If p_fingerPrintCalculated And levelOffset = 0 Then
                Return p_fingerprint
            End If

            Try
                If includeRegistrationAttempts Then
                    ' Attempts are grouped in tens. 0–9 attempts add nothing, while 23 attempts
                    ' give Int(2.3) = 2 and Chr(65 + 2) = "C", so "CCCCC" is added. The
                    ' fingerprint, and with it the request code, therefore changes after every
                    ' tenth attempt.
                    If Int(regAttempts(levelOffset) / REG_MAX_ATTEMPTS) = 0 Then
                        attemptCode = ""
                    Else
                        Dim c As Char

                        c = Chr(65 + ((Int(regAttempts(levelOffset) / REG_MAX_ATTEMPTS)) Mod 25))
                        attemptCode = New String(c, 5)
                    End If
                End If
            Catch ex As Exception
                attemptCode = ""
            End Try

            Dim demoregUses As String = String.Empty
            Try

                ' For demos, the decrypted registration counter is repeated four times, for
                ' example 20001 becomes "20001200012000120001". With no counter stored, the
                ' current month is used instead, so March gives "3333". Because p_register raises
                ' the counter, each demo registration yields a new fingerprint.
                If isDemo() Then
                    Dim nRegUses As Integer
                    nRegUses = getValue(levelOffset, "", DEMO_REGCOUNTER, 0, False, True)
                    If nRegUses = 0 Then
                        Dim tS As Date = Now
                        demoregUses = tS.Month
                    Else
                        demoregUses = nRegUses.ToString
                    End If
                    Dim i As Integer
                    For i = 1 To 2
                        demoregUses = demoregUses & demoregUses
                    Next
                End If
            Catch ex As Exception

            End Try

            Try
                ' The parts are concatenated in a fixed order. Changing the order or any part
                ' changes every fingerprint, which invalidates stored registrations and issued
                ' response codes.
                fingerprintSource = fingerprintSource & windowsProductId()
                fingerprintSource = fingerprintSource & My.Computer.Name
                fingerprintSource = fingerprintSource & attemptCode
                fingerprintSource = fingerprintSource & demoregUses
                fingerprintSource = fingerprintSource & GetDriveSerialNumber()
                fingerprintSource = fingerprintSource & applicationID(levelOffset)
            Catch ex As Exception
            End Try

            ' If every part failed, a GUID is taken from NetReg_guid.txt in the shared documents
            ' folder so the value stays stable between runs. When that file cannot be read, a new
            ' GUID is generated and a write is attempted.
            If fingerprintSource = "" Then
                Dim fpGUID As String
                Dim guid_FileSpec As String = basepath() & "\" & "NetReg_guid.txt"

                Try
                    Using sr As StreamReader = New StreamReader(guid_FileSpec)
                        fpGUID = sr.ReadLine
                    End Using
                Catch
                    fpGUID = Nothing
                End Try
                If fpGUID Is Nothing Then
                    fpGUID = System.Guid.NewGuid().ToString()

                    Try
                        writeToXLMFile(guid_FileSpec, fpGUID)
                    Catch ex As Exception
                    End Try

                End If

                fingerprintSource = fpGUID
            End If

            ' With the constant at zero, the hashing branch is taken and the fingerprint is the
            ' 12-character getHash result.
            Const disabledZZZ As Integer = 0
            hashedPrint = String.Empty

            If disabledZZZ Then
                hashedPrint = fingerprintSource
            Else
                hashedPrint = getHash(fingerprintSource, 12)
            End If

            If levelOffset = 0 Then
                p_fingerPrintCalculated = True
                p_fingerprint = hashedPrint
            End If

            Return hashedPrint
        End Get
    End Property

    ''' <summary>
    ''' Folds the input into `length` accumulators by column: the character at position k adds its
    ''' character code to accumulator (k mod length), reduced modulo the alphabet size. Each
    ''' accumulator then picks one alphabet character. The alphabet is the digits, A–Z without O, or
    ''' both (35 characters). A first character of "0" is replaced by "1", so the result cannot
    ''' start with zero. Any exception, such as a length of zero, returns Nothing.
    ''' </summary>
    Private Function getHash(fingerprintString As String, Optional ByVal length As Integer = 6, Optional ByVal hashCharacters As CharLists = CharLists.numbers Or CharLists.characters) As String
        Dim i, x, y As Integer
        Dim eval_i() As Integer

        ReDim eval_i(length - 1)

        Dim c_hash As String = String.Empty

        Try

            If (hashCharacters And CharLists.numbers) <> 0 Then
                For i = 48 To 57
                    c_hash = c_hash & Chr(i)
                Next i
            End If

            If (hashCharacters And CharLists.characters) <> 0 Then
                For i = 65 To 90
                    If i <> 79 Then
                        c_hash = c_hash & Chr(i)
                    End If
                Next i
            End If

            ' CInt rounds, so x can exceed the number of full chunks. The bounds checks inside the
            ' loops stop early in that case, and the tail block below handles any leftover
            ' characters using i = x + 1 left over from the loop.
            x = CInt(fingerprintString.Length / length)

            For i = 1 To x

                For y = 1 To length
                    If (i - 1) * length + y > fingerprintString.Length Then
                        Exit For
                    End If
                    Try
                        eval_i(y - 1) = (eval_i(y - 1) + (Asc(fingerprintString.Substring((i - 1) * length + y - 1, 1)))) Mod c_hash.Length
                    Catch ex As Exception
                        Try
                            eval_i(y - 1) = (eval_i(y - 1) + (AscW(fingerprintString.Substring((i - 1) * length + y - 1, 1)))) Mod c_hash.Length
                        Catch exw As Exception
                            eval_i(y - 1) = (eval_i(y - 1) + 1) Mod c_hash.Length
                        End Try
                    End Try
                Next
            Next

            If x * length < fingerprintString.Length Then
                For y = 1 To fingerprintString.Length - x * length
                    If (i - 1) * length + y > fingerprintString.Length Then
                        Exit For
                    End If
                    Try
                        eval_i(y - 1) = (eval_i(y - 1) + (Asc(fingerprintString.Substring((i - 1) * length + y - 1, 1)))) Mod c_hash.Length
                    Catch ex As Exception
                        Try
                            eval_i(y - 1) = (eval_i(y - 1) + (AscW(fingerprintString.Substring((i - 1) * length + y - 1, 1)))) Mod c_hash.Length
                        Catch exw As Exception
                            eval_i(y - 1) = (eval_i(y - 1) + 1) Mod c_hash.Length
                        End Try
                    End Try
                Next
            End If

            ' Example with the digits-only alphabet and length 3 on "ABCDEFG": x = CInt(2.33) = 2.
            ' "ABC" gives 65, 66 and 67 mod 10, that is 5, 6 and 7. "DEF" then gives 3, 5 and 7.
            ' The leftover "G" makes the first accumulator (3 + 71) mod 10 = 4, so the result is
            ' "457".
            getHash = ""
            For y = 1 To length
                If y = 1 And c_hash.Substring(eval_i(y - 1), 1) = "0" Then
                    getHash = getHash & "1"
                Else
                    getHash = getHash & c_hash.Substring(eval_i(y - 1), 1)
                End If

            Next y

        Catch
            getHash = Nothing
        End Try

    End Function

    Friend Function basepath() As String
        ' Shared documents folder plus a fixed subfolder. It is the second XML and INI location,
        ' holds the network licence fallback and the GUID file, and is the folder passed to the
        ' web checks.
        Return System.Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments) & "\AlveNo"
    End Function
    ''' <summary>
    ''' Creates the folder if it is missing and adds an Allow rule granting Modify to the World SID.
    ''' The rule is inherited by subfolders and files, so stores created there later can be written
    ''' by other accounts.
    ''' </summary>
    Sub CreateEveryoneAccessibleDirectory(dirPath As String)
        Dim everyoneId As New SecurityIdentifier(WellKnownSidType.WorldSid, Nothing)
        Dim directoryInfo As DirectoryInfo = System.IO.Directory.CreateDirectory(dirPath)
        Dim dSecurity As DirectorySecurity = directoryInfo.GetAccessControl()
        Dim fSystemAccessRule As New FileSystemAccessRule(everyoneId, FileSystemRights.Modify, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.None, AccessControlType.Allow)
        Dim accessModification As Boolean
        dSecurity.ModifyAccessRule(AccessControlModification.Add, fSystemAccessRule, accessModification)

        directoryInfo.SetAccessControl(dSecurity)
    End Sub
    Private ReadOnly Property fileSpec() As String
        Get
            Dim sFilespec As String
            ' Full path of the XML store in the shared documents folder.
            sFilespec = basepath() & _
                        Path.DirectorySeparatorChar & _
                        XML_REGFILE
            Return sFilespec
        End Get
    End Property

    ''' <summary>
    ''' Returns 1 when ReturnCode matches the response expected for printCode, and a
    ''' WM_ACTIVATE_RESULT value or False otherwise. The algorithm index chosen from the Config
    ''' value selects how the expected response is computed.
    ''' </summary>
    Private Function isReturncodeValid(ReturnCode As String, printCode As String) As Long
        Try
            printCode = removeAlpha(printCode)
            Dim pLen As Integer = Len(printCode)
            ' Exactly five digits must remain after the prefix letter and the space are removed;
            ' requestCode produces that shape.
            If pLen <> 5 Then
                Return WM_ACTIVATE_RESULT.WRONG_LENGTH
            End If

            Dim i As Integer
            Dim nullen As Long
            Dim responseValue As Long = 0

            Dim pos(pLen - 1) As Integer
            Dim sum(pLen - 1) As Integer

            Try
                nullen = removeAlpha(printCode)
                If Err.Number <> 0 Then Return WM_ACTIVATE_RESULT.FINGERPRINT_NOT_NUMERIC

                nullen = ReturnCode
                If Err.Number <> 0 Then Return WM_ACTIVATE_RESULT.RETURNCODE_NOT_NUMERIC
            Catch

            End Try

            Try
                Dim ialgorithmIndex As Integer = algorithmIndex

                Select Case ialgorithmIndex
                    ' Scheme 0 takes digits d1..d5 and computes five sums: the plain sum, the
                    ' position-weighted sum, the sum of d1, d3 and d5, the sum of d2 and d4, and
                    ' the alternating sum. Each is taken mod 10, and they become the digits of the
                    ' response from left to right. For "12345" the sums are 15, 55, 9, 6 and 3, so
                    ' the expected response is 55963.
                    Case 0
                        For i = 0 To pLen - 1
                            pos(i) = Mid(printCode, i + 1, 1)
                        Next
                        For i = 0 To pLen - 1
                            sum(0) = sum(0) + pos(i)
                        Next
                        For i = 0 To pLen - 1
                            sum(1) = sum(1) + pos(i) * (i + 1)
                        Next
                        For i = 0 To pLen - 1 Step 2
                            sum(2) = sum(2) + pos(i)
                        Next
                        For i = 1 To pLen - 1 Step 2
                            sum(3) = sum(3) + pos(i)
                        Next
                        For i = 0 To pLen - 1
                            sum(4) = sum(4) + pos(i) * IIf(i Mod 2 <> 0, -1, 1)
                        Next
                        For i = 0 To pLen - 1
                            sum(i) = sum(i) Mod 10
                            responseValue = responseValue + sum(i) * 10 ^ (pLen - 1 - i)
                        Next
                        Return IIf(nullen = responseValue, _
                                    1, _
                                    WM_ACTIVATE_RESULT.WRONG_CODE)
                    ' These indices compute |cos(√(code × A) × B)| × 10^(5 + C) with the Config
                    ' parameters, format it with at least five digits and keep the last five. A
                    ' leading 0 becomes 1, mirroring requestCode's leading-digit rule. With the
                    ' defaults A = 1, B = 1 and C = 0, the product lies between 0 and 100000.
                    Case 1 To 9, 13, 16, 26
                        Dim theValue As String
                        theValue = Right(Format(Math.Abs(Math.Cos(Math.Sqrt(CLng(printCode) * algorithmParameterA) * algorithmParameterB)) * (10 ^ (5 + algorithmParameterC)), "00000"), 5)
                        If Left(theValue, 1) = "0" Then
                            theValue = "1" & Mid(theValue, 2)
                        End If
                        responseValue = CLng(theValue)

                        Return IIf(nullen = responseValue, _
                                     1, _
                                     WM_ACTIVATE_RESULT.WRONG_CODE)

                    ' Scheme 10 accepts a return code that is the request digits written
                    ' backwards, so "54321" answers "12345".
                    Case 10
                        Dim reversePrint As String = String.Empty
                        For i = ReturnCode.Length - 1 To 0 Step -1
                            reversePrint = reversePrint & ReturnCode.Substring(i, 1)
                        Next

                        Return CBool(reversePrint = printCode)

                End Select
            Catch
                Return False
            End Try
        Catch
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Keeps the characters that IsNumeric accepts, so "B 12345" becomes "12345".
    ''' </summary>
    Function removeAlpha(value As String) As String
        removeAlpha = String.Empty
        Dim c As Char

        For Each c In value.ToCharArray
            If IsNumeric(c) Then
                removeAlpha = removeAlpha & c
            End If
        Next

    End Function

    ''' <summary>
    ''' Stored attempt count for the given level. A plain number is read directly. A value that
    ''' cannot be cast to Integer is taken as the encrypted form, passed through wm_crypt, and has
    ''' 12345 subtracted. If that also fails, the count is 0.
    ''' </summary>
    Private Property regAttempts(Optional offsetLevel As Integer = 0) As Integer
        Get
            Dim myRegAttempts As Integer
            Dim myRegAttemptsString As String
            Try
                myRegAttempts = getValue(offsetLevel, "", REG_ATTEMPTS, p_RegAttemptsCounter)
            Catch ex As InvalidCastException
                myRegAttemptsString = getValue(offsetLevel, "", REG_ATTEMPTS)
                Try
                    myRegAttempts = CLng(wm_functions.wm_crypt(myRegAttemptsString)) - 12345
                    p_RegAttemptsCounter = myRegAttempts
                Catch
                    myRegAttempts = 0
                End Try

            End Try
            p_RegAttemptsCounter = myRegAttempts

            Return myRegAttempts
        End Get
        Set(ByVal value As Integer)
            p_RegAttemptsCounter = value

            Try
                Dim regString As String
                ' The offset 12345 is added before wm_crypt, which the getter removes after
                ' reading. If encryption throws, the plain count is stored instead, and the
                ' getter's direct read handles that form.
                regString = wm_functions.wm_crypt(12345 + value)

                setValue("", REG_ATTEMPTS, regString)
            Catch ex As Exception
                setValue("", REG_ATTEMPTS, p_RegAttemptsCounter)
            End Try

        End Set
    End Property

    ''' <summary>
    ''' Checks a response code typed by the user against the current request code. Already
    ''' registered installations are refused unless they are still in the initial demo state.
    ''' Returns True only when p_register stores the registration.
    ''' </summary>
    Public Function register(Optional ByVal key As String = "") As Boolean
        Try
            register = False

            If Me.isRegistered() And Not (isDemoInitial()) Then
                MsgBox("Die Registrierung ist bereits gültig.")
                Exit Function
            End If

            ' The attempt is counted before validation, so a failed code still raises the count
            ' and, on reaching a multiple of ten, changes the attempt code once the fingerprint is
            ' next recomputed.
            regAttempts = regAttempts + 1
            If isReturncodeValid(key, requestCode()) = 1 Then
                ' A valid code entered during the initial demo writes the full-version marker and
                ' clears the initial-demo marker, so isDemo turns False and the installation
                ' becomes a full version.
                If isDemoInitial() Then
                    setValue("", DEMO_KEY, DEMO_KEY_STRING)
                    setValue("", DEMOINITIAL_KEY, "")
                End If
                register = p_register()

            Else
                MsgBox("Falscher Code.")
                p_isRegistered = False
                Return False
            End If
        Catch
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Stores the current fingerprint as the registration. For demos it first restarts the demo
    ''' clock and counters and raises the encrypted registration counter (stored with XML and
    ''' registry, not INI; the default 20000 makes the first value 20001). The counter is raised
    ''' before the fingerprint is recomputed with fullUpdate, because the counter is part of the
    ''' demo fingerprint; reversing the order would store a fingerprint that the next check no
    ''' longer reproduces.
    ''' </summary>
    Private Function p_register() As Boolean
        p_register = False
        If isDemo() Then
            demoSetDate(Now, demoDateType.RegistrationDate)
            demoSetDate(Now, demoDateType.LastAccessedDate)
            setValue("", DEMO_REGUSES, 0)
            setValue("", DEMO_DAYSUSED, 0)

            Dim nregsCount As Integer
            nregsCount = getValue(0, "", DEMO_REGCOUNTER, 20000, False, True)
            nregsCount = nregsCount + 1
            setValue("", DEMO_REGCOUNTER, nregsCount, True, False, True, True)
        End If

        If setValue("", WINREG_KEY, fingerprint(True, True)) Then
            MsgBox("Registrierung erfolgreich.")
            p_isRegistered = True
            p_isRegisteredTStamp = Now()
            p_register = True
        Else
            MsgBox("Problem bei der Registrierung")
        End If
    End Function

    ''' <summary>
    ''' Returns defaultString unchanged; the key argument does not affect the result, so every
    ''' message text in the class is the German default.
    ''' </summary>
    Private Function ml(key As String, defaultString As String) As String
        Return defaultString
    End Function
    ''' <summary>
    ''' Builds a line such as "Registriert (selbst) - Vollversion". "Hauptanwendung" appears when
    ''' the registration was found at a parent level, and the version type then follows that
    ''' parent's demo state. It reads p_ReadResult, which is filled by the isRegistered call at the
    ''' start.
    ''' </summary>
    Public ReadOnly Property registrationStatus As String
        Get
            Dim isAppRegistered As Long
            Dim regState As String
            Dim demoDetails As String = String.Empty
            Try
                registrationStatus = "- unavailable -"
                isAppRegistered = isRegistered()
                regState = IIf(isAppRegistered, ml("registered", "Registriert"), ml("notregistered", "Nicht Registriert"))

                Dim appType As String
                If isDemo(0) And isDemoInitial() Then
                    appType = IIf(isAppRegistered, ml("demoinitial", "befristete Version"), ml("demoover", "Frist abgelaufen"))
                Else
                    appType = IIf(isDemo(0), ml("demoversion", "Demoversion"), ml("fullversion", "Vollversion"))
                End If

                If isAppRegistered Then
                    With p_ReadResult
                        If .levelOffset = 0 Then
                            demoDetails = "(" & ml("self", "selbst") & ")"
                        Else
                            demoDetails = "(" & ml("regmainapp", "Hauptanwendung") & ")"
                            appType = IIf(isDemo(-1), ml("demoversion", "Demoversion"), ml("fullversion", "Vollversion"))
                        End If
                    End With
                End If

                registrationStatus = regState & " " & demoDetails & " - " & appType
            Catch

            End Try
        End Get
    End Property
    ''' <summary>
    ''' For demos, shows the days left: DEMO_DAYS minus the whole days since the demo registration
    ''' date. With 14 demo days and a registration 10 days ago it shows "4 Tage verbleiben"; zero or
    ''' fewer days left gives an empty string.
    ''' </summary>
    Public ReadOnly Property registrationStatusDetails As String
        Get
            If isDemo() Then
                Dim asdf As Date = demoGetDate(demoDateType.RegistrationDate, 0)
                Dim nDate As Date = Now()
                Dim dDiff As Long
                dDiff = DEMO_DAYS() - DateDiff(DateInterval.Day, asdf, nDate)
                If dDiff > 0 Then
                    Return String.Format(ml("daysleft", "{0} Tage verbleiben"), dDiff)
                End If
            End If
            Return ""
        End Get
    End Property
    Private Function IIfReg(correctValue As Object, unRegValue As Object) As Object
        ' Returns correctValue for registered installations and unRegValue otherwise; snow_z uses
        ' it to return 0 when not registered.
        IIfReg = IIf(isRegistered(), correctValue, unRegValue)
    End Function
    ''' <summary>
    ''' True when the full-version marker is absent and the initial-demo marker is stored. With
    ''' hasToBeVergin, the demo registration counter must also be absent, which makes runDemoInitial
    ''' auto-register only before the first demo registration.
    ''' </summary>
    Public ReadOnly Property isDemoInitial(Optional hasToBeVergin As Boolean = False) As Boolean
        Get
            isDemoInitial = False
            Dim regString As String = ""
            Dim regStringalt As String = ""
            Dim hasUses As String = ""
            regString = getValue(0, "", DEMO_KEY)
            regStringalt = getValue(0, "", DEMOINITIAL_KEY)
            hasUses = getValue(0, "", DEMO_REGCOUNTER, "", False, True)
            If regString = DEMO_KEY_STRING Then
                isDemoInitial = False
            Else
                isDemoInitial = ((regStringalt = DEMOINITIAL_KEY_STRING) And (Not hasToBeVergin Or hasUses = ""))
            End If
        End Get
    End Property
    ''' <summary>
    ''' A demo unless the full-version marker is stored either for this application or for its
    ''' parent level (-1), so a fully licensed main application also makes its sub-applications full
    ''' versions.
    ''' </summary>
    Public ReadOnly Property isDemo(Optional level As Integer = 0) As Boolean
        Get
            Dim regString As String
            regString = getValue(0, "", DEMO_KEY, "")
            isDemo = (regString <> DEMO_KEY_STRING)
            If isDemo Then
                regString = getValue(-1, "", DEMO_KEY, "")
                If regString = DEMO_KEY_STRING Then
                    isDemo = False
                End If
            End If
        End Get
    End Property
    Public Function testWritePermission() As Boolean
        Dim testDir As String = String.Empty

        ' Tests the folder holding this assembly by creating and deleting a file. Any failure
        ' shows the exception text and returns False.
        testDir = Directory.GetParent(GetType(c_WMReg).Assembly.Location).FullName

        ' Only tests the rights that are there: the program folder's rights stay as installed.

        Try
            Dim writer As StreamWriter = New StreamWriter(testDir & Path.DirectorySeparatorChar & "TestPermission.txt")
            writer.WriteLine("Hello World at " & DateTime.Today.ToString())
            writer.Close()
            System.IO.File.Delete(testDir & Path.DirectorySeparatorChar & "TestPermission.txt")
        Catch ex As Exception
            MsgBox(ex.ToString())
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Candidate store files in a fixed order: the program folder if the file exists there, then
    ''' the shared documents folder, where an empty file is created when the folder exists. The
    ''' Windows temp folder is tried only when both give nothing. getValue reads the list in this
    ''' order, and setValue reverses it.
    ''' </summary>
    Function filePathList(fileName As String) As List(Of String)
        Dim candidate As String = String.Empty

        filePathList = New List(Of String)

        Try
            candidate = Path.Combine(Directory.GetParent(GetType(c_WMReg).Assembly.Location).FullName, fileName)
            If File.Exists(candidate) Then
                filePathList.Add(candidate)
            End If
        Catch ex As Exception

        End Try

        Try
            candidate = Path.Combine(basepath(), fileName)
            If File.Exists(candidate) Then
                filePathList.Add(candidate)
            ElseIf Directory.Exists(Path.GetDirectoryName(candidate)) Then
                File.Create(candidate).Dispose()
                filePathList.Add(candidate)
            End If
        Catch ex As Exception

        End Try

        If filePathList.Count = 0 Then
            Try
                candidate = Path.Combine(Environment.ExpandEnvironmentVariables("%SystemRoot%\Temp"), fileName)
                If File.Exists(candidate) Then
                    filePathList.Add(candidate)
                ElseIf Directory.Exists(Path.GetDirectoryName(candidate)) Then
                    File.Create(candidate).Dispose()
                    filePathList.Add(candidate)
                End If
            Catch ex As Exception

            End Try
        End If

        Return filePathList
    End Function

    ''' <summary>
    ''' Reads one value for the application at the given level. The XML file is tried first, the INI
    ''' file next if XML gave nothing, and the registry last; the first non-empty source wins. The
    ''' result is decrypted when requested. defaultValue is returned and p_ReadResult.success is
    ''' cleared when no source has the value.
    ''' </summary>
    Private Function getValue(levelOffset As Integer, Optional subSection As String = "", Optional valueName As String = "", Optional defaultValue As Object = Nothing, Optional saveAccessType As Boolean = False, Optional decrypt As Boolean = False) As Object
        Dim regKey As String = String.Empty
        Dim keyValue As String = String.Empty
        Dim xmlValue As String = String.Empty
        Dim iniValue As String = String.Empty

        Dim regSuccess As Boolean = False
        Dim iniSuccess As Boolean = False
        Dim xmlSuccess As Boolean = False

        getValue = defaultValue

        ' A backslash in valueName moves its leading part into subSection. "Contact\Phone" with an
        ' empty subsection becomes subsection "Contact" and value "Phone".
        Dim pos As Integer = InStrRev(valueName, regSeparatorChar)

        If pos > 0 Then
            If subSection <> "" Then
                subSection = subSection & regSeparatorChar
            End If
            subSection = subSection & Left(valueName, pos - Len(regSeparatorChar))
            valueName = Mid(valueName, pos + Len(regSeparatorChar))
        End If

        ' For ID "A.B", the base becomes the registry root followed by \A\B, then \Contact when a
        ' subsection is given. The registry read uses this base as its key path.
        Dim xmlBase As String = pRegPathName(levelOffset)

        If subSection <> "" Then
            xmlBase = xmlBase & regSeparatorChar & subSection
        End If

        xmlBase = Replace(xmlBase, xmlSeparatorChar, regSeparatorChar)

        regKey = xmlBase & regSeparatorChar & valueName
        ' ------------ XML Section --------------
        Dim regFile As String

        Dim filespecList As New List(Of String)
        filespecList = filePathList(XML_REGFILE)

        If filespecList.Count > 0 Then
            ' XPath of the form //Application[@ID="A.B"]/Contact/Phone, built from the application
            ' ID at the requested level.
            Dim xmlXPath As String = xmlGetXPath(levelOffset, subSection, valueName)

            For Each regFile In filespecList
                Dim xpd As XPath.XPathDocument
                Dim xpr As XPath.XPathNavigator
                Dim xpn As XPath.XPathNavigator

                Try
                    Using xmlIn As XmlReader = XmlReader.Create(regFile, New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Ignore, .XmlResolver = Nothing})
                        xpd = New XPath.XPathDocument(xmlIn)
                    End Using
                    xpr = xpd.CreateNavigator()

                    xpn = xpr.SelectSingleNode(xmlXPath)
                    If xpn IsNot Nothing Then
                        ' The first file that yields a non-empty value wins; later files are still
                        ' opened but not used. A file that is empty or unparsable is skipped
                        ' through the exception handler.
                        If xmlValue = String.Empty Then
                            xmlValue = xpn.Value
                            If xmlValue <> String.Empty Then
                                If saveAccessType Then
                                    p_ReadResult.fileName = regFile
                                End If
                                xmlSuccess = True
                            End If
                        End If
                    End If
                Catch ex As Exception

                End Try
            Next
        End If

        ' ------------ INI Section --------------
        If Not xmlSuccess Then
            Dim ini As New c_wmINI
            Dim mainString As String

            filespecList = filePathList(INI_REGFILE)

            If filespecList.Count > 0 Then
                ' INI layout: the registry root and backslash are stripped, the last segment
                ' becomes the key, and the rest becomes the section with backslashes turned into
                ' underscores. For ID "A.B" and "Contact\Phone", that is section "A_B_Contact" and
                ' key "Phone".
                Dim mainKey As String = WINREG_KEY


                If Me.applicationID() = "" Then
                    mainString = "application"
                Else
                    mainString = regKey
                    mainString = Replace(regKey, "SOFTWARE" & regSeparatorChar & "AlveNo" & regSeparatorChar, "", 1, 1)
                    pos = InStrRev(mainString, regSeparatorChar)
                    If pos > 0 Then

                        mainKey = Mid(mainString, pos + 1)
                        mainString = Left(mainString, pos - 1)
                    Else
                        mainKey = WINREG_KEY
                    End If
                    mainString = Replace(mainString, regSeparatorChar, iniSeparatorChar)
                End If

                For Each regFile In filespecList
                    Try
                        ini.iniFileName = regFile

                        If iniValue = String.Empty Then
                            iniValue = ini.getINI(mainString, mainKey, VALUE_NOT_FOUND, False, False)
                            If iniValue <> VALUE_NOT_FOUND Then
                                iniSuccess = True
                                With p_ReadResult
                                    If saveAccessType Then
                                        .fileName = ini.iniFileName
                                        .accessType = WM_REGACCESSTYPE.INIFile
                                    End If
                                End With
                            Else
                                iniValue = ""
                            End If
                        End If
                    Catch

                    End Try
                Next
            End If
        End If


        ' The registry is read after the file stores, but its value is used only when neither file
        ' store produced one, as the If chain below shows.
        If Not (xmlSuccess And iniSuccess) Then
            Try
                Dim regKeyObject As RegistryKey = Registry.LocalMachine.OpenSubKey(xmlBase)
                If IsNothing(regKeyObject) Then
                    ' When the key is missing in the native view, the 32-bit redirected path is
                    ' tried.
                    xmlBase = Replace(xmlBase, "SOFTWARE", "SOFTWARE\Wow6432Node")
                    regKeyObject = Registry.LocalMachine.OpenSubKey(xmlBase)
                End If
                keyValue = regKeyObject.GetValue(valueName, VALUE_NOT_FOUND)
                If keyValue <> VALUE_NOT_FOUND Then
                    regSuccess = True
                Else
                    keyValue = ""
                End If
            Catch

            End Try
        End If

        ' XML takes precedence over INI, and INI over the registry. INI values are decrypted with
        ' the second flag set, matching the INI branch of setValue.
        If xmlSuccess Then
            If saveAccessType Then
                p_ReadResult.accessType = WM_REGACCESSTYPE.XMLFile
            End If
            p_ReadResult.success = True
            If decrypt Then
                getValue = wm_decrypt(xmlValue, False)
            Else
                getValue = xmlValue
            End If
        ElseIf iniSuccess Then
            If saveAccessType Then
                p_ReadResult.accessType = WM_REGACCESSTYPE.INIFile
            End If
            p_ReadResult.success = True
            If decrypt Then
                getValue = wm_decrypt(iniValue, True)
            Else
                getValue = iniValue
            End If
        ElseIf regSuccess Then
            If saveAccessType Then
                p_ReadResult.accessType = WM_REGACCESSTYPE.Registry
            End If
            p_ReadResult.success = True
            If decrypt Then
                getValue = wm_decrypt(keyValue, False)
            Else
                getValue = keyValue
            End If
        Else
            p_ReadResult.success = False
        End If

    End Function

    ''' <summary>
    ''' Strips the registry root and a backslash from a key path, so "&lt;root&gt;\A\B" becomes
    ''' "A\B". Paths without the root are returned unchanged.
    ''' </summary>
    Private Function removeDefaultRegistryPath(keyPath) As String
        If InStr(LCase(keyPath), LCase("SOFTWARE" & regSeparatorChar & "AlveNo" & regSeparatorChar)) >= 1 Then
            removeDefaultRegistryPath = Mid(keyPath, Len("SOFTWARE" & regSeparatorChar & "AlveNo" & regSeparatorChar) + 1)
        Else
            removeDefaultRegistryPath = keyPath
        End If
    End Function

    Private Function xmlGetXPath(levelOffset As Integer, subSection As String, valueName As String)
        ' For ID "A.B" with subsection "Config" and value "idx", this gives
        ' //Application[@ID="A.B"]/Config/idx.
        xmlGetXPath = "//" & XML_APPLICATION & _
                               "[@" & XML_ID & "=" & Chr(34) & _
                               applicationID(levelOffset) & Chr(34) & "]"

        If subSection <> "" Then
            xmlGetXPath = xmlGetXPath & "/" & subSection
        End If
        If valueName <> "" Then
            xmlGetXPath = xmlGetXPath & "/" & valueName
        End If
    End Function

    Private Function xmlPathToXPath(xmlPath As String, valueName As String, Optional CaseSensitive As Boolean = False, Optional startPath As String = "") As String
        If startPath <> "" Then
            xmlPathToXPath = startPath & "/"
        Else
            xmlPathToXPath = ""
        End If

        If CaseSensitive Then
            xmlPathToXPath = xmlPathToXPath _
                            & "key[@name=" & Chr(34) _
                            & Replace(xmlPath, xmlSeparatorChar, Chr(34) & "]/key[@name=" & Chr(34)) _
                            & Chr(34) & "]/"
            xmlPathToXPath = xmlPathToXPath _
                            & String.Format("value[@name={0}{1}{0}]", Chr(34), valueName, Chr(34))
        Else
            xmlPathToXPath = xmlPathToXPath _
                            & "key[translate(@name, " & Chr(34) _
                            & "ABCDEFGHIJKLMNOPQRSTUVWXYZ" & Chr(34) _
                            & ", " & Chr(34) _
                            & "abcdefghijklmnopqrstuvwxyz" & Chr(34) _
                            & ") = " & Chr(34) _
                            & Replace(LCase(xmlPath), xmlSeparatorChar, Chr(34) _
                                                                        & "]/key[translate(@name, " & Chr(34) _
                                                                        & "ABCDEFGHIJKLMNOPQRSTUVWXYZ" & Chr(34) _
                                                                        & ", " & Chr(34) _
                                                                        & "abcdefghijklmnopqrstuvwxyz" & Chr(34) _
                                                                        & ") = " & Chr(34)) _
                            & Chr(34) _
                            & "]/"
            xmlPathToXPath = xmlPathToXPath _
                            & String.Format("value[translate(@name, " & Chr(34) _
                            & "ABCDEFGHIJKLMNOPQRSTUVWXYZ" & Chr(34) _
                            & ", " & Chr(34) _
                            & "abcdefghijklmnopqrstuvwxyz" & Chr(34) _
                            & ") = {0}{1}{0}]" _
                             , Chr(34), LCase(valueName), Chr(34))
        End If

        If Left(xmlPathToXPath, 1) <> "/" Then
            xmlPathToXPath = "/" & xmlPathToXPath
        End If
    End Function

    ''' <summary>
    ''' Server registration. The argument must equal the fixed token, and svrReg.inf in the
    ''' installation directory must hold a line whose default six-character getHash equals the
    ''' second line. A missing file or any error returns False.
    ''' </summary>
    Public Function svrReg(key As String) As Boolean
        Try
            If key <> "AAA" Then
                Return False
            End If

            Dim filespec As String = ObdeZo.Basics.Paths.AlveNoInstallationDirectory
            filespec = Path.Combine(filespec, "svrReg.inf")

            If File.Exists(filespec) Then
                Dim r As StreamReader = New StreamReader(filespec)
                Dim l1 As String = r.ReadLine()
                Dim l2 As String = r.ReadLine()
                r.Close()
                Return (l2 = getHash(l1))
            End If
        Catch
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Writes one value. The XML store is tried first, and the INI and registry stores follow only
    ''' when enabled and either nothing succeeded yet or the value is empty. An empty value is
    ''' therefore written to every enabled store, which is how unRegister clears a registration. The
    ''' return value is p_WriteResult.success.
    ''' </summary>
    Private Function setValue(Optional subSection As String = "", Optional valueName As String = "", Optional value As Object = Nothing, Optional useXML As Boolean = True, Optional useINI As Boolean = False, Optional useRegistry As Boolean = True, Optional encrypt As Boolean = False) As Boolean
        Dim myCryptValue As Object
        Dim regFile As String
        Dim pos As Integer = InStrRev(valueName, regSeparatorChar)

        If pos > 0 Then
            If subSection <> "" Then
                subSection = subSection & regSeparatorChar
            End If
            subSection = subSection & Left(valueName, pos - Len(regSeparatorChar))
            valueName = Mid(valueName, pos + Len(regSeparatorChar))
        End If

        If useXML Then
            Dim filespecList As New List(Of String)

            filespecList = filePathList(XML_REGFILE)

            If filespecList.Count > 0 Then
                ' Reversed, so the shared documents file is written before the program-folder
                ' file; the first successful write ends the loop.
                filespecList.Reverse()
                p_WriteResult.success = False

                For Each regFile In filespecList
                    Try
                        If encrypt Then
                            myCryptValue = wm_encrypt(value)
                        Else
                            myCryptValue = value
                        End If

                        If writeToXLMFile(regFile, , subSection, valueName, myCryptValue) Then
                            With p_WriteResult
                                .accessType = WM_REGACCESSTYPE.XMLFile
                                .success = True
                                .fileName = regFile
                            End With
                            Exit For
                        End If
                    Catch ex As Exception
                        p_WriteResult.success = False
                    End Try
                Next
            End If
        End If

        ' ------------ INI Section --------------
        If useINI AndAlso (Not p_WriteResult.success Or value = "") Then
            Dim ini As New c_wmINI
            Dim filespecList As New List(Of String)
            Dim keyString As String
            Dim mainString As String
            Dim mainKey As String
            filespecList = filePathList(INI_REGFILE)

            If filespecList.Count > 0 Then
                filespecList.Reverse()

                ' The INI key is the value name and the section is built from the application path
                ' plus subsection, with the root removed and backslashes turned into underscores,
                ' matching what getValue reads.
                mainKey = WINREG_KEY

                If Me.applicationID() = "" Then
                    mainString = "application"
                Else
                    keyString = pRegPathName()
                    If subSection <> "" Then
                        keyString = keyString & regSeparatorChar & subSection
                    End If
                    mainKey = valueName
                    mainString = keyString
                    mainString = Replace(mainString, "SOFTWARE" & regSeparatorChar & "AlveNo" & regSeparatorChar, "", 1, 1)
                End If
                mainString = Replace(mainString, regSeparatorChar, iniSeparatorChar)

                For Each regFile In filespecList
                    Try
                        If encrypt Then
                            myCryptValue = wm_encrypt(value, True)
                        Else
                            myCryptValue = value
                        End If

                        ini.iniFileName = regFile
                        If ini.writeINI(mainString, mainKey, myCryptValue) Then
                            With p_WriteResult
                                If Not .success Then
                                    .success = True
                                    .accessType = WM_REGACCESSTYPE.INIFile
                                    .fileName = regFile
                                End If
                            End With
                            Exit For
                        End If
                    Catch

                    End Try
                Next
            End If
        End If

        ' The registry write targets the application's key at level 0 without the subsection, with
        ' the 32-bit path as a fallback. An exception during the write is swallowed and leaves the
        ' write result unchanged.
        If (useRegistry AndAlso ((Not p_WriteResult.success) Or value.ToString = "")) Then
            Dim xmlBase As String = pRegPathName(0)

            Try
                Dim regKeyObject As RegistryKey = Registry.LocalMachine.OpenSubKey(xmlBase)
                If IsNothing(regKeyObject) Then
                    xmlBase = Replace(xmlBase, "SOFTWARE", "SOFTWARE\Wow6432Node")
                    regKeyObject = Registry.LocalMachine.OpenSubKey(xmlBase)
                End If
                If encrypt Then
                    myCryptValue = wm_encrypt(value)
                Else
                    myCryptValue = value
                End If
                regKeyObject.SetValue(valueName, myCryptValue)
                With p_WriteResult
                    If Not .success Then
                        .accessType = WM_REGACCESSTYPE.Registry
                        .success = True
                        .fileName = ""
                    End If
                End With

            Catch

            End Try
        End If

        Return p_WriteResult.success

    End Function

    ''' <summary>
    ''' Returns the path up to the last separator, so "a\b\c" gives "a\b"; a path without a
    ''' separator is returned as is.
    ''' </summary>
    Private Function getParentPath(path As String, Optional separator As String = regSeparatorChar)
        Dim pos As Integer = InStrRev(path, separator)
        If pos > 0 Then
            getParentPath = Left(path, pos - Len(separator))
        Else
            getParentPath = path
        End If
    End Function


    ''' <summary>
    ''' Registry key for the application at a level: the root followed by the ID with dots turned
    ''' into backslashes, so "A.B" maps to &lt;root&gt;\A\B.
    ''' </summary>
    Private Function pRegPathName(Optional levelOffset As Integer = 0)
        pRegPathName = WINREG_PATH & _
                        IIf(applicationID(levelOffset) = "", _
                                  "\application", _
                                  regSeparatorChar & _
                                    Replace(applicationID(levelOffset), _
                                            ".", _
                                            regSeparatorChar))
    End Function

    ''' <summary>
    ''' Public registration check. It starts at one of the five long-named properties, picked at
    ''' random, and returns whatever that chain yields; any exception yields False.
    ''' </summary>
    Public ReadOnly Property isRegistered(Optional levelOffset As Integer = 0) As Boolean
        Get
            Try

                Dim getRegisteredChecked As Boolean = False

                Randomize()
                Dim intervalSeconds As String
                ' Floor(5 × Rnd) + 1 gives an index from 1 to 5, the range
                ' registrationPropertyName formats into property names.
                intervalSeconds = CInt(Math.Floor(5 * Rnd())) + 1
                getRegisteredChecked = CallByName(Me, registrationPropertyName(intervalSeconds), CallType.Get, levelOffset)

                Return getRegisteredChecked
            Catch
                Return False
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Clears the check timestamp and the fingerprint cache, so the next check reads the stores and
    ''' rebuilds the fingerprint.
    ''' </summary>
    Sub reset()
        p_isRegisteredTStamp = Nothing
        p_fingerPrintCalculated = False
    End Sub

    ''' <summary>
    ''' The actual check behind the property chain. Within the 900-second window it reuses
    ''' p_isRegistered. Otherwise it applies the demo limits once per object, compares the stored
    ''' registration with the current fingerprint and with the older fingerprint form, and falls
    ''' back to the parent level. The server, web and network checks below run on every call while
    ''' the result is False.
    ''' </summary>
    Private ReadOnly Property pisRegisteredInterval_10(Optional levelOffset As Integer = 0) As Boolean
        Get
            Dim tsNow As Date = Now()
            Dim tsDiff As TimeSpan = New TimeSpan(tsNow.Ticks - p_isRegisteredTStamp.Ticks)

            ' Ticks of zero mean no check has run since construction or reset. Non-zero levels
            ' bypass the cache because it holds the level-0 result.
            If p_isRegisteredTStamp.Ticks = 0 _
                    Or tsDiff.TotalSeconds > CHECKINTERVAL_MINUTES * 60 _
                    Or levelOffset <> 0 Then

                ' Demo limits apply before the stored registration is looked at. An expired demo
                ' returns False without updating the cache timestamp, so the next call checks
                ' again. A failing own level may still pass through its parent level's demo state.
                If isDemo() AndAlso Not p_DemoAccessedThisTime Then
                    If Not demoDateValid() Then
                        If isDemo(-1) Then
                            If Not demoDateValid(-1) Then Return False
                        Else
                            Return False
                        End If
                    End If

                    If Not demoIncCounter() Then
                        If isDemo(-1) Then
                            If demoIncCounter(-1) Then Return False
                        Else
                            Return False
                        End If
                    End If

                    p_DemoAccessedThisTime = True
                End If

                ' saveAccessType records which file or store supplied the value in p_ReadResult,
                ' for registrationStatus and showInfoMsg.
                Dim myRegs As String = getValue(levelOffset, "", WINREG_KEY, "", True)

                p_isRegistered = (myRegs = fingerprint(True, False, levelOffset))

                If p_isRegistered Then
                    p_ReadResult.version = "2.0"
                Else
                    ' Accepts a registration written in the older fingerprint form from c_oldReg,
                    ' recorded as version "1.0"; the current form is recorded as "2.0".
                    p_isRegistered = (myRegs = c_oldReg.pgetFingerprint(applicationID(levelOffset)))

                    If p_isRegistered Then
                        p_ReadResult.version = "1.0"
                    End If
                End If
                ' An unregistered sub-application at level 0 is accepted when its parent (level
                ' -1) is registered. Otherwise the level that decided the result is stored for
                ' registrationStatus.
                If Not p_isRegistered And ApplicationLevels > 1 And levelOffset = 0 Then
                    p_isRegistered = Me.isRegistered(levelOffset - 1)
                Else
                    p_ReadResult.levelOffset = levelOffset
                End If

                p_isRegisteredTStamp = Now()

            End If

            ' These alternatives are tried in order, each only while the result is still False,
            ' and they run even when the cached result was used.
            If Not p_isRegistered Then p_isRegistered = svrReg("AAA")
            If Not p_isRegistered Then p_isRegistered = Me.isWWWRegistered
            If Not p_isRegistered Then p_isRegistered = Me.isNetworkRegistration

            Return p_isRegistered
        End Get
    End Property


    Public ReadOnly Property isUserHeadersAllowed() As Boolean
        Get
            Dim userHeadersAllowed As Boolean = False

            Try
                ' Reads the header value from the application's key in the 64-bit view first and
                ' then in the 32-bit view; a missing key throws and moves on to the next view.
                For Each view In {RegistryView.Registry64, RegistryView.Registry32}
                    Try
                        Dim checkValue As String = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, view).OpenSubKey(pRegPathName()).GetValue(HEADER_KEY)

                        If checkValue = HEADER_KEY_STRING Then
                            userHeadersAllowed = True
                            Exit For
                        End If
                    Catch ex As Exception

                    End Try
                Next
            Catch ex As Exception

            End Try

            Return userHeadersAllowed
        End Get
    End Property

    ''' <summary>
    ''' One link of the randomised property chain. It draws an index from 1 to 5; its own index 1
    ''' ends the chain in pisRegisteredInterval_10, and any other index continues to that property
    ''' by name. Each hop ends the chain with probability one fifth.
    ''' </summary>
    Public ReadOnly Property O010000O111O1O1111IOI0IIOI0011O0OI1I1001O11111OO1110I0OIO1O0OOOOO10O010IIIOO1O111OIOI01OO1I10001IO1O(Optional levelOffset As Integer = 0) As Boolean
        Get
            Dim ownIndex As Integer = 1
            Dim nextIndex As String = String.Empty
            Try
                Randomize()
                nextIndex = CInt(Math.Floor(5 * Rnd())) + 1
            Catch ex As Exception
            End Try
            If nextIndex = ownIndex Then
                nextIndex = ""
            End If

            If nextIndex = "" Then
                Return pisRegisteredInterval_10(levelOffset)
            Else
                Return CallByName(Me, registrationPropertyName(nextIndex), CallType.Get, levelOffset)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Inserts the index at each placeholder. Indices 1 to 5 produce exactly the names of the five
    ''' chain properties, so renaming one of them breaks CallByName for that index.
    ''' </summary>
    Public Function registrationPropertyName(index As String) As String
        Return String.Format("O010000O111O1O{0}111IOI0IIOI0011O0OI{0}I100{0}O1{0}{0}11OO{0}110I0OIO{0}O0OOOOO10O010IIIOO1O{0}{0}1OIOI0{0}OO{0}I1000{0}IO{0}O", index)
    End Function

    ''' <summary>
    ''' Same chain link with own index 2. A failing random draw leaves the index empty, which also
    ''' ends the chain.
    ''' </summary>
    Public ReadOnly Property O010000O111O1O2111IOI0IIOI0011O0OI2I1002O12211OO2110I0OIO2O0OOOOO10O010IIIOO1O221OIOI02OO2I10002IO2O(Optional levelOffset As Integer = 0) As Boolean
        Get
            Dim ownIndex As Integer = 2
            Dim nextIndex As String = String.Empty
            Try
                Randomize()
                nextIndex = CInt(Math.Floor(5 * Rnd())) + 1
                If nextIndex = ownIndex Then
                    nextIndex = ""
                End If
            Catch ex As Exception
            End Try

            If nextIndex = "" Then
                Return pisRegisteredInterval_10(levelOffset)
            Else
                Return CallByName(Me, registrationPropertyName(nextIndex), CallType.Get, levelOffset)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Variant of the chain link that compares the chosen property name with the name of the
    ''' running method, ignoring case, instead of comparing indices.
    ''' </summary>
    Public ReadOnly Property O010000O111O1O3111IOI0IIOI0011O0OI3I1003O13311OO3110I0OIO3O0OOOOO10O010IIIOO1O331OIOI03OO3I10003IO3O(Optional levelOffset As Integer = 0) As Boolean
        Get
            Dim propertyName As String = String.Empty
            Dim nextIndex As String = String.Empty
            Try
                propertyName = "isRegistered"
                Randomize()
                nextIndex = CInt(Math.Floor(5 * Rnd())) + 1
                propertyName = registrationPropertyName(nextIndex)
            Catch ex As Exception
            End Try

            If LCase(propertyName) = LCase(System.Reflection.MethodBase.GetCurrentMethod().Name) Then
                Return pisRegisteredInterval_10(levelOffset)
            Else
                Return CallByName(Me, propertyName, CallType.Get, levelOffset)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same chain link with own index 4.
    ''' </summary>
    Public ReadOnly Property O010000O111O1O4111IOI0IIOI0011O0OI4I1004O14411OO4110I0OIO4O0OOOOO10O010IIIOO1O441OIOI04OO4I10004IO4O(Optional levelOffset As Integer = 0) As Boolean
        Get
            Dim ownIndex As Integer = 4
            Dim nextIndex As String = String.Empty
            Try
                Randomize()
                nextIndex = CInt(Math.Floor(5 * Rnd())) + 1
                If nextIndex = ownIndex Then
                    nextIndex = ""
                End If
            Catch ex As Exception
            End Try

            If nextIndex = "" Then
                Return pisRegisteredInterval_10(levelOffset)
            Else
                Return CallByName(Me, registrationPropertyName(nextIndex), CallType.Get, levelOffset)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same chain link with own index 5.
    ''' </summary>
    Public ReadOnly Property O010000O111O1O5111IOI0IIOI0011O0OI5I1005O15511OO5110I0OIO5O0OOOOO10O010IIIOO1O551OIOI05OO5I10005IO5O(Optional levelOffset As Integer = 0) As Boolean
        Get
            Dim ownIndex As Integer = 5
            Dim nextIndex As String = String.Empty
            Try
                Randomize()
                nextIndex = CInt(Math.Floor(5 * Rnd())) + 1
                If nextIndex = ownIndex Then
                    nextIndex = ""
                End If
            Catch ex As Exception
            End Try

            If nextIndex = "" Then
                Return pisRegisteredInterval_10(levelOffset)
            Else
                Return CallByName(Me, registrationPropertyName(nextIndex), CallType.Get, levelOffset)
            End If
        End Get
    End Property


    ''' <summary>
    ''' Starts with the default application ID and an empty cache, so the first isRegistered call
    ''' reads the stores.
    ''' </summary>
    Public Sub New()
        p_checked = False
        p_isRegistered = False
        p_applicationId = DEFAULT_APPLICATIONID

        reset()
        p_fingerPrintCalculated = False
    End Sub

    ''' <summary>
    ''' Diagnostic message box covering the ID, the registration result, the web licence state, the
    ''' algorithm settings, the fingerprint and the source of the last read. The network line
    ''' depends on isNetworkRegistration having been evaluated, which the isRegistered call above
    ''' does while the result is False.
    ''' </summary>
    Sub showInfoMsg()
        Dim msg As String = String.Empty

        msg = msg & "ApplicationID: " & Me.applicationID() & vbCrLf
        msg = msg & "Registered: " & Me.isRegistered().ToString & vbCrLf

        If WWWFileExists Then
            msg = msg & "    WebLizenz: " & vbCrLf
            msg = msg & "        File: existiert" & vbCrLf
            msg = msg & "        Web-Zugang: " & IIf(WWWAccessGranted, "ja", "nein") & vbCrLf
            msg = msg & "        Gültig: " & IIf(isWWWRegistered, "ja", "nein") & vbCrLf
        End If

        If p_isNetworkRegistration Then
            msg = msg & "    Netzlizenz: " & p_isNetworkRegistration.ToString & vbCrLf
        End If

        msg = msg & String.Format("Algorithm: #{0} [{1}]", algorithmIndex, algorithmPrefix) & vbTab
        msg = msg & String.Format("(a={0}, b={1}, c={2})", algorithmParameterA, algorithmParameterB, algorithmParameterC) & vbCrLf

        msg = msg & String.Format("Fingerprint: {0}", fingerprint()) & vbCrLf

        If Not IsNothing(p_ReadResult) Then
            With p_ReadResult
                msg = msg & String.Format("Registration read from {0}{1}", .accessType.ToString, IIf(.accessType = WM_REGACCESSTYPE.Registry, "", String.Format(" ({0})", .fileName))) & vbCrLf

                msg = msg & String.Format("Level: {0}, Version: {1}", .levelOffset, .version)
            End With
        End If
        MsgBox(msg, vbInformation + vbOKOnly, String.Format("Registration Paramaters ({0}-bit)", bitness()))
    End Sub

    Function bitness() As Integer
        ' Pointer size tells whether the process runs as 64-bit or 32-bit, regardless of the
        ' operating system.
        If IntPtr.Size = 8 Then ' 64-bit
            Return 64
        End If
        Return 32
    End Function
    ''' <summary>
    ''' Product ID read from the DigitalProductId value in the 64-bit registry view first and the
    ''' 32-bit view second. An empty result leaves that part out of the fingerprint.
    ''' </summary>
    Private Function windowsProductId()
        Dim productID As String = String.Empty
        Dim productID32 As String = String.Empty
        Dim localObj = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)

        localObj = localObj.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion")

        If Not IsNothing(localObj) Then
            Dim digitalProduct = localObj.GetValue("DigitalProductId")

            productID = BufferToProductId(digitalProduct)
        End If

        If productID <> "" Then
            windowsProductId = productID
        Else
            Dim localObj32 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)

            localObj32 = localObj32.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion")

            If Not IsNothing(localObj32) Then
                Dim digitalProduct32 = localObj32.GetValue("DigitalProductId")

                productID32 = BufferToProductId(digitalProduct32)
            End If

            windowsProductId = productID32
        End If

    End Function
    Public ReadOnly Property getFingerprintCode() As String
        Get
            ' Same value as requestCode without a full update; the mail and URL helpers use it.
            Return requestCode()
        End Get
    End Property

    ''' <summary>
    ''' Volume serial of the drive holding the Windows system folder, read through the
    ''' Scripting.FileSystemObject COM object. A drive that is not ready gives -1, which Hex turns
    ''' into sixteen F characters.
    ''' </summary>
    Function GetDriveSerialNumber() As String
        Dim lngSerialNumber As Long
        Dim obj As Object

        With CreateObject("Scripting.FileSystemObject")
            obj = .GetDrive(.GetDriveName(Environment.GetFolderPath(Environment.SpecialFolder.System)))
            If obj.IsReady Then
                lngSerialNumber = obj.SerialNumber
            Else
                lngSerialNumber = -1
            End If
        End With

        obj = Nothing


        Return Hex(lngSerialNumber)
    End Function
    ''' <summary>
    ''' Decodes the product key from the registry blob. It reads 15 bytes starting at offset 0x34 as
    ''' one large number and divides it repeatedly by 24, most significant byte first. Each
    ''' remainder picks a character from the 24-entry map, and 25 characters plus four dashes are
    ''' produced. A Nothing buffer returns an empty string.
    ''' </summary>
    Private Function BufferToProductId(HexBuf) As String
        Dim return_str As String = ""

        Dim i As Integer
        Dim keyOffset As Integer
        Dim keyEnd As Integer
        Dim currByte As Integer
        Dim keyMap(24) As String
        Dim tempKey(15) As String
        Dim operationKey(30) As String
        Dim Dst, cur As Integer
        Dim ST As String
        Dim Buff As String = ""

        If HexBuf Is Nothing Then Return ""

        For i = LBound(HexBuf) To UBound(HexBuf)
            Buff = Buff & " " & Hex(HexBuf(i))
        Next

        keyMap(0) = "B"
        keyMap(1) = "C"
        keyMap(2) = "D"
        keyMap(3) = "F"
        keyMap(4) = "G"
        keyMap(5) = "H"
        keyMap(6) = "J"
        keyMap(7) = "K"
        keyMap(8) = "M"
        keyMap(9) = "P"
        keyMap(10) = "Q"
        keyMap(11) = "R"
        keyMap(12) = "T"
        keyMap(13) = "V"
        keyMap(14) = "W"
        keyMap(15) = "X"
        keyMap(16) = "Y"
        keyMap(17) = "2"
        keyMap(18) = "3"
        keyMap(19) = "4"
        keyMap(20) = "6"
        keyMap(21) = "7"
        keyMap(22) = "8"
        keyMap(23) = "9"

        ST = ""
        keyOffset = &H34
        keyEnd = &H43
        For i = keyOffset To keyEnd
            tempKey(i - keyOffset) = HexBuf(i)
            ST = ST & " " & Hex(tempKey(i - keyOffset))
        Next

        ' Positions 5, 11, 17 and 23 receive a dash, giving five groups of five characters. The
        ' string is built from the end and reversed before it is returned.
        For i = 29 - 1 To 0 Step -1
            If (i + 1) Mod 6 = 0 Then
                operationKey(i) = "-"
                return_str = return_str & "-"
            Else
                Dst = 0
                For currByte = 15 - 1 To 0 Step -1
                    ' One long-division step: the carried remainder shifted up by a byte is
                    ' combined with the current byte, the quotient is written back into the
                    ' number, and the remainder carries to the next byte.
                    cur = Dst * 256 Or tempKey(currByte)
                    tempKey(currByte) = cur \ 24
                    Dst = cur Mod 24
                Next

                operationKey(i) = keyMap(Dst)
                return_str = return_str & keyMap(Dst)
            End If
        Next

        Return (StrReverse(return_str))
    End Function

    ' Demo methods

    Public Function kBlur() As Double
        ' Returns 1.0 for registered installations and otherwise a factor from 1.0 up to 1.3.
        If Me.isRegistered() Then
            Return 1.0#
        End If

        Randomize()
        kBlur = 1.0# + 0.3 * Rnd()
    End Function
    Public Function kh() As Double
        ' returns the desired lift value
        Return (1.0#)
    End Function
    ' Call a form with licence information
    ' Lic-File name is relative to startpath

    Function UI_ShowLicence(Optional licfile As String = Nothing, Optional resName As String = Nothing, Optional replacements As Object = Nothing) As Boolean
        Dim c_frm As frm_licence

        UI_ShowLicence = False

        Try
            c_frm = New frm_licence
            c_frm.appId = appId
            c_frm.licenceResourceName = resName
            c_frm.licenceFileName = licfile
            ' An array argument goes to the form's replacements list, and anything else, including
            ' Nothing, is set as the single replacement.
            If IsArray(replacements) Then
                c_frm.replacements = replacements
            Else
                c_frm.replacement = replacements
            End If
            Dim ret As DialogResult
            ' Returns True only when the licence dialog closes with OK; an exception while showing
            ' it leaves the result False.
            ret = c_frm.ShowDialog
            If ret = DialogResult.OK Then
                UI_ShowLicence = True
            Else
                UI_ShowLicence = False
            End If
            c_frm = Nothing
        Catch ex As Exception
        End Try
    End Function
    ' This function runs the first time a new application is registered with a demo installation
    Public Function runDemoInitial() As Long
        ' Returns -10 for non-demo installations and 0 when the demo is not in its unused initial
        ' state. After an auto-registration it returns the Boolean result of p_register converted
        ' to Long, which is -1 on success.
        runDemoInitial = 0

        If Not isDemo() Then
            Return -10
        ElseIf isDemoInitial(True) Then
            runDemoInitial = p_register()

            If runDemoInitial <> 0 Then

                MsgBox(String.Format(ml("msg13a", "Die Anwendung mit der Kennung '{0}'\n" & _
                                                    "wurde automatisch als Test-Version registriert und ist nun\n" & _
                                                    "für {1} Tage voll Lauffähig.\n\n") _
                                                    , appId, CStr(DEMO_DAYS())) _
                                        & ml("msgb13b", "Um das Programm ohne Zeitlimit voll zu nützen ist eine " & _
                                                        "manuelle Registrierung mittels Antwortcode notwendig."), _
                                        vbOKOnly + vbInformation, _
                                        ml("msg12", "Testversion Registriert"))
            End If
        End If
    End Function
    ' This function reads the value FingerPrint from a FileSpec XMK-File 
    ' and returns the Fingerprint value given for the applicationID
    ' The applicationID is considered being the value of the wmr properties appId

    Private Function readFromFile(fileSpec As String) As String
        ' Returns the Fingerprint attribute of the Application element whose ID equals the level-0
        ' application ID, or an empty string when the file, the element or the attribute is
        ' missing. A failed permission demand only shows a message and does not stop the read.
        Dim FileRead As New FileIOPermission(FileIOPermissionAccess.Read, fileSpec)

        Try
            FileRead.Demand()
        Catch ex As SecurityException
            MsgBox(ex.Message)

        End Try

        Dim registrationFile As XmlDocument = New XmlDocument()
        registrationFile.XmlResolver = Nothing

        Try
            registrationFile.Load(fileSpec)

            Dim app As XmlElement
            app = registrationFile.SelectSingleNode(String.Concat("/", XML_APPLICATIONS, "/", _
                                                                  XML_APPLICATION, "[@", XML_ID, "='", _
                                                                  applicationID(), "']"))
            Try
                readFromFile = app.GetAttribute(XML_FINGERPRINT)
                Exit Function
            Catch ex1 As Exception
                readFromFile = String.Empty
            End Try
        Catch ex As Exception
            readFromFile = String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Wraps one file path into a list for the general overload.
    ''' </summary>
    Private Function RunAsAdmin(createFile As String) As Boolean
        Dim createFiles As New List(Of String)
        createFiles.Add(createFile)
        Return RunAsAdmin(createFiles)
    End Function
    ''' <summary>
    ''' Runs the UAC helper executable with -createfile and -setRegistryValue arguments. The helper
    ''' path comes from the startPath value of the UAC_Actions key, 32-bit redirected view first,
    ''' with a fallback beside this assembly when the value is empty. With no actions it returns
    ''' True without starting anything.
    ''' </summary>
    Private Function RunAsAdmin(Optional createFiles As List(Of String) = Nothing, Optional setRegistryValues As List(Of String) = Nothing) As Boolean
        Dim myCrateFile As String
        Dim uac_actions_Path As String = String.Empty
        Dim parameter As String = String.Empty
        Dim path64 As String
        Dim path32 As String

        path64 = Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\AlveNo\UAC_Actions").GetValue("startPath")
        path32 = Registry.LocalMachine.OpenSubKey("SOFTWARE\AlveNo\UAC_Actions").GetValue("startPath")
        If path64 Is Nothing Then
            If path32 Is Nothing Then
                Throw New Exception("Unable to open UAC_Action")
            Else
                uac_actions_Path = path32
            End If
        Else
            uac_actions_Path = path64
        End If

        If uac_actions_Path = "" Then
            uac_actions_Path = Path.Combine(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase), "UAC_Actions.exe")
        End If

        If Not IsNothing(createFiles) Then
            For Each myCrateFile In createFiles
                If parameter <> "" Then
                    parameter = parameter & " "
                End If
                ' Quotes are stripped from each path so it can be wrapped in quotes; one file
                ' "C:\x.xml" becomes -createfile "C:\x.xml".
                parameter = parameter & String.Format("-createfile ""{0}""", Replace(myCrateFile, """", ""))
            Next
        End If

        If Not IsNothing(setRegistryValues) Then
            For Each registryValue In setRegistryValues
                If parameter <> "" Then
                    parameter = parameter & " "
                End If
                parameter = parameter & String.Format("-setRegistryValue ""{0}""", Replace(registryValue, """", ""))
            Next
        End If

        If parameter <> String.Empty Then
            If File.Exists(uac_actions_Path) Then
                Windows.Forms.Cursor.Current = Cursors.AppStarting

                Dim exe As New ProcessStartInfo
                Dim p As Process
                exe.FileName = uac_actions_Path
                exe.Arguments = parameter
                exe.WindowStyle = ProcessWindowStyle.Hidden


                p = Process.Start(exe)
                ' Waits up to five seconds for the helper; an exit code of 0 means success.
                p.WaitForExit(5000)
                If p.ExitCode = 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Throw New Exception("Unable to run UAC_Action as Administrator")
            End If
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Sets one value in an XML store file. The file and its folder are created if missing, with
    ''' the elevated helper as the fallback. An unreadable file is replaced by a new document with
    ''' an empty root element. The Application element for the level is found or appended under the
    ''' root, the subsection element is located or created, and the value element's text is set
    ''' before the document is saved.
    ''' </summary>
    Private Function writeToXLMFile(fileSpec As String, Optional levelOffset As Integer = 0, Optional subSection As String = "", Optional valueName As String = "", Optional value As Object = Nothing) As Boolean
        Dim registrationFile As XmlDocument
        Dim registrationAttributes As XmlElement
        Dim registrationApplications As XmlElement
        Dim app As XmlElement
        Dim appXPath As String
        Dim newAttr As XmlAttribute

        writeToXLMFile = False

        If Not File.Exists(fileSpec) Then
            Try
                Directory.CreateDirectory(Directory.GetParent(fileSpec).ToString())

                Using objWriter As New System.IO.StreamWriter(fileSpec)
                    objWriter.Write("")
                    objWriter.Close()
                End Using
            Catch ex As Exception
                RunAsAdmin(fileSpec)
            End Try
        Else
            Dim FileWrite As New FileIOPermission(FileIOPermissionAccess.Write, fileSpec)

            Try
                FileWrite.Demand()
            Catch ex As SecurityException
                RunAsAdmin(fileSpec)
            End Try
        End If

        registrationFile = New XmlDocument()
        registrationFile.XmlResolver = Nothing

        ' An empty or damaged file fails to load. It is rewritten as a UTF-16 document with an
        ' empty root element and loaded again, which makes a freshly created empty file usable.
        Try
            registrationFile.Load(fileSpec)
        Catch
            ' file present, but unreadable
            ' let us attempt to create new document
            Dim unicoder As New System.Text.UnicodeEncoding()
            Try
                Dim writer As New System.Xml.XmlTextWriter(fileSpec, unicoder)

                writer.Formatting = Formatting.Indented
                writer.Indentation = 4

                Call writer.WriteStartDocument
                Call writer.WriteStartElement(XML_ALVENO)

                Call writer.WriteEndElement
                Call writer.Close

                registrationFile.Load(fileSpec)
            Catch

            End Try
        End Try

        ' check arguments
        appXPath = xmlGetXPath(levelOffset, "", "")
        ' The Application element is searched anywhere in the document by its ID. A missing one is
        ' appended directly under the document root.
        registrationApplications = registrationFile.SelectSingleNode(appXPath)
        If registrationApplications Is Nothing Then
            registrationAttributes = registrationFile.DocumentElement
            registrationApplications = registrationFile.CreateElement(XML_APPLICATION)
            newAttr = registrationFile.CreateAttribute(XML_ID)
            newAttr.Value = applicationID(levelOffset)
            registrationApplications.Attributes.Append(newAttr)
            registrationAttributes.AppendChild(registrationApplications)
            app = registrationApplications
        Else
            app = registrationApplications
        End If


        If subSection <> "" Then
            Dim start As Integer
            Dim pos As Integer
            Dim startCopy As Integer
            Dim regSection As String
            Dim regSect As XmlElement


            ' For a single-segment subsection such as "Config": no slash is found, so pos = 7; the
            ' element Config is found or created under the application, and the next search from
            ' position 7 returns 0 and ends the loop.
            start = 1

            pos = InStr(start, subSection, xmlSeparatorChar)

            startCopy = 1

            If pos = 0 Then
                pos = Len(subSection) + 1
                startCopy = 1
            End If

            Do
                regSection = Left(subSection, pos - 1)
                If regSection <> "" Then

                    regSect = registrationFile.SelectSingleNode(String.Concat(appXPath, xmlSeparatorChar, regSection))
                    If (regSect Is Nothing) Then
                        regSect = registrationFile.CreateElement(Mid(subSection, startCopy, pos - startCopy))
                        app = app.AppendChild(regSect)
                    Else
                        app = regSect
                    End If

                End If
                startCopy = pos
                pos = InStr(pos, subSection, xmlSeparatorChar)
            Loop While pos > 0
        End If

        ' adding values
        Dim vvalue As XmlElement


        ' GetElementsByTagName searches all descendants, so the first element with that name
        ' anywhere below the current element is reused before a new one is created.
        If app.GetElementsByTagName(valueName).Count = 0 Then
            vvalue = registrationFile.CreateElement(valueName)
            app = app.AppendChild(vvalue)
        Else
            vvalue = app.GetElementsByTagName(valueName).Item(0)
        End If

        Try
            ' Strings are written as they are; other values go through XmlConvert, which gives
            ' culture-independent text, for example "true" for a Boolean.
            If TypeName(value) = "String" Then
                vvalue.InnerText = value
            Else
                vvalue.InnerText = System.Xml.XmlConvert.ToString(value)
            End If
        Catch
            writeToXLMFile = False
        End Try
        registrationFile.Save(fileSpec)
        Return True
    End Function


    ''' <summary>
    ''' Opens one element per non-empty slash segment and returns how many it opened, so
    ''' xmlWritePathClose can close the same number; "a//b/" opens two.
    ''' </summary>
    Private Function xmlWritePathOpen(ByRef xmlTW As XmlTextWriter, path As String) As Integer
        Dim Section As String

        xmlWritePathOpen = 0

        For Each Section In Split(path, "/")
            If Section <> "" Then
                xmlTW.WriteStartElement(Section)
                xmlWritePathOpen += 1
            End If
        Next
    End Function

    Private Function xmlWritePathClose(ByRef xmlTW As XmlTextWriter, levels As Integer)
        Dim i As Integer

        For i = 1 To levels
            xmlTW.WriteEndElement()
        Next

    End Function

    ''' <summary>
    ''' Performs a GET and returns the whole response body, or an empty string on any error.
    ''' </summary>
    Function requestURL(url As String, ParamArray args() As String) As String
        Dim WebClient As WebRequest = WebRequest.Create(url)

        Try
            Using response As WebResponse = WebClient.GetResponse

                Using dataStream As StreamReader = New StreamReader(response.GetResponseStream)

                    Return dataStream.ReadToEnd

                End Using
            End Using
        Catch
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Shows the splash screen for unregistered installations and opens the modal registration form
    ''' when it returns OK. It returns True in both cases and False only when an exception occurs.
    ''' </summary>
    Public Function UI_ShowRegWarnIfRequired() As Boolean
        Dim retValue As DialogResult

        Try
            If isRegistered() Then Return True

            Dim SplashScreen As New SplashScreen
            retValue = SplashScreen.ShowDialog()

            If retValue = Windows.Forms.DialogResult.OK Then
                userInterface(True)
            End If


            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    Function getURL() As String
        Dim returnValue As String
        Dim webContactDirectory As String = Contact_URL
        Dim fingerPrintCode As String = getFingerprintCode()

        Dim myUsername As String
        Try
            myUsername = username()
        Catch
            myUsername = ""
        End Try

        returnValue = Replace(webContactDirectory, "{c}", fingerPrintCode, 1, -1)
        returnValue = Replace(returnValue, "{u}", myUsername, 1, -1)

        If Not (returnValue.ToLower.StartsWith("https://") Or returnValue.ToLower.StartsWith("http://")) Then
            returnValue = "http://" & returnValue
        End If

        Return returnValue
    End Function

    Sub openURL()
        Dim webregistrationURL As String

        webregistrationURL = getURL()

        System.Diagnostics.Process.Start(webregistrationURL)
    End Sub

    ''' <summary>
    ''' Builds the registration request mail. The greeting depends on the last three letters of the
    ''' application ID, with three specific suffixes getting their own greeting and anything else
    ''' the general one. The request code sits between ·[ and ]· markers and is followed by the
    ''' optional text, a signature with the user name, and a footer with ID, status, OS and assembly
    ''' versions.
    ''' </summary>
    Sub sendRequestMail(Optional additionalText As String = "")
        Dim appName As String = "user"
        Dim assyVersion As String = String.Empty
        Dim wmrVersion As String = String.Empty
        Dim osVersion As String = String.Empty
        Dim codeNumber As String = getFingerprintCode()

        Dim theMail As String
        Dim theSubject As String
        Dim body As String


        theMail = Contact_Mail()
        theSubject = MAIL_SUBJECT

        Try
            appName = username()
        Catch

        End Try

        Try
            osVersion = Environment.OSVersion.ToString()
        Catch

        End Try

        Try
            Dim myAssyVersion As System.Reflection.AssemblyName
            ' Entry assembly name and major version only; GetEntryAssembly returns Nothing when
            ' the host is unmanaged, and the resulting exception just leaves the line out.
            myAssyVersion = Reflection.Assembly.GetEntryAssembly.GetName()
            assyVersion = myAssyVersion.Name & ": "
            assyVersion = assyVersion & myAssyVersion.Version.Major
        Catch

        End Try

        Try
            Dim myWmrVersion As System.Reflection.AssemblyName
            myWmrVersion = Reflection.Assembly.GetExecutingAssembly().GetName()
            wmrVersion = myWmrVersion.Name & ": "
            wmrVersion = wmrVersion & myWmrVersion.Version.ToString
        Catch

        End Try

        If UCase$(Right$(appId, 3)) = "CLT" Then
            body = "Sehr geehrtes CLT-Team !" & ControlChars.CrLf & ControlChars.CrLf & _
                                                            "Wir bitten um Übermittlung des Antwortcodes zu unten stehender Lizenznummer." & _
                                                            New String(ControlChars.CrLf, 2) & _
                                                            "· · · · · · · · · ·  Bitte nicht Ändern  / Please do not change · · · · · · · · · ·" & ControlChars.CrLf & _
                                    vbCrLf & " Lizenznummer (Systemabhängig) :  ·[" & codeNumber & "]· " & vbCrLf & _
                                    vbCrLf
        ElseIf UCase$(Right$(appId, 3)) = "KLH" Then
            body = "Sehr geehrtes KLH-Team !" & ControlChars.CrLf & ControlChars.CrLf & _
                                                            "Wir bitten um Übermittlung des Antwortcodes zu unten stehender Lizenznummer." & _
                                                            New String(ControlChars.CrLf, 2) & _
                                                            "· · · · · · · · · ·  Bitte nicht Ändern  / Please do not change · · · · · · · · · ·" & ControlChars.CrLf & _
                                    vbCrLf & " Lizenznummer (Systemabhängig) :  ·[" & codeNumber & "]· " & vbCrLf & _
                                    vbCrLf
        ElseIf UCase$(Right$(appId, 3)) = "KSE" Then
            body = "Sehr geehrtes Welvanex-Team !" & ControlChars.CrLf & ControlChars.CrLf & _
                                                            "Wir bitten um Übermittlung des Antwortcodes zu unten stehender Lizenznummer." & _
                                                            New String(ControlChars.CrLf, 2) & _
                                                            "· · · · · · · · · ·  Bitte nicht Ändern  / Please do not change · · · · · · · · · ·" & ControlChars.CrLf & _
                                    vbCrLf & " Lizenznummer (Systemabhängig) :  ·[" & codeNumber & "]· " & vbCrLf & _
                                    vbCrLf
        Else
            body = "An AlveNo Holzbau-Software!" & ControlChars.CrLf & ControlChars.CrLf _
                                    & "Wir bitten um Übermittlung des Antwortcodes zu unten stehender Lizenznummer." & ControlChars.CrLf & ControlChars.CrLf & ControlChars.CrLf _
                                    & " Lizenznummer (Systemabhängig) :  ·[" & codeNumber & "]· " & vbCrLf & _
                                    vbCrLf
        End If

        If additionalText <> "" Then
            body = body & vbCrLf & additionalText & vbCrLf
        End If


        body = body & vbCrLf & vbCrLf & vbCrLf _
                    & "Mit freundlichen Grüßen" & vbCrLf & vbCrLf _
                    & "     " & appName & vbCrLf & vbCrLf & vbCrLf & vbCrLf _
            & "____________________" & vbCrLf _
            & " Anwendung: " & Me.applicationID() & vbCrLf _
            & " Status: " & Me.registrationStatus() & vbCrLf _
            & IIf(osVersion = "", "", " Betriebssystem: " & osVersion & vbCrLf) _
            & IIf(assyVersion = "", "", " " & assyVersion & vbCrLf) _
            & IIf(wmrVersion = "", "", " " & wmrVersion & vbCrLf)

        Dim x = OpenEmail(theMail, theSubject, body)

    End Sub

    ''' <summary>
    ''' Opens a mailto URL with subject and body. Line breaks become %0A, and other characters are
    ''' passed unescaped. If no mail client starts, the user may copy the mail to the clipboard,
    ''' with %0A turned back into line breaks, and the function returns False.
    ''' </summary>
    Private Function OpenEmail(EmailAddress As String, Optional Subject As String = "", Optional Body As String = "") As Boolean

        Dim sUrl As String
        Dim Response As MsgBoxResult

        OpenEmail = True

        sUrl = EmailAddress

        If LCase(Left$(sUrl, 7)) <> "mailto:" Then sUrl = "mailto:" & sUrl

        If Subject <> "" Then
            sUrl = sUrl & "?subject=" & Subject
        End If

        If Body <> "" Then
            sUrl = sUrl & IIf(Subject = "", "?", "&")
            Body = Replace(Body, ControlChars.CrLf, "%0A")
            sUrl = sUrl & "body=" & Body
        End If

        Try
            Process.Start(sUrl)
        Catch
            Response = MsgBox("Der Versuch, ihren E-Mail-Client zu öffnen schlug fehl." & ControlChars.CrLf _
                            & "Bitte senden Sie manuell ein E-Mail an '" & EmailAddress & "'" & ControlChars.CrLf _
                            & ControlChars.CrLf _
                            & "Mit OK wird der Inhalt der E-Mail in die Zwischenablage kopiert", _
                            vbOKCancel + vbInformation, _
                            "Ihr E-Mail-Client konnte nicht gestartet werden")
            If Response = vbOK Then
                Try
                    Clipboard.SetText("E-Mail:" & EmailAddress _
                                    & ControlChars.CrLf _
                                    & "Subject:" & Subject _
                                    & ControlChars.CrLf _
                                    & ControlChars.CrLf _
                                    & Replace(Body, "%0A", ControlChars.CrLf))
                Catch
                    MsgBox("Fehler beim einfügen in die Zwischenablage", vbCritical, "Fehler bei Zwischenablage")
                End Try
            End If

            OpenEmail = False
        End Try

    End Function


    ''' <summary>
    ''' Stores a demo date as c_StringDate text run through stringEncode. Unknown date types fall
    ''' back to the registration date.
    ''' </summary>
    Private Function demoSetDate(d As Date, Optional dType As demoDateType = demoDateType.RegistrationDate) As Object
        Dim sString As String
        Dim sRegistry As String

        Select Case dType
            Case demoDateType.RegistrationDate
                sRegistry = DEMO_REGISTRATION_DATE
            Case demoDateType.LastAccessedDate
                sRegistry = DEMO_LASTACCESS
            Case Else
                sRegistry = DEMO_REGISTRATION_DATE
        End Select

        sString = c_StringDate.dateToString(d)

        sString = c_StringDate.stringEncode(sString)
        setValue("", sRegistry, sString)

    End Function

    ''' <summary>
    ''' Reads and decodes a demo date. A missing or unreadable value returns the default Date, which
    ''' lies so far back that demoDateValid treats the demo as expired.
    ''' </summary>
    Private Function demoGetDate(Optional dType As demoDateType = demoDateType.RegistrationDate, Optional levelOffset As Integer = 0) As Date
        Dim sString As String
        Dim sRegistry As String

        Select Case dType
            Case demoDateType.RegistrationDate
                sRegistry = DEMO_REGISTRATION_DATE
            Case demoDateType.LastAccessedDate
                sRegistry = DEMO_LASTACCESS
            Case Else
                sRegistry = DEMO_REGISTRATION_DATE
        End Select

        Try
            demoGetDate = c_StringDate.StringToDate(c_StringDate.stringDecode(getValue(levelOffset, "", sRegistry)))
        Catch ex As Exception

        End Try
    End Function


    ''' <summary>
    ''' Validates the demo period. A clock set back before the last access costs one used day. The
    ''' first access on a new day within the period costs one day and moves the last access date
    ''' forward. The result is False once days used, days since registration or the span to the last
    ''' access exceed DEMO_DAYS; with 14 days, registration on day 0 and today being day 15 gives 15
    ''' &gt; 14 and False.
    ''' </summary>
    Function demoDateValid(Optional levelOffset As Integer = 0) As Boolean
        Dim idVal As Boolean = False

        Dim demoLastDate As Date
        Dim demoFirstDate As Date
        Dim demoCurDate As Date

        demoDateValid = True

        demoLastDate = demoGetDate(demoDateType.LastAccessedDate, levelOffset)
        demoFirstDate = demoGetDate(demoDateType.RegistrationDate, levelOffset)
        demoCurDate = Now()
        If DateDiff(DateInterval.Second, demoLastDate, demoCurDate) < 0 Then
            demoDateValid = demoDateValid And demoIncDaysUsed(1)
        End If

        If DateDiff(DateInterval.Day, demoLastDate, demoCurDate) > 0 Then
            If DateDiff(DateInterval.Day, demoLastDate, DateAdd(DateInterval.Day, DEMO_DAYS(), demoFirstDate)) > 0 Then
                demoDateValid = demoDateValid And demoIncDaysUsed(1)
                demoSetDate(demoCurDate, demoDateType.LastAccessedDate)
            End If
        End If

        If DateDiff(DateInterval.Day, demoFirstDate, demoCurDate) > DEMO_DAYS Then
            demoDateValid = demoDateValid And idVal
        End If

        If DateDiff(DateInterval.Day, demoFirstDate, demoLastDate) > DEMO_DAYS Then
            demoDateValid = demoDateValid And idVal
        End If

    End Function

    Sub demoDebugInformation()
        Dim regDate, lastDate As Date
        Dim uses As Integer
        Dim daysused As Integer
        Dim sUse As String
        Dim u As Integer
        Try
            regDate = demoGetDate(demoDateType.RegistrationDate)
            lastDate = demoGetDate(demoDateType.LastAccessedDate)

        Catch ex As Exception
        End Try
        Try

            ' Shows the decoded demo dates and counters; values that do not decode to numbers are
            ' shown as 0.
            sUse = getValue(0, "", DEMO_REGUSES)
            sUse = c_StringDate.stringDecode(sUse)
            If IsNumeric(sUse) Then
                u = sUse
            Else
                u = 0
            End If
        Catch
            u = 0
        End Try

        uses = u

        Try
            sUse = getValue(0, "", DEMO_DAYSUSED)
            sUse = c_StringDate.stringDecode(sUse)
            If IsNumeric(sUse) Then
                u = sUse
            Else
                u = 0
            End If
        Catch
            u = 0
        End Try

        daysused = u

        MsgBox(String.Format("Registration Date: {0}" & vbCrLf & _
                             "Last Access: {1}" & vbCrLf & _
                             "Uses: {2}" & vbCrLf & _
                             "days used: {3}", regDate.ToString, _
                                               lastDate.ToString, _
                                               uses.ToString, _
                                               daysused.ToString))

    End Sub


    ' Increases the Demo Counter by 1
    ' Returns TRUE if limit not reached
    Function demoIncCounter(Optional levelOffset As Integer = 0) As Boolean
        Dim uses As String
        Dim use As Integer

        Try

            uses = getValue(levelOffset, "", DEMO_REGUSES)
            uses = c_StringDate.stringDecode(uses)
            If IsNumeric(uses) Then
                use = uses
            Else
                use = 0
            End If
        Catch
            use = 0
        End Try

        Try
            ' The count is written before the limit test, so refused uses still raise it. The
            ' Catch path returns False if encoding or writing throws.
            use = use + 1
            uses = use
            uses = c_StringDate.stringEncode(uses)
            setValue("", DEMO_REGUSES, uses)
            p_DemoAccessCount = use

            demoIncCounter = (use <= DEMO_USES)
        Catch
            demoIncCounter = False
        End Try

    End Function

    ' Increases the Demo DaysUsed Counter by 1
    ' Returns TRUE if limit not reached
    Function demoIncDaysUsed(Optional days As Integer = 1) As Boolean
        ' Adds days to the decoded days-used count, stores it encoded at level 0, and returns
        ' whether the new count is still at most DEMO_DAYS.
        Dim uses As String
        Dim use As Integer

        Try

            uses = getValue(0, "", DEMO_DAYSUSED)
            uses = c_StringDate.stringDecode(uses)
            If IsNumeric(uses) Then
                use = uses
            Else
                use = 0
            End If
        Catch
            use = 0
        End Try

        Try
            use = use + (days)
            uses = use
            uses = c_StringDate.stringEncode(uses)
            setValue("", DEMO_DAYSUSED, uses)

            demoIncDaysUsed = (use <= DEMO_DAYS)
        Catch
            demoIncDaysUsed = False
        End Try

    End Function


    Public Function wmd_kh(ByVal h As Double, ByVal matString As String) As Double
        ' returns the desired lift value
        wmd_kh = 1.0
        ' Height factor. For "GL" materials below 60 it is (60/h)^0.1, capped at 1.1, so h = 30
        ' gives about 1.072. For materials starting with "C" below 15 it is (15/h)^0.2, capped at
        ' 1.3, so h = 5 gives about 1.246. Other materials and heights keep 1.0.
        If UCase(Left$(matString, 2)) = "GL" Then
            If h < 60 Then
                wmd_kh = (60 / h) ^ 0.1 : If wmd_kh > 1.1 Then wmd_kh = 1.1
            End If
        ElseIf UCase(Left(matString, 1)) = "C" Then
            If h < 15 Then
                wmd_kh = (15 / h) ^ 0.2
                If wmd_kh > 1.3 Then wmd_kh = 1.3
            End If
        End If
        ' The result is scaled by blur, so unregistered installations get a randomly scaled
        ' factor.
        wmd_kh = wmd_kh * Me.blur
    End Function

    Public Function snow_z(ByVal sZone As String) As Single
        ' return Snowload by zone-string
        Dim zones() As String
        Dim zn
        Dim weigth As Single

        ' Each slash-separated zone adds its weight: "1" gives 1.0, "2" gives 2.0, "2*" gives 1.6,
        ' "3" gives 3.0, "4" gives 4.5, and anything else gives 2.0. Several zones are averaged,
        ' so "2/3" gives (2.0 + 3.0) / 2 = 2.5, and an empty string counts as one unknown zone,
        ' giving 2.0.
        zones = Split(sZone, "/")
        For Each zn In zones
            Select Case Trim(zn)
                Case "1" : weigth = 1.0
                Case "2" : weigth = 2.0
                Case "2*" : weigth = 1.6
                Case "3" : weigth = 3.0
                Case "4" : weigth = 4.5
                Case Else : weigth = 2.0
            End Select
            snow_z = snow_z + weigth
        Next
        If UBound(zones) > 0 Then
            snow_z = snow_z / (UBound(zones) + 1)
        End If

        ' Unregistered installations get 0 instead of the load.
        snow_z = CSng(IIfReg(snow_z, 0))

    End Function

    ''' <summary>
    ''' t_1 and t_2 are scaled by 10 before use, and the result is multiplied by blur, so it varies
    ''' randomly when not registered.
    ''' </summary>
    Public Function wmd_VSSti_HHE_c(ByVal t_1 As Double, ByVal t_2 As Double, ByVal d As Double, ByVal fh1k As Double, ByVal bt As Double) As Double
        ' Calculates Schubtragfähigkeit einer geschraubten HHE unter 45-Grad
        wmd_VSSti_HHE_c = fh1k * (t_1 * 10) * d / (1 + bt) * (Sqr(bt + 2 * bt ^ 2 * (1 + t_2 * 10 / (t_1 * 10) + (t_2 * 10 / (t_1 * 10)) ^ 2) + bt ^ 3 * (t_2 * 10 / (t_1 * 10)) ^ 2) - bt * (1 + t_2 * 10 / (t_1 * 10)))
        wmd_VSSti_HHE_c = wmd_VSSti_HHE_c * Me.blur
    End Function

    ''' <summary>
    ''' Same scaling of t_1 by 10, with an extra factor of 1.05 on the whole expression and the
    ''' result multiplied by blur.
    ''' </summary>
    Public Function wmd_VSSti_HHZ_j(ByVal t_1 As Double, ByVal t_2 As Double, ByVal d As Double, ByVal fh1k As Double, ByVal bt As Double, ByVal My As Double) As Double
        ' Calculates Schubtragfähigkeit einer genagelten HHZ unter 45° für eine Verbindung Stahl-Holz
        wmd_VSSti_HHZ_j = 1.05 * (fh1k * (t_1 * 10) * d / (2 + bt) * (Sqr(2 * bt * (1 + bt) + 4 * bt * (2 + bt) * My / (fh1k * d * (t_1 * 10) ^ 2)) - bt))
        wmd_VSSti_HHZ_j = wmd_VSSti_HHZ_j * Me.blur
    End Function

    ''' <summary>
    ''' Uses the same expression as wmd_VSSti_HSE_j; both scale t_1 by 10 and multiply by blur.
    ''' </summary>
    Public Function wmd_VSSti_HSE_c(ByVal t_1 As Double, ByVal d As Double, ByVal fh1k As Double, ByVal My As Double) As Double
        ' Calculates Schubtragfähigkeit einer geschraubten HSE unter 90°
        wmd_VSSti_HSE_c = fh1k * (t_1 * 10) * d * (Sqr(2 + 4 * My / (fh1k * d * (t_1 * 10) ^ 2)) - 1)
        wmd_VSSti_HSE_c = wmd_VSSti_HSE_c * Me.blur
    End Function
    Public Function wmd_VSSti_HSE_j(ByVal t_1 As Double, ByVal d As Double, ByVal fh1k As Double, ByVal My As Double) As Double
        ' Calculates Schubtragfähigkeit einer genagelten HSE unter 90° für eine Verbindung Stahl-Holz
        wmd_VSSti_HSE_j = fh1k * (t_1 * 10) * d * (Sqr(2 + 4 * My / (fh1k * d * (t_1 * 10) ^ 2)) - 1)
        wmd_VSSti_HSE_j = wmd_VSSti_HSE_j * Me.blur
    End Function

    Public Function pi() As Single
        ' Computes pi as four times the arctangent of 1.
        Return Math.Atan(1.0) * 4
    End Function

    Public Function testcrypt(ByVal value As String) As String
        ' Passes the value through wm_crypt, the same routine regAttempts uses for the stored
        ' attempt count.
        Return wm_crypt(value)
    End Function

    ''' <summary>
    ''' Flag values combined with Or in getHash: numbers adds the ten digits and characters adds 25
    ''' letters.
    ''' </summary>
    Private Enum CharLists As Integer
        numbers = 2
        characters = 4
    End Enum

    ''' <summary>
    ''' Filled by getValue, setValue and pisRegisteredInterval_10; it keeps the last values until
    ''' overwritten, even after later failures.
    ''' </summary>
    Public Structure WM_READWRITERESULT
        Public success As Boolean
        Public levelOffset As Integer
        Public accessType As WM_REGACCESSTYPE
        Public fileName As String
        Public version As String
    End Structure

    Public Enum WM_REGACCESSTYPE As Integer
        Registry = 0
        XMLFile = 1
        INIFile = 2
    End Enum

    ''' <summary>
    ''' Selects which demo date value name demoSetDate and demoGetDate use.
    ''' </summary>
    Private Enum demoDateType As Integer
        RegistrationDate = 0
        LastAccessedDate = 1
    End Enum

    ' Failures of isReturncodeValid, which returns 1 for a valid code.
    Private Enum WM_ACTIVATE_RESULT As Integer
        WRONG_LENGTH = 2
        FINGERPRINT_NOT_NUMERIC = 3
        RETURNCODE_NOT_NUMERIC = 4
        WRONG_CODE = 5
    End Enum

End Class
