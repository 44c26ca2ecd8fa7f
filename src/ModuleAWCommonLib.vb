Option Explicit On

Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' Gathers shared helpers for a Windows Forms program: INI profile access through kernel32, dated
''' folder creation, date and time string reshaping, file-type registry associations, DNS and
''' network-interface lookups, FTP transfers, folder sharing and access rules, kana-to-romaji
''' conversion, combo-box history ordering and form animation effects. Most methods stand alone, but
''' some share module-level state. The FTP methods read the pstrAWHFT fields that InitFtp fills, so
''' InitFtp has to run before them. THENKAN reads the h1/h2 table and nmax that Hiragana2Romaji
''' rebuilds on each call. ReadProfile and WriteProfile default to an INI file named after the
''' assembly beside the executable, and ProfileAdd keeps a COUNT, numbered-item and DEFAULT list on
''' top of them, while FolderNameAddYenmark supplies the trailing backslashes that path
''' concatenation relies on.
''' </summary>
Module ModuleAWCommonLib
    ''' <summary>
    ''' Each string field holds the address of a pinned .NET string stored as a 32-bit Integer, not
    ''' the text itself. The field order must stay the layout NetShareAdd reads for level 2.
    ''' </summary>
    Public Structure SHARE_INFO_2
        Public shi2_netname As Integer
        ''' <summary>
        ''' Takes one of the STYPE_ constants below; MakeShareFolder stores STYPE_DISKTREE here to
        ''' share a disk folder.
        ''' </summary>
        Public shi2_type As Integer
        Public shi2_remark As Integer
        Public shi2_permissions As Integer
        Public shi2_max_uses As Integer
        Public shi2_current_uses As Integer
        Public shi2_path As Integer
        Public shi2_passwd As Integer
    End Structure

    ''' <summary>
    ''' Members start at 1, so an uninitialized FileSystemType (0) is none of them.
    ''' </summary>
    Public Enum FileSystemType As Integer
        None = 1
        File = 2
        Directory = 3
    End Enum

    ''' <summary>
    ''' Holds 501 rows of three strings (indices 0 to 500 and 0 to 2), all Nothing until something
    ''' fills them.
    ''' </summary>
    Public pAWExtName(500, 2) As String

    ' Const Reference
    Public Const AWExt As String = "Ext"
    Public Const AWSeparater As String = "|"
    ''' <summary>
    ''' ReadProfile compares both its default argument and the text it read against this value
    ''' before choosing between the raw value and its descriptive message.
    ''' </summary>
    Public Const READPROFILE_MSGNOTHING = "???"
    Public Const AWMain As String = "MAIN"
    ''' <summary>
    ''' Key that holds the item count in a ProfileAdd section; the items themselves sit under the
    ''' keys "1" up to this count.
    ''' </summary>
    Public Const AWCount As String = "COUNT"
    ''' <summary>
    ''' Key that ProfileAddItem fills with the first item it adds while the key is still empty.
    ''' </summary>
    Public Const AWDefault As String = "DEFAULT"

    Public pstrAWHFTFTPBaseSite As String
    Public pstrAWHFTFTPBaseFolder As String
    ''' <summary>
    ''' Prefixed to local file names that contain no ":", again without adding a backslash, so the
    ''' configured value needs a trailing one.
    ''' </summary>
    Public pstrAWHFTLocalBaseFolder As String
    ''' <summary>
    ''' The user id and the password below supply the NetworkCredential attached to every FTP
    ''' request in this module.
    ''' </summary>
    Public pstrAWHFTUserid As String
    Public pstrAWHFTPasswd As String

    ' FTP settings from appSettings in the program's .config, one key per field
    Public Sub InitFtp()
        ' Must run before any FTP method. Until then these fields are Nothing, and because VB
        ' concatenation treats Nothing as "", a relative FTP path would be built from the path
        ' alone.
        pstrAWHFTFTPBaseSite = System.Configuration.ConfigurationManager.AppSettings("pstrAWHFTFTPBaseSite")
        pstrAWHFTFTPBaseFolder = System.Configuration.ConfigurationManager.AppSettings("pstrAWHFTFTPBaseFolder")
        pstrAWHFTLocalBaseFolder = System.Configuration.ConfigurationManager.AppSettings("pstrAWHFTLocalBaseFolder")
        pstrAWHFTUserid = System.Configuration.ConfigurationManager.AppSettings("pstrAWHFTUserid")
        pstrAWHFTPasswd = System.Configuration.ConfigurationManager.AppSettings("pstrAWHFTPasswd")
    End Sub

#Region "WINAPI"
    ''' <summary>
    ''' The A aliases make these calls pass strings through the system ANSI code page, so INI text
    ''' is read and written in that encoding.
    ''' </summary>
    Public Declare Function GetPrivateProfileInt Lib "kernel32" Alias "GetPrivateProfileIntA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal nDefault As Integer, ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' ReadProfile passes a pre-filled buffer of 256 NUL characters as lpReturnedString with nSize
    ''' equal to its length, and relies on the call writing the value into that buffer.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal inifilename As String) As Integer

    ''' <summary>
    ''' Returns nonzero on success; WriteProfile stores the result but does not act on it.
    ''' </summary>
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    'フォルダ共有
    Public Const STYPE_DISKTREE As Long = &H0      '　ディスク ドライブ
    Public Const STYPE_PRINTQ As Long = &H1        '　印刷キュー
    Public Const STYPE_DEVICE As Long = &H2        '　通信デバイス 
    Public Const STYPE_IPC As Long = &H3           '　プロセス間通信 
    ''' <summary>
    ''' MakeShareFolder treats only this return value from NetShareAdd as success.
    ''' </summary>
    Public Const NERR_Success As Short = 0

    ''' <summary>
    ''' buf is passed ByRef so the API gets a pointer to the structure in the SHARE_INFO_2 layout;
    ''' parm_err receives an extra error value from the API, but MakeShareFolder reads only the
    ''' return code.
    ''' </summary>
    Public Declare Function NetShareAdd Lib "netapi32.dll" (ByVal servername As String, ByVal level As Integer, ByRef buf As SHARE_INFO_2, ByRef parm_err As Integer) As Integer

    ''' <summary>
    ''' Number of h1/h2 pairs THENKAN scans. It stays 0, so THENKAN does no table replacements until
    ''' Hiragana2Romaji sets it.
    ''' </summary>
    Public nmax As Integer

    ''' <summary>
    ''' h1(i) is a pattern that THENKAN replaces with h2(i). Index 0 is not used.
    ''' </summary>
    Public h1(120) As String
    ''' <summary>
    ''' Replacement text for the pattern at the same index in h1.
    ''' </summary>
    Public h2(120) As String

    'Admin
    Public Declare Function IsUserAnAdmin Lib "shell32.dll" () As Boolean
#End Region

    ''' <summary>
    ''' Gives the folder of the running assembly's file without a trailing backslash, so pass it
    ''' through FolderNameAddYenmark before appending file names.
    ''' </summary>
    Public Function GetAppPath() As String
        GetAppPath = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)

    End Function

    ''' <summary>
    ''' Gives "C:\" for a local drive. For a UNC location it gives the whole executable folder with
    ''' a trailing backslash, not only the share.
    ''' </summary>
    Public Function GetAppDrive() As String
        Dim strDrive As String
        strDrive = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location).Substring(0, 2)

        If strDrive = "\\" Then
            strDrive = FolderNameAddYenmark(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location))
        Else
            strDrive = FolderNameAddYenmark(strDrive)
        End If

        Return strDrive
    End Function

    Public Function GetSystemDrive() As String
        ' SystemDrive usually holds a bare drive such as "C:", which FolderNameAddYenmark turns
        ' into "C:\".
        GetSystemDrive = FolderNameAddYenmark(Environment.GetEnvironmentVariable("SystemDrive"))
    End Function

    ''' <summary>
    ''' Adds "\" only when the last character is not already one. For example, "C:" becomes "C:\"
    ''' and "C:\a\" is unchanged.
    ''' </summary>
    Public Function FolderNameAddYenmark(ByVal strFolderName As String) As String
        ' For "" both sides are -1 (LastIndexOf finds nothing and Length - 1 is -1), so an empty
        ' string comes back unchanged rather than as "\".
        If strFolderName.LastIndexOf("\") <> strFolderName.Length - 1 Then
            strFolderName = strFolderName & "\"
        End If

        Return strFolderName
    End Function

    Public Function GetDeskTopFolder() As String
        Return FolderNameAddYenmark(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory))
    End Function

    ' /yyyy/yyyyMMdd  yyyyMMdd
    Public Function MakeFolderYearDate(ByVal strFolder As String) As String
        Dim strYear, strDate, strFname As String
        ' Every part of the path comes from this one captured DateTime, so the year folder and the
        ' date folder cannot disagree when the call straddles midnight on the last day of a year.
        Dim dt As DateTime = DateTime.Now

        strYear = dt.ToString("yyyy")
        strDate = dt.ToString("yyyyMMdd")
        strFname = FolderNameAddYenmark(strFolder) & strYear & "\" & strDate

        ' CreateDirectory also creates every missing parent and does nothing when the folder
        ' already exists, so repeated calls on the same day return the same path.
        Directory.CreateDirectory(strFname)

        'FolderNameAddYenmark
        strFname = FolderNameAddYenmark(strFname)

        Return strFname
    End Function


    ' /yyyy/yyyyMMdd/yyyyMMddHHmmss  yyyyMMddHHmmss
    Public Function MakeFolderYearDateTime(ByVal strFolder As String) As String
        Dim strYear, strDate, strDateTime, strFname As String
        Dim dt As DateTime = DateTime.Now

        strYear = dt.ToString("yyyy")
        strDate = dt.ToString("yyyyMMdd")
        strDateTime = dt.ToString("yyyyMMddHHmmss")
        ' Builds three levels, year, date and a second-resolution stamp, so each call in a new
        ' second gets its own leaf folder under the shared date folder.
        strFname = FolderNameAddYenmark(strFolder) & strYear & "\" & strDate & "\" & strDateTime

        Directory.CreateDirectory(strFname)

        'FolderNameAddYenmark
        strFname = FolderNameAddYenmark(strFname)

        Return strFname
    End Function

    ' /yyyyMMdd  yyyyMMdd
    Public Function MakeFolderDate(ByVal strFolder As String) As String
        Dim strDate, strFname As String
        Dim dt As DateTime = DateTime.Now

        strDate = dt.ToString("yyyyMMdd")
        strFname = FolderNameAddYenmark(strFolder) & strDate

        Directory.CreateDirectory(strFname)

        'FolderNameAddYenmark
        strFname = FolderNameAddYenmark(strFname)

        Return strFname
    End Function

    ''' <summary>
    ''' Minute resolution, unlike GetDateTime, so calls within the same minute return the same
    ''' folder.
    ''' </summary>
    Public Function MakeFolderDateTime(ByVal strFolder As String) As String
        Dim strDateTime, strFname As String
        Dim dt As DateTime = DateTime.Now

        ' Twelve digits, year through minute, with no seconds.
        strDateTime = dt.ToString("yyyyMMddHHmm")
        strFname = FolderNameAddYenmark(strFolder) & strDateTime

        Directory.CreateDirectory(strFname)

        'FolderNameAddYenmark
        strFname = FolderNameAddYenmark(strFname)

        Return strFname
    End Function

    Public Function GetDateTime() As String
        ' Fourteen digits, year through second, which sort chronologically as plain text;
        ' LogfileOutput uses it as the prefix of each log line.
        Return DateTime.Now.ToString("yyyyMMddHHmmss")
    End Function

    ' /
    Public Function GetDate() As String
        Return DateTime.Now.ToString("yyyyMMdd")
    End Function

    ' / 
    Public Function GetTime() As String
        Return DateTime.Now.ToString("HHmmss")
    End Function

    ' yyyyMMdd yyyy/MM/dd
    Public Function ValToDate(ByVal strYYYYMMDD As String) As String
        ' Only the length is checked, not the characters. "abcdefgh" gives "abcd/ef/gh",
        ' characters past the eighth are ignored, and anything shorter than eight gives "".
        If Len(strYYYYMMDD) >= 8 Then
            ValToDate = strYYYYMMDD.Substring(0, 4) & "/" & strYYYYMMDD.Substring(4, 2) & "/" & strYYYYMMDD.Substring(6, 2)
        Else
            ValToDate = ""
        End If
    End Function

    ' yyyy/MM/dd yyyyMMdd 
    Public Function DateToVal(ByVal strYYYYSMMSDD As String) As String
        ' Expects separators at positions 5 and 8 (0-based 4 and 7) and skips them without
        ' checking what they are.
        If Len(strYYYYSMMSDD) >= 10 Then
            DateToVal = strYYYYSMMSDD.Substring(0, 4) & strYYYYSMMSDD.Substring(5, 2) & strYYYYSMMSDD.Substring(8, 2)
        Else
            DateToVal = ""
        End If
    End Function

    '  HHmmss  HH:mm:ss
    Public Function ValToTime(ByVal strHHmmss As String) As String
        ' Same positional reshaping as ValToDate: "abcdef" gives "ab:cd:ef", and input under six
        ' characters gives "".
        If Len(strHHmmss) >= 6 Then
            ValToTime = strHHmmss.Substring(0, 2) & ":" & strHHmmss.Substring(2, 2) & ":" & strHHmmss.Substring(4, 2)
        Else
            ValToTime = ""
        End If
    End Function

    ' HH:mm:ss  HHmmss
    Public Function TimeToVal(ByVal strHHSmmSss As String) As String
        If Len(strHHSmmSss) >= 8 Then
            ' Takes positions 0-1, 3-4 and 6-7, skipping whatever sits at 2 and 5, so "ab:cd:ef"
            ' gives "abcdef".
            TimeToVal = strHHSmmSss.Substring(0, 2) & strHHSmmSss.Substring(3, 2) & strHHSmmSss.Substring(6, 2)
        Else
            TimeToVal = ""
        End If
    End Function

    ''' <summary>
    ''' Reads the first two digits as years and the next two as months. For example, "0306.." gives
    ''' "03歳06か月". At least 6 characters are required although only 4 are used.
    ''' </summary>
    Public Function Val2ExamAge(ByVal strYYYYMMDD As String) As String
        If Len(strYYYYMMDD) >= 6 Then
            Val2ExamAge = strYYYYMMDD.Substring(0, 2) & "歳" & strYYYYMMDD.Substring(2, 2) & "か月"
        Else
            Val2ExamAge = ""
        End If
    End Function

    ''' <summary>
    ''' Writes under HKEY_CLASSES_ROOT, so it needs rights to write there. The extension's default
    ''' value points to a key named after ProductName, which holds the description, open command and
    ''' icon. The executable path is quoted so paths with spaces still receive %1 as one argument.
    ''' </summary>
    Public Sub MakeExtRelation(ByVal extension As String, ByVal ApplicationExecutablePath As String, ByVal IconFullPath As String, ByVal description As String, ByVal verb_description As String)

        Dim openCommand As String = """" + ApplicationExecutablePath + """ %1"
        ' The product name becomes the name of the class key that the extension points to, so
        ' every extension registered by this program shares one class key.
        Dim name As String = System.Windows.Forms.Application.ProductName
        Dim verb As String = "open"
        Dim iconPath As String = ApplicationExecutablePath

        ' Icon index 0 selects the first icon resource in the file, written into the registry as
        ' "path,0".
        Dim index As Integer = 0

        ' When no icon file is given, the executable's own first icon is used.
        If IconFullPath <> "" Then
            iconPath = IconFullPath
        End If

        ' CreateSubKey opens the key when it already exists, so registering the same extension
        ' again overwrites its values instead of failing.
        Dim regExt As RegistryKey = Registry.ClassesRoot.CreateSubKey(extension)
        regExt.SetValue("", name)
        regExt.Close()

        Dim regName As RegistryKey = Registry.ClassesRoot.CreateSubKey(name)
        regName.SetValue("", description)

        ' Creates both the "shell" and "open" levels in one call; the verb description becomes the
        ' text shown for that verb.
        Dim regShell As RegistryKey = regName.CreateSubKey("shell\" + verb)
        regShell.SetValue("", verb_description)

        Dim regShCmd As RegistryKey = regShell.CreateSubKey("command")
        regShCmd.SetValue("", openCommand)
        regShCmd.Close()
        regShell.Close()
        regName.Close()

        ' The DefaultIcon key is opened from the root by its full path because regName was already
        ' closed above.
        Dim regIcon As RegistryKey = Registry.ClassesRoot.CreateSubKey(name + "\DefaultIcon")
        regIcon.SetValue("", iconPath + "," + index.ToString())
        regIcon.Close()

    End Sub

    ''' <summary>
    ''' Deletes the ProductName key as well, so every extension registered through MakeExtRelation
    ''' loses its target. On Error Resume Next lets the second delete run even when the first key is
    ''' missing.
    ''' </summary>
    Public Sub DelExtRelation(ByVal extension As String)
        On Error Resume Next

        Dim name As String = System.Windows.Forms.Application.ProductName

        Registry.ClassesRoot.DeleteSubKeyTree(extension)
        Registry.ClassesRoot.DeleteSubKeyTree(name)

    End Sub

    ' Logfile Output
    Public Sub LogfileOutput(ByVal strText As String, Optional ByVal strFname As String = "")
        Dim sw As StreamWriter

        If strFname = "" Then
            ' The default log sits beside the executable and is named after the assembly, with a
            ' ".log" extension.
            strFname = My.Application.Info.DirectoryPath & "\" & My.Application.Info.AssemblyName & ".log"
        End If

        ' Append mode creates the file when it is missing and otherwise adds to its end. Opening
        ' and closing on every call means each line reaches the file before the method returns.
        sw = New StreamWriter(strFname, True)

        sw.WriteLine(GetDateTime() & " " & strText)
        sw.Close()

    End Sub

    ' ini profile read
    Public Function ReadProfile(ByVal strMName As String, ByVal strSName As String, ByVal strDefault As String, ByVal strFname As String) As String
        ' With On Error Resume Next, a failing step is skipped and execution moves on, so the
        ' method still returns whatever outstring holds at the end.
        On Error Resume Next

        Dim rc As Long
        Dim outstring As String
        Dim lngLen As Long
        Dim strPFvalue As String
        ' The 256 NUL characters are the buffer the API writes into; its length is passed as the
        ' size, so longer values come back cut to fit with their terminating NUL.
        outstring = New String(Chr(0), 256)
        lngLen = Len(outstring)

        If strFname = "" Then
            ' An empty file name selects the INI file beside the executable, named after the
            ' assembly; WriteProfile uses the same rule, so both read and write the same default
            ' file.
            strPFvalue = My.Application.Info.DirectoryPath & "\" & My.Application.Info.AssemblyName & ".ini"
        Else
            strPFvalue = strFname
        End If

        rc = GetPrivateProfileString(strMName, strSName, strDefault, outstring, lngLen, strPFvalue)

        If outstring <> "" Then
            ' The API writes the value followed by a NUL, and the rest of the buffer is still NUL,
            ' so cutting before the first NUL drops the terminator and the padding. A value of ""
            ' leaves a NUL at position 1, giving Left(…, 0) = "".
            outstring = Left(outstring, InStr(outstring, Chr(0)) - 1)
        End If

        ' Passing READPROFILE_MSGNOTHING as the default turns a missing key into a readable
        ' message naming the file, section and key, instead of returning the sentinel itself.
        If outstring = READPROFILE_MSGNOTHING And strDefault = READPROFILE_MSGNOTHING Then
            ReadProfile = "Message is nothing." & vbCr & vbCr + strPFvalue & vbCr & "[" & strMName & "]" & vbCr & strSName & "=""""" 'メッセージなし
        Else
            ReadProfile = outstring
        End If

    End Function

    ' ini profile write
    Public Sub WriteProfile(ByVal strMName As String, ByVal strSName As String, ByVal strTxt As String, ByVal strFname As String)
        On Error Resume Next

        Dim rc As Long
        Dim strPFvalue As String

        If strFname = "" Then
            strPFvalue = My.Application.Info.DirectoryPath & "\" & My.Application.Info.AssemblyName & ".ini"
        Else
            strPFvalue = strFname
        End If

        ' The API creates the file, the section and the key when they do not exist yet.
        rc = WritePrivateProfileString(strMName, strSName, strTxt, strPFvalue)

    End Sub

    ' COUNT汎用プロファイルファイル追加
    ' LogReport\logreport.ini
    '   [ConnectLogServer]
    '   COUNT=       : 個数(1開始)
    '   1=logds       : 接続先
    '   2=logds1      : 接続先
    '   3=logds2      : 接続先
    '   DEFAULT=logds ; デフォルト
    ' 重複するものは追加しない
    Public Function ProfileAdd(ByVal strMain As String, ByVal strAdd As String, ByVal strFileName As String) As Boolean
        Dim colI, colCount As Integer
        Dim strWork As String
        Dim blnNewChk As Boolean

        blnNewChk = True

        ' 追加文字列が存在しないか
        colCount = Val(ReadProfile(strMain, AWCount, "", strFileName))
        For colI = 1 To colCount
            ' Format "#" writes the index as a bare number, giving the keys "1", "2" and so on.
            strWork = ReadProfile(strMain, colI.ToString("#"), "", strFileName)
            ' Plain string equality, so case differences count as different entries.
            If strWork = strAdd Then
                ' 一致するものがあった
                blnNewChk = False
                Exit For
            End If
        Next

        If blnNewChk = True Then
            ' 新規
            ' 追加
            ProfileAddItem(strMain, colCount, strAdd, strFileName)
        End If

        ' True means the value was new and has been appended; False means an equal item was found
        ' and nothing was written.
        Return blnNewChk
    End Function
    ''' <summary>
    ''' COUNT is written before the item. DEFAULT is set only while it is empty, so the first item
    ''' ever added becomes the default.
    ''' </summary>
    Private Sub ProfileAddItem(ByVal strMain As String, ByVal intNo As Integer, ByVal strAdd As String, ByVal strFileName As String)
        ' The next free number is one past the current count. With COUNT=3 the new value is
        ' written under "4" and COUNT becomes 4.
        intNo = intNo + 1
        WriteProfile(strMain, AWCount, intNo.ToString(), strFileName)
        WriteProfile(strMain, intNo.ToString("#"), strAdd, strFileName)

        ' デフォルト未設定なら設定する
        If ReadProfile(strMain, AWDefault, "", strFileName) = "" Then
            WriteProfile(strMain, AWDefault, strAdd, strFileName)
        End If
    End Sub

    'IPアドレス解決してコンピュータ名を返す
    Public Function GetIPAddressToHostName(ByVal strIPAddress As String) As String
        On Error Resume Next
        ' Given an IP address string, GetHostEntry performs a reverse lookup. On Error Resume Next
        ' swallows any lookup failure instead of raising it to the caller.
        Dim hostEntry As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(strIPAddress)

        If hostEntry.HostName = "" Then
            GetIPAddressToHostName = ""
        Else
            GetIPAddressToHostName = hostEntry.HostName
        End If
    End Function

    'コンピュータ名解決してIPアドレスを返す
    Public Function GetHostNameToIPAddress(ByVal strHostName As String) As String
        ' 指定されたホストのIPアドレスを取得する
        ' IPアドレスは複数存在する場合があるので、配列で取得される
        Dim hostEntry As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(strHostName)
        Dim ipAddresses As System.Net.IPAddress() = hostEntry.AddressList()
        Dim ipAddress As System.Net.IPAddress
        Dim strIPAddress As String

        strIPAddress = ""

        Console.WriteLine("================================================================== start")

        ' Keeps the last IPv4 entry whose text does not start with "169.", a prefix that covers
        ' the link-local 169.254 range. With several qualifying addresses the later one in
        ' AddressList wins, and "" is returned when none qualifies.
        For Each ipAddress In ipAddresses
            If ipAddress.AddressFamily() = System.Net.Sockets.AddressFamily.InterNetwork Then
                If ipAddress.ToString().StartsWith("169.") = False Then
                    strIPAddress = ipAddress.ToString
                End If
            End If
        Next

        Return strIPAddress
    End Function

    'コンピュータ名を指定してMACアドレスを解決する
    Public Function GetHostNameToMacAddress(ByVal strHostName As String) As String
        On Error Resume Next
        Dim interfaces As System.Net.NetworkInformation.NetworkInterface()
        Dim match_address As Boolean
        Dim strMacAddress As String

        Dim hostEntry As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(strHostName)
        Dim ipAddresses As System.Net.IPAddress()
        Dim strIPAddress As String

        ipAddresses = hostEntry.AddressList()

        strIPAddress = ""

        Console.WriteLine("================================================================== start")

        Dim ipAddress As System.Net.IPAddress
        Dim ni As System.Net.NetworkInformation.NetworkInterface
        Dim unicastIPInfoCol As System.Net.NetworkInformation.UnicastIPAddressInformationCollection
        Dim gatewayIPAddressInfoCol As System.Net.NetworkInformation.GatewayIPAddressInformationCollection
        Dim ipInfo As System.Net.NetworkInformation.IPInterfaceProperties
        Dim pa As System.Net.NetworkInformation.PhysicalAddress
        Dim unicastIPInfo As System.Net.NetworkInformation.UnicastIPAddressInformation
        Dim gatewayIPAddressInfo As System.Net.NetworkInformation.GatewayIPAddressInformation


        ' Chooses the target address by the same rule as GetHostNameToIPAddress: the last IPv4
        ' entry not starting with "169.".
        For Each ipAddress In ipAddresses
            If ipAddress.AddressFamily() = System.Net.Sockets.AddressFamily.InterNetwork Then
                If ipAddress.ToString().StartsWith("169.") = False Then
                    strIPAddress = ipAddress.ToString
                End If
            End If
        Next

        Console.WriteLine("==================================================================")
        Console.WriteLine(hostEntry.AddressList.Length)

        'すべてのネットワークインターフェイス情報を取得する
        interfaces = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()

        match_address = False
        strMacAddress = ""

        If strIPAddress <> "" Then
            Console.WriteLine("==================================================================")
            Console.WriteLine(strIPAddress)
            'すべてのネットワークインターフェイスを調べる
            For Each ni In interfaces
                '動作不能なインターフェイスは除外する
                If ni.OperationalStatus <> System.Net.NetworkInformation.OperationalStatus.Up Then
                    Continue For
                End If

                ' Interfaces whose name contains "Emulator" are skipped even when they are up.
                If HasString(ni.Name, "Emulator") Then
                    Continue For
                End If

                'IPアドレス情報の取得
                ipInfo = ni.GetIPProperties()

                'IPアドレス情報を出力
                unicastIPInfoCol = ipInfo.UnicastAddresses
                For Each unicastIPInfo In unicastIPInfoCol
                    Console.WriteLine("----------------------------------------------------------------------")
                    'IPV4の出力
                    If unicastIPInfo.Address.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                        Console.WriteLine(unicastIPInfo.Address.ToString)
                        ' Addresses are compared as text, so the match depends on both sides using
                        ' the same string form.
                        If unicastIPInfo.Address.ToString = strIPAddress Then
                            match_address = True
                        End If
                    End If
                    'IPV6の出力
                    If unicastIPInfo.Address.AddressFamily = System.Net.Sockets.AddressFamily.InterNetworkV6 Then
                        Console.WriteLine(unicastIPInfo.Address.ToString)
                        If unicastIPInfo.Address.ToString = strIPAddress Then
                            match_address = True
                        End If
                    End If
                Next


                gatewayIPAddressInfoCol = ipInfo.GatewayAddresses
                For Each gatewayIPAddressInfo In gatewayIPAddressInfoCol
                    Console.WriteLine("----------------------------------------------------------------------")
                    Console.WriteLine(gatewayIPAddressInfo.Address.ToString)
                Next

                'MACアドレスの取得
                pa = ni.GetPhysicalAddress()

                '出力
                Console.WriteLine(pa.ToString)

                ' match_address is set while scanning this interface's own addresses and is never
                ' reset. strMacAddress is filled only once, so the result is the MAC of the first
                ' matching interface.
                If match_address = True Then
                    If strMacAddress = "" Then
                        strMacAddress = pa.ToString
                    End If
                End If
            Next
        End If

        If strMacAddress = "" Then
            GetHostNameToMacAddress = ""
        Else
            GetHostNameToMacAddress = strMacAddress
        End If
    End Function

    ''' <summary>
    ''' Expects the 12 hex digits without separators that PhysicalAddress.ToString gives. For
    ''' example, "001122334455" becomes "00:11:22:33:44:55". Input shorter than 10 characters makes
    ''' Substring throw, and "" from GetHostNameToMacAddress is such input.
    ''' </summary>
    Public Function MacAddressToView(ByVal strMacAddress As String) As String
        Dim strWork As String

        strWork = strMacAddress.Substring(0, 2) & ":"
        strWork &= strMacAddress.Substring(2, 2) & ":"
        strWork &= strMacAddress.Substring(4, 2) & ":"
        strWork &= strMacAddress.Substring(6, 2) & ":"
        strWork &= strMacAddress.Substring(8, 2) & ":"
        strWork &= strMacAddress.Substring(10)

        Return strWork

    End Function

    'コンピュータ名
    Public Function GetPCName() As String
        ' Dns.GetHostName gives the DNS host name, while GetPCMachineName below gives
        ' Environment.MachineName, the NetBIOS name, and the two can differ.
        GetPCName = System.Net.Dns.GetHostName()
    End Function

    'コンピュータ名
    Public Function GetPCMachineName() As String
        GetPCMachineName = Environment.MachineName
    End Function

    'ユーザー名
    Public Function GetPCUserName() As String
        GetPCUserName = Environment.UserName
    End Function

    Public Sub MakeFolder(ByVal strFolder As String)
        ' Creates any missing parent folders and does nothing if the folder already exists.
        Directory.CreateDirectory(strFolder)
    End Sub


    ''' <summary>
    ''' Creates the folder first so the share has an existing path. Then it shares the folder on the
    ''' local machine, since a Nothing server name means local. Returns True only when NetShareAdd
    ''' reports NERR_Success.
    ''' </summary>
    Public Function MakeShareFolder(ByVal strShareName As String, ByVal strShareComment As String, ByVal strShareFolder As String) As Boolean
        Dim ghname, ghremark, ghpath, ghpasswd As System.Runtime.InteropServices.GCHandle
        Dim rtn, rtn_e As Integer
        Dim pBox As Boolean
        Dim bStructure As SHARE_INFO_2

        ' フォルダを作成
        Directory.CreateDirectory(strShareFolder)

        ' The strings stay pinned until after NetShareAdd returns, so their addresses cannot move
        ' while the call reads them. They are freed on both the success and the failure path.
        ghname = System.Runtime.InteropServices.GCHandle.Alloc(strShareName, System.Runtime.InteropServices.GCHandleType.Pinned)
        bStructure.shi2_netname = ghname.AddrOfPinnedObject().ToInt32
        ' STYPE_DISKTREE marks the share as a disk folder rather than a printer, device or IPC
        ' share.
        bStructure.shi2_type = STYPE_DISKTREE
        ghremark = System.Runtime.InteropServices.GCHandle.Alloc(strShareComment, System.Runtime.InteropServices.GCHandleType.Pinned)
        bStructure.shi2_remark = ghremark.AddrOfPinnedObject().ToInt32
        ' -1 means no limit on concurrent connections.
        bStructure.shi2_max_uses = -1
        ghpath = System.Runtime.InteropServices.GCHandle.Alloc(strShareFolder, System.Runtime.InteropServices.GCHandleType.Pinned)
        bStructure.shi2_path = ghpath.AddrOfPinnedObject().ToInt32
        ghpasswd = System.Runtime.InteropServices.GCHandle.Alloc("", System.Runtime.InteropServices.GCHandleType.Pinned)
        bStructure.shi2_passwd = ghpasswd.AddrOfPinnedObject().ToInt32
        ' Permissions and current uses are set to 0 explicitly so no field of the structure keeps
        ' a leftover value.
        bStructure.shi2_permissions = 0
        bStructure.shi2_current_uses = 0

        ' Level 2 tells NetShareAdd to read buf in the SHARE_INFO_2 layout.
        rtn = NetShareAdd(Nothing, 2, bStructure, rtn_e)
        If rtn = NERR_Success Then
            pBox = True
        Else
            pBox = False
        End If

        '解放
        ghname.Free()
        ghremark.Free()
        ghpath.Free()
        ghpasswd.Free()

        Return pBox
    End Function

    'カタカナ　⇒　ローマ字 
    Public Function Hiragana2Romaji(ByVal str As String, ByVal size As String, ByVal op As Integer) As String
        Dim strKana, strWork, strChar, rdata As String
        Dim i, pos As Integer
        ' hdata has 101 slots but only 1 to 81 are filled; slot 0 stays empty because InStr
        ' reports positions from 1, so a character's position in strKana is its index here.
        Dim hdata(100) As String

        hdata(1) = "a"
        hdata(2) = "i"
        hdata(3) = "u"
        hdata(4) = "e"
        hdata(5) = "o"
        hdata(6) = "ka"
        hdata(7) = "ki"
        hdata(8) = "ku"
        hdata(9) = "ke"
        hdata(10) = "ko"
        hdata(11) = "sa"
        hdata(12) = "shi"
        hdata(13) = "su"
        hdata(14) = "se"
        hdata(15) = "so"
        hdata(16) = "ta"
        hdata(17) = "chi"
        hdata(18) = "tsu"
        hdata(19) = "te"
        hdata(20) = "to"
        hdata(21) = "na"
        hdata(22) = "ni"
        hdata(23) = "nu"
        hdata(24) = "ne"
        hdata(25) = "no"
        hdata(26) = "ha"
        hdata(27) = "hi"
        hdata(28) = "fu"
        hdata(29) = "he"
        hdata(30) = "ho"
        hdata(31) = "ma"
        hdata(32) = "mi"
        hdata(33) = "mu"
        hdata(34) = "me"
        hdata(35) = "mo"
        hdata(36) = "ya"
        hdata(37) = "yu"
        hdata(38) = "yo"
        hdata(39) = "ra"
        hdata(40) = "ri"
        hdata(41) = "ru"
        hdata(42) = "re"
        hdata(43) = "ro"
        hdata(44) = "wa"
        ' "ん" maps to "nn" so NHENKAN can later decide whether one "n" is enough.
        hdata(45) = "nn"
        ' Small kana map to entries that start with "l", which THENKAN later merges with the
        ' syllable before them, for example "ki" + "lya" = "kilya", which becomes "kya".
        hdata(46) = "la"
        hdata(47) = "li"
        hdata(48) = "lu"
        hdata(49) = "le"
        hdata(50) = "lo"
        hdata(51) = "lya"
        hdata(52) = "lyu"
        hdata(53) = "lyo"
        ' Small "っ" maps to "ltsu", which THENKAN's inner loop replaces by doubling the next
        ' letter.
        hdata(54) = "ltsu"
        hdata(55) = "pa"
        hdata(56) = "pi"
        hdata(57) = "pu"
        hdata(58) = "pe"
        hdata(59) = "po"
        hdata(60) = "ga"
        hdata(61) = "gi"
        hdata(62) = "gu"
        hdata(63) = "ge"
        hdata(64) = "go"
        hdata(65) = "za"
        hdata(66) = "ji"
        hdata(67) = "zu"
        hdata(68) = "ze"
        hdata(69) = "zo"
        hdata(70) = "da"
        hdata(71) = "di"
        hdata(72) = "du"
        hdata(73) = "de"
        hdata(74) = "do"
        hdata(75) = "ba"
        hdata(76) = "bi"
        hdata(77) = "bu"
        hdata(78) = "be"
        hdata(79) = "bo"
        hdata(80) = "wo"
        ' "ヴ" maps to "vi", and THENKAN's "vil…" entries rebuild combinations: "ヴぁ" gives "vi" +
        ' "la" = "vila", which entry 100 turns into "va".
        hdata(81) = "vi"

        ' The position of each character in strKana must equal its index in hdata (あ=1 through ヴ=81).
        ' Inserting a character here without shifting hdata the same way garbles every later
        ' syllable.
        strKana = "あいうえおかきくけこさしすせそたちつてとなにぬねのはひふへほ"
        strKana = strKana & "まみむめもやゆよらりるれろわんぁぃぅぇぉゃゅょっ"
        strKana = strKana & "ぱぴぷぺぽがぎぐげござじずぜぞだぢづでどばびぶべぼをヴ"

        ' h1 and h2 are module-level and rebuilt on every call. THENKAN reads them together with
        ' nmax, so THENKAN called before any Hiragana2Romaji call has an empty table.
        h1(1) = "kilya" : h2(1) = "kya"
        h1(2) = "kili" : h2(2) = "kyi"
        h1(3) = "kilyu" : h2(3) = "kyu"
        h1(4) = "kile" : h2(4) = "kye"
        h1(5) = "kilyo" : h2(5) = "kyo"
        h1(6) = "shilya" : h2(6) = "sha"
        h1(7) = "shili" : h2(7) = "syi"
        h1(8) = "shilyu" : h2(8) = "shu"
        h1(9) = "shile" : h2(9) = "she"
        h1(10) = "shilyo" : h2(10) = "sho"
        h1(11) = "chilya" : h2(11) = "cha"
        h1(12) = "chili" : h2(12) = "cyi"
        h1(13) = "chilyu" : h2(13) = "chu"
        h1(14) = "chile" : h2(14) = "che"
        h1(15) = "chilyo" : h2(15) = "cho"
        h1(16) = "tsula" : h2(16) = "tsa"
        h1(17) = "tsuli" : h2(17) = "tsi"
        h1(18) = "tsule" : h2(18) = "tse"
        h1(19) = "tsulo" : h2(19) = "tso"
        h1(20) = "telya" : h2(20) = "tha"
        h1(21) = "teli" : h2(21) = "thi"
        h1(22) = "telyu" : h2(22) = "thu"
        h1(23) = "tele" : h2(23) = "the"
        h1(24) = "telyo" : h2(24) = "tho"
        h1(25) = "tola" : h2(25) = "twa"
        h1(26) = "toli" : h2(26) = "twi"
        h1(27) = "tolu" : h2(27) = "twu"
        h1(28) = "tole" : h2(28) = "twe"
        h1(29) = "tolo" : h2(29) = "two"
        h1(30) = "nilya" : h2(30) = "nya"
        h1(31) = "nili" : h2(31) = "nyi"
        h1(32) = "nilyu" : h2(32) = "nyu"
        h1(33) = "nile" : h2(33) = "nye"
        h1(34) = "nilyo" : h2(34) = "nyo"
        h1(35) = "hilya" : h2(35) = "hya"
        h1(36) = "hili" : h2(36) = "hyi"
        h1(37) = "hilyu" : h2(37) = "hyu"
        h1(38) = "hile" : h2(38) = "hye"
        h1(39) = "hilyo" : h2(39) = "hyo"
        h1(40) = "fula" : h2(40) = "fa"
        h1(41) = "fuli" : h2(41) = "fi"
        h1(42) = "fulu" : h2(42) = "fwu"
        h1(43) = "fule" : h2(43) = "fe"
        h1(44) = "fulo" : h2(44) = "fo"
        h1(45) = "fulya" : h2(45) = "fya"
        h1(46) = "fulyu" : h2(46) = "fyu"
        h1(47) = "fulyo" : h2(47) = "fyo"
        h1(48) = "milya" : h2(48) = "mya"
        h1(49) = "mili" : h2(49) = "myi"
        h1(50) = "milyu" : h2(50) = "myu"
        h1(51) = "mile" : h2(51) = "mye"
        h1(52) = "milyo" : h2(52) = "myo"
        h1(53) = "rilya" : h2(53) = "rya"
        h1(54) = "rili" : h2(54) = "ryi"
        h1(55) = "rilyu" : h2(55) = "ryu"
        h1(56) = "rile" : h2(56) = "rye"
        h1(57) = "rilyo" : h2(57) = "ryo"
        h1(58) = "kuli" : h2(58) = "qwi"
        h1(59) = "kule" : h2(59) = "qwe"
        h1(60) = "gilya" : h2(60) = "gya"
        h1(61) = "gili" : h2(61) = "gyi"
        h1(62) = "gilyu" : h2(62) = "gyu"
        h1(63) = "gile" : h2(63) = "gye"
        h1(64) = "gilyo" : h2(64) = "gyo"
        h1(65) = "gula" : h2(65) = "gwa"
        h1(66) = "guli" : h2(66) = "gwi"
        h1(67) = "gulu" : h2(67) = "gwu"
        h1(68) = "gule" : h2(68) = "gwe"
        h1(69) = "gulo" : h2(69) = "gwo"
        h1(70) = "jilya" : h2(70) = "ja"
        ' "jili" sits at index 111, the last slot THENKAN scans, so it is tried after every other
        ' entry in each pass.
        h1(111) = "jili" : h2(111) = "jyi"
        h1(71) = "jilyu" : h2(71) = "ju"
        h1(72) = "jile" : h2(72) = "je"
        h1(73) = "jilyo" : h2(73) = "jo"
        h1(74) = "dilya" : h2(74) = "dya"
        h1(75) = "dili" : h2(75) = "dyi"
        h1(76) = "dilyu" : h2(76) = "dyu"
        h1(77) = "dile" : h2(77) = "dye"
        h1(78) = "dilyo" : h2(78) = "dyo"
        h1(79) = "delya" : h2(79) = "dha"
        h1(80) = "deli" : h2(80) = "dhi"
        h1(81) = "delyu" : h2(81) = "dhu"
        h1(82) = "dele" : h2(82) = "dhe"
        h1(83) = "delyo" : h2(83) = "dho"
        h1(84) = "dola" : h2(84) = "dwa"
        h1(85) = "doli" : h2(85) = "dwi"
        h1(86) = "dolu" : h2(86) = "dwu"
        h1(87) = "dole" : h2(87) = "dwe"
        h1(88) = "dolo" : h2(88) = "dwo"
        h1(89) = "bilya" : h2(89) = "bya"
        h1(90) = "bili" : h2(90) = "byi"
        h1(91) = "bilyu" : h2(91) = "byu"
        h1(92) = "bile" : h2(92) = "bye"
        h1(93) = "bilyo" : h2(93) = "byo"
        h1(94) = "pilya" : h2(94) = "pya"
        h1(95) = "pili" : h2(95) = "pyi"
        h1(96) = "pilyu" : h2(96) = "pyu"
        h1(97) = "pile" : h2(97) = "pye"
        h1(98) = "pilyo" : h2(98) = "pyo"
        h1(99) = "kulo" : h2(99) = "qwo"
        h1(100) = "vila" : h2(100) = "va"
        h1(101) = "vili" : h2(101) = "vi"
        h1(102) = "vilu" : h2(102) = "vu"
        h1(103) = "vile" : h2(103) = "ve"
        h1(104) = "vilo" : h2(104) = "vo"
        ' The generic "ile" (105) comes after specific entries such as "shile" (9) on purpose:
        ' "しぇ" gives "shile", which entry 9 turns into "she" before "ile" could rewrite it to
        ' "shye".
        h1(105) = "ile" : h2(105) = "ye"
        h1(106) = "kula" : h2(106) = "qwa"
        ' "uli" and "ulo" are placed late so longer patterns ending in them, such as "tsuli" and
        ' "kulo", are rewritten first.
        h1(107) = "uli" : h2(107) = "wi"
        h1(108) = "kulu" : h2(108) = "qwu"
        h1(109) = "ule" : h2(109) = "we"
        h1(110) = "ulo" : h2(110) = "who"

        ' nmax must equal the highest filled index of h1/h2, because THENKAN scans exactly 1 To
        ' nmax.
        nmax = 111

        ' Empty input returns "" before any lookup work.
        If str = "" Then
            Return ""
        Else
            ' VIHENKAN runs first so the two-character form "う゛" becomes the single "ヴ" that
            ' strKana contains.
            strWork = VIHENKAN(str)
            rdata = ""
            ' Each character is looked up on its own. For "きゃ", "き" gives "ki" and "ゃ" gives
            ' "lya", so rdata becomes "kilya" before THENKAN.
            For i = 1 To Len(strWork)
                strChar = Mid(strWork, i, 1)
                ' A binary comparison means only the exact hiragana in strKana and "ヴ" match.
                ' Katakana, Latin letters, digits and spaces get position 0 and are dropped, so
                ' "かな1" gives "kana".
                pos = InStr(strKana, strChar, vbBinaryCompare)
                If pos > 0 Then
                    rdata = rdata & hdata(pos)
                End If
            Next

            ' With op = 1, "ん" (table value "nn") is shortened by NHENKAN before THENKAN runs.
            If op = 1 Then
                rdata = NHENKAN(rdata)
            End If

            ' Only "L" or "l" uppercases the result; any other size value leaves it lowercase.
            If size = "L" Or size = "l" Then
                Return UCase(THENKAN(rdata))
            Else
                Return (THENKAN(rdata))
            End If
        End If
    End Function
    '置き換え
    Public Function THENKAN(ByVal str As String) As String
        Dim bef, aft As String
        Dim i, pos, cou As Integer

        bef = str
        cou = 0
        ' Passes repeat while any "l" is left, up to 10 passes. This picks up second and later
        ' occurrences of the same syllable. A small kana with no combining entry, such as a lone
        ' "ぁ" giving "la", keeps its "l" and ends the loop at the cap.
        Do
            aft = ""
            cou = cou + 1
            ' Entries are applied in index order and each replaces only its first occurrence in a
            ' pass, so an earlier pattern can consume text a later one would match. For example,
            ' "tsuli" (17) is rewritten before "uli" (107) can match inside it, which is why a new
            ' entry's position matters.
            For i = 1 To nmax
                pos = InStr(bef, h1(i), vbBinaryCompare)
                If pos > 0 Then
                    aft = Left(bef, pos - 1)
                    aft = aft & h2(i)
                    ' Right keeps everything after the match. For "xkilya" with pattern "kilya" at
                    ' position 2, Left gives "x", Right takes 6 - 5 - 2 + 1 = 0 characters, and
                    ' the result is "xkya".
                    aft = aft & Right(bef, Len(bef) - Len(h1(i)) - pos + 1)
                    bef = aft
                End If
            Next i
            ' A small "っ" ("ltsu") is dropped and the letter after it is doubled. For example,
            ' "galtsukou" becomes "ga" + "k" + "kou", giving "gakkou". If nothing follows the
            ' "ltsu", it is simply removed.
            Do
                pos = InStr(bef, "ltsu", vbBinaryCompare)
                If pos = 0 Then
                    aft = bef
                    Exit Do
                End If
                aft = Left(bef, pos - 1)
                ' The character right after "ltsu" is inserted once and then kept again by Right,
                ' which doubles it: "maltsuchi" gives "ma" + "c" + "chi" = "macchi".
                aft = aft & Mid(bef, pos + 4, 1)
                aft = aft & Right(bef, Len(bef) - pos - 3)
                bef = aft
            Loop
            If ((InStr(aft, "l", vbBinaryCompare) = 0) Or (cou >= 10)) Then Exit Do
            bef = aft
        Loop
        Return aft
    End Function
    '清音　⇒　ヴ
    Public Function VIHENKAN(ByVal str As String) As String
        Dim bef As String
        Dim pos As Integer
        Do
            ' pos starts at 0 (the Integer default), so the first search begins at character 1,
            ' and each later one starts just after the previous match.
            pos = InStr(pos + 1, str, "う゛", vbBinaryCompare)
            If pos = 0 Then
                Return str
            End If
            bef = Left(str, pos - 1)
            bef = bef & "ヴ"
            ' Mid from pos + 2 takes everything after the two-character pair. For "あう゛い" (pos 2,
            ' length 4) it takes 4 - 2 - 1 = 1 character, "い", giving "あヴい".
            bef = bef & Mid(str, pos + 2, Len(str) - pos - 1)
            str = bef
        Loop
    End Function
    'nn ⇒ n
    Public Function NHENKAN(ByVal str As String) As String
        Dim bef As String
        Dim pos, intLen As Integer
        Dim p As Integer

        p = 1

        Do
            ' Searches from p, so a "nn" already kept or shortened is not looked at again.
            pos = InStr(p, str, "nn", vbBinaryCompare)
            intLen = Len(str)

            If pos = 0 Then
                Return str
            End If
            ' A "nn" at the very end is shortened: "honn" (pos 3, length 4) becomes "hon".
            If pos = intLen - 1 Then
                bef = Mid(str, 1, pos - 1) + "n"
                Return bef
            End If
            ' A "nn" followed by a vowel is kept, so "ん" before "え" stays distinct from "ね".
            ' "kinnenn" keeps its first pair before "e" and shortens the final pair, giving
            ' "kinnen".
            If Mid(str, pos + 2, 1) Like "[aiueo]" Then
                bef = str
            Else
                bef = Mid(str, 1, pos - 1) + "n" + Mid(str, pos + 2, intLen - pos - 1)
            End If

            str = bef
            ' Moves the search start past the pair just handled, so the next search begins after
            ' it.
            p = pos + 2
        Loop
    End Function

    '管理者権限で再起動　Vista以降
    'VB2005 winforms appを管理者に昇格して起動する
    Public Sub AdminReboot()
        'en:If a solution is a Windows NT/2000/XP application that can not be executed unless an administrator rights, then rehacarse application
        ' and will try to get administrator execution privileges.
        'ja:Windows NT/2000/XPのアプリケーションで、管理者権限を持たないと実行することができない場合、自身のアプリケーションを再起動し
        'ja:「管理者としてこのアプリケーションの実行を試みる」ことが可能です
        Dim sargs() As String = System.Environment.GetCommandLineArgs
        Dim i As Integer
        Dim pname As String = ""
        ' Index 0 of GetCommandLineArgs is the executable itself, so only the later arguments are
        ' passed on, each wrapped in quotes to keep spaces inside one argument.
        If UBound(sargs) > 0 Then
            For i = 1 To UBound(sargs)
                pname &= " """ & sargs(i) & """"
            Next
        End If


        Dim psi As New System.Diagnostics.ProcessStartInfo
        ' The "runas" verb that asks for elevation only takes effect through the shell, which
        ' UseShellExecute = True selects.
        psi.UseShellExecute = True
        psi.FileName = System.Windows.Forms.Application.ExecutablePath
        psi.Arguments = pname
        psi.Verb = "runas"

        Try
            ' A declined elevation prompt raises Win32Exception, which is ignored here. In either
            ' case the End statement after this block terminates the current instance.
            System.Diagnostics.Process.Start(psi)
        Catch ex As System.ComponentModel.Win32Exception
            'ユーザーが「いいえ」をクリックしたときは、Win32Exceptionを発生する
        End Try

        End

    End Sub

    ' Stringがdirectory,file存在するかをCheckする
    Public Function GetFileSystemType(path As String) As FileSystemType
        ' File.Exists is False for folders, so checking it first cannot misclassify a directory; a
        ' path that cannot be checked also reports None.
        If File.Exists(path) Then
            Return FileSystemType.File
        ElseIf Directory.Exists(path) Then
            Return FileSystemType.Directory
        Else
            Return FileSystemType.None
        End If
    End Function

    ' file extensionから起動するapplicationを示す
    Public Function GetExtApPath(ByVal fpath As String) As String
        ' GetExtension returns "" for a path with no extension, which the check below turns into
        ' ".".
        Dim extension As String = System.IO.Path.GetExtension(fpath)

        If Not extension.StartsWith(".") Then
            extension = "." + extension
        End If

        Dim objSub As RegistryKey
        Dim strCommand As String = ""
        Dim strApplication As String = ""

        Try
            ' The per-user Explorer choice for the extension is tried first.
            objSub = Registry.CurrentUser.OpenSubKey(String.Format("Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\{0}", extension))
            If objSub IsNot Nothing Then
                ' A missing "Application" value comes back as Nothing, and in VB a Nothing string
                ' equals "", so the code falls through to the OpenWithList lookup.
                strApplication = CType(objSub.GetValue("Application"), String)

                objSub.Close()
            End If

            If strApplication = "" Then
                ' When the Application value is missing, the OpenWithList key's MRUList chooses
                ' the program. A missing MRUList makes Substring throw, which also lands in the
                ' fallback Catch.
                objSub = Registry.CurrentUser.OpenSubKey(String.Format("Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\{0}\OpenWithList", extension))

                If objSub IsNot Nothing Then
                    Dim strMenuList As String = CType(objSub.GetValue("MRUList"), String)

                    ' The first letter of MRUList names the value holding the most recently used
                    ' program.
                    strApplication = CType(objSub.GetValue(strMenuList.Substring(0, 1)), String)
                    objSub.Close()
                Else
                    ' Throwing here is how every dead end in the per-user lookup reaches the
                    ' class-based fallback in the Catch.
                    Throw New Exception()
                End If
            End If

            If strApplication <> "" Then
                ' The program name found above, such as an executable file name, is looked up
                ' under Applications to read its open command.
                objSub = Registry.ClassesRoot.OpenSubKey(String.Format("Applications\{0}\shell\open\command", strApplication))
                If objSub IsNot Nothing Then
                    strCommand = CType(objSub.GetValue(""), String)
                    objSub.Close()
                Else
                    Throw New Exception()
                End If
            Else
                Throw New Exception()
            End If

        Catch
            Try
                ' Fallback path: the extension's default value names a class key, whose
                ' shell\open\command holds the command line. Errors here are swallowed, leaving
                ' strCommand as "".
                objSub = Registry.ClassesRoot.OpenSubKey(extension)
                If objSub IsNot Nothing Then
                    Dim applicationFilecall As String = CType(objSub.GetValue(""), String)
                    objSub.Close()

                    objSub = Registry.ClassesRoot.OpenSubKey(String.Format("{0}\shell\open\command", applicationFilecall))
                    If objSub IsNot Nothing Then
                        strCommand = CType(objSub.GetValue(""), String)
                        objSub.Close()
                    End If
                End If

            Catch
            End Try
        End Try

        ' All quotes and "%1" are removed, so the result is unquoted. Other placeholders such as
        ' %L or %* remain.
        strCommand = strCommand.Replace("%1", "")
        strCommand = strCommand.Replace("""", "")

        ' Returns "" when neither lookup found a command.
        Return strCommand

    End Function

    Public Sub FtpFileUpload(ByVal strFtpUploadFile As String, ByVal strLocalFile As String, Optional ByVal objStatusLabel As Object = Nothing, Optional ByVal blnBinaryMode As Boolean = True)
        Dim ftpReq As System.Net.FtpWebRequest
        Dim ftpRes As System.Net.FtpWebResponse
        Dim strmFile As FileStream = Nothing
        Dim strmReq As Stream = Nothing
        Dim bufData(8191) As Byte
        Dim szData As Integer
        Dim iCount As Long = 0 'アップロードカウンタ
        Dim strUploadfile As String
        Dim strLocalFilename As String
        Dim finfo As FileInfo
        Dim totalBytes As Long

        '------------------------------------------------------------------------------
        '画面表示用
        If strLocalFile.IndexOf(":") <> -1 Then
            ' Any ":" marks the name as absolute, as a drive letter would; otherwise the
            ' configured local base folder is prefixed.
            strLocalFilename = strLocalFile
        Else
            strLocalFilename = pstrAWHFTLocalBaseFolder & strLocalFile
        End If

        '画面表示用
        finfo = New FileInfo(strLocalFilename)
        ' The size is read before any network call, so a missing local file fails here without
        ' contacting the server.
        totalBytes = finfo.Length
        '------------------------------------------------------------------------------

        If strFtpUploadFile.Length > 6 Then
            ' The scheme check ignores case. Strings of six characters or fewer are always treated
            ' as relative and get the base site and folder prefixed.
            If strFtpUploadFile.Substring(0, 6).ToLower = "ftp://" Then
                strUploadfile = strFtpUploadFile
            Else
                strUploadfile = pstrAWHFTFTPBaseSite & pstrAWHFTFTPBaseFolder & strFtpUploadFile
            End If
        Else
            strUploadfile = pstrAWHFTFTPBaseSite & pstrAWHFTFTPBaseFolder & strFtpUploadFile
        End If

        ftpReq = CType(System.Net.WebRequest.Create(strUploadfile), System.Net.FtpWebRequest)

        '認証情報をセット
        ftpReq.Credentials = New System.Net.NetworkCredential(pstrAWHFTUserid, pstrAWHFTPasswd)

        'コマンドを指定する
        'STORコマンドはアップロード
        'MKDコマンドはフォルダ作成
        'ListDirectoryは、フォルダ内のファイル一覧を取得できる
        'ListDirectoryはフォルダ内のファイル・フォルダの名前一覧を取得
        'ListDirectoryDetailsはファイル・フォルダの詳細一覧(日付、サイズなど)を取得できる
        ftpReq.Method = System.Net.WebRequestMethods.Ftp.UploadFile

        '接続に成功したら切断する
        ftpReq.KeepAlive = False
        'ファイル転送タイプをバイナリ(False は ASCII )にする
        ftpReq.UseBinary = blnBinaryMode
        'パッシブモードを無効にする
        ftpReq.UsePassive = False
        'リクエストストリームの取得
        strmReq = ftpReq.GetRequestStream()
        'もともとあるファイルにデータを付加するときはFileMode.Append
        strmFile = New FileStream(strLocalFilename, FileMode.Open, FileAccess.Read)

        ' objStatusLabel is late-bound, so any object with Text and Refresh members works here.
        If objStatusLabel IsNot Nothing Then
            ' The first status text shows block count 0 and the buffer size of 8192, not the file
            ' size.
            objStatusLabel.Text = Path.GetFileName(strLocalFilename) & " " & iCount.ToString() & " / " & bufData.Length
        End If

        Do
            '--アップロード中の処理
            szData = strmFile.Read(bufData, 0, bufData.Length)
            If szData = 0 Then
                '完了したとき
                If objStatusLabel IsNot Nothing Then
                    ' The completion text shows the total on both sides. Format "#,###" renders 0
                    ' as "", so an empty file shows just the name and " / ".
                    objStatusLabel.Text = Path.GetFileName(strLocalFilename) & " " & totalBytes.ToString("#,###") & " / " & totalBytes.ToString("#,###")
                End If
                Exit Do
            End If
            ' DoEvents keeps the form repainting during the upload. It also lets other UI events
            ' run between blocks.
            Application.DoEvents()
            strmReq.Write(bufData, 0, szData)
            iCount += 1

            If objStatusLabel IsNot Nothing Then
                ' The progress figure is whole buffers times 8192, so the last partial block can
                ' show more than the total: a 10,000-byte file shows 16,384 / 10,000 until the
                ' completion text replaces it.
                objStatusLabel.Text = Path.GetFileName(strLocalFilename) & " " & (iCount * bufData.Length).ToString("#,###") & " / " & totalBytes.ToString("#,###")
                objStatusLabel.Refresh()
            End If
        Loop
        strmFile.Close()
        strmReq.Close()

        '転送の完了を確認する
        ftpRes = CType(ftpReq.GetResponse(), System.Net.FtpWebResponse)
        ftpRes.Close()

    End Sub

    ''' <summary>
    ''' FileMode.Create truncates any existing local file before data arrives.
    ''' </summary>
    Public Sub FtpFileDownload(ByVal strFtpDownloadFile As String, ByVal strLocalFile As String, Optional ByVal objStatusLabel As Object = Nothing, Optional ByVal blnBinaryMode As Boolean = True)
        Dim ftpReq As System.Net.FtpWebRequest
        Dim ftpRes As System.Net.WebResponse
        Dim strmRes As System.IO.Stream
        Dim strmFile As FileStream
        Dim bufData(8191) As Byte
        Dim szData As Integer
        Dim szAllData As Long = 0
        Dim strDownloadFile As String
        Dim objUri As System.Uri
        Dim strLocalFilename As String

        '------------------------------------------------------------------------------
        If strFtpDownloadFile.Length > 6 Then
            If strFtpDownloadFile.Substring(0, 6).ToLower = "ftp://" Then
                strDownloadFile = strFtpDownloadFile
            Else
                strDownloadFile = pstrAWHFTFTPBaseSite & pstrAWHFTFTPBaseFolder & strFtpDownloadFile
            End If
        Else
            strDownloadFile = pstrAWHFTFTPBaseSite & pstrAWHFTFTPBaseFolder & strFtpDownloadFile
        End If

        If strLocalFile.IndexOf(":") <> -1 Then
            strLocalFilename = strLocalFile
        Else
            strLocalFilename = pstrAWHFTLocalBaseFolder & strLocalFile
        End If
        '------------------------------------------------------------------------------

        objUri = New System.Uri(strDownloadFile)

        ftpReq = CType(System.Net.WebRequest.Create(objUri), System.Net.FtpWebRequest)
        ftpReq.Credentials = New System.Net.NetworkCredential(pstrAWHFTUserid, pstrAWHFTPasswd) '認証情報セット
        ftpReq.Method = System.Net.WebRequestMethods.Ftp.DownloadFile
        ftpReq.KeepAlive = False '接続に成功したら切断する
        ftpReq.UseBinary = blnBinaryMode
        ftpReq.UsePassive = False 'パッシブモードを無効にする

        ftpRes = ftpReq.GetResponse() 'レスポンス取得
        strmRes = ftpRes.GetResponseStream() 'レスポンスストリームを取得

        ' The local file is opened only after the server has answered, so a failed request leaves
        ' any existing local file untouched.
        strmFile = New FileStream(strLocalFilename, FileMode.Create, FileAccess.Write)

        ' The first block is read before the loop and each later block at the end of the loop, so
        ' every write uses data already read. szAllData counts blocks, not bytes.
        szData = strmRes.Read(bufData, 0, bufData.Length)
        szAllData = 0
        If objStatusLabel IsNot Nothing Then
            objStatusLabel.Text = Path.GetFileName(strLocalFilename) & " " & szAllData.ToString() & " / " & szData.ToString()
        End If

        '読み込みながらバイトカウント
        'Loopの最後でデータを読んでからここでwriteしている。
        'つまり以下の位置でwriteだけとする。
        Do While szData > 0
            strmFile.Write(bufData, 0, szData)
            szAllData += 1
            If objStatusLabel IsNot Nothing Then
                ' The second figure is the size of the block just read, not the file total, and
                ' the first is blocks times 8192.
                objStatusLabel.Text = Path.GetFileName(strLocalFilename) & " " & (szAllData * bufData.Length).ToString("#,###") & " / " & szData.ToString("#,###")
                objStatusLabel.Refresh()
            End If

            ' A read returning 0 ends the loop after the last block has been written.
            szData = strmRes.Read(bufData, 0, bufData.Length)

        Loop

        ' File, response stream and response are each closed after the transfer. Leaving them open
        ' during many consecutive transfers caused errors.
        strmFile.Close()
        strmFile = Nothing '閉じるの確実にする
        strmRes.Close()
        strmRes = Nothing '閉まっていない大量にFTPを発行するとエラーでた。閉めている
        ftpRes.Close()
        ftpRes = Nothing
    End Sub

    ' ＦＴＰにフォルダを作成する
    Public Sub FtpMakeFolder(ByVal strFTPpath As String)
        Dim req As System.Net.FtpWebRequest = Nothing
        Dim res As System.Net.FtpWebResponse = Nothing
        Dim strFTPpath1 As String

        '作成するフォルダのパスもしくはURIを指定し、
        'WebRequestを作成する
        If strFTPpath.Length > 6 Then
            If strFTPpath.Substring(0, 6).ToLower = "ftp://" Then
                strFTPpath1 = strFTPpath
            Else
                strFTPpath1 = pstrAWHFTFTPBaseSite & pstrAWHFTFTPBaseFolder & strFTPpath
            End If
        Else
            strFTPpath1 = pstrAWHFTFTPBaseSite & pstrAWHFTFTPBaseFolder & strFTPpath
        End If

        ' Every exception is swallowed, including the server refusing because the folder already
        ' exists, so callers can call this for a folder that may exist. UsePassive is left at its
        ' default here, unlike in the transfer methods.
        Try
            req = CType(System.Net.WebRequest.Create(strFTPpath1), System.Net.FtpWebRequest)
            req.Credentials = New System.Net.NetworkCredential(pstrAWHFTUserid, pstrAWHFTPasswd)
            'MKDコマンドを指定
            req.Method = System.Net.WebRequestMethods.Ftp.MakeDirectory
            '要求の終了後、接続を閉じる
            req.KeepAlive = False
            '応答を取得する
            res = CType(req.GetResponse(), System.Net.FtpWebResponse)
            '応答を閉じる
            res.Close()

        Catch ex As Exception
        End Try


    End Sub

    ' ＦＴＰのフォルダ・ファイルをリネームする
    Public Function FtpRename(ByVal strFTPOldPath As String, ByVal strFTPNewName As String) As String
        Dim req As System.Net.FtpWebRequest = Nothing
        Dim res As System.Net.FtpWebResponse = Nothing
        Dim strFTPpath As String

        '変更前のパスを指定する。
        If strFTPOldPath.Length > 6 Then
            If strFTPOldPath.Substring(0, 6).ToLower = "ftp://" Then
                strFTPpath = strFTPOldPath
            Else
                strFTPpath = pstrAWHFTFTPBaseSite & pstrAWHFTFTPBaseFolder & strFTPOldPath
            End If
        Else
            strFTPpath = pstrAWHFTFTPBaseSite & pstrAWHFTFTPBaseFolder & strFTPOldPath
        End If

        Try
            req = CType(System.Net.WebRequest.Create(strFTPpath), System.Net.FtpWebRequest)
            req.Credentials = New System.Net.NetworkCredential(pstrAWHFTUserid, pstrAWHFTPasswd)
            'RENAMEコマンドを指定
            req.Method = System.Net.WebRequestMethods.Ftp.Rename
            '変更後のフォルダ名またはファイル名を指定
            req.RenameTo = strFTPNewName
            'サーバからの応答があるまで待機
            res = CType(req.GetResponse(), System.Net.FtpWebResponse)
            res.Close()

        Catch ex As Exception
            ' "" signals failure; on success the new name passed in is returned unchanged.
            Return ""
        End Try

        Return strFTPNewName
    End Function

    ' ＦＴＰのフォルダ・ファイルを取得する
    Public Sub FtpGetFileList(ByVal strFTPpath As String)
        Dim req As System.Net.FtpWebRequest = Nothing
        Dim res As System.Net.FtpWebResponse = Nothing

        ' Encoding.Default is the system ANSI code page, so listing text is decoded in that
        ' encoding.
        Dim enc As System.Text.Encoding = System.Text.Encoding.Default

        'UploadFile などのサーバーにファイルを送るメソッドを指定していない
        '場合、ファイルを送ることはできないので、ファイル名を含める必要は
        '無い。
        'ファイル名は、表示する際に一緒に得られる。

        Dim strFTPpath1 As String

        '取得したいフォルダのパスを指定し、WebRequestを作成する
        If strFTPpath.Length > 6 Then
            If strFTPpath.Substring(0, 6).ToLower = "ftp://" Then
                strFTPpath1 = strFTPpath
            Else
                strFTPpath1 = pstrAWHFTFTPBaseSite & pstrAWHFTFTPBaseFolder & strFTPpath
            End If
        Else
            strFTPpath1 = pstrAWHFTFTPBaseSite & pstrAWHFTFTPBaseFolder & strFTPpath
        End If

        Try
            req = CType(System.Net.WebRequest.Create(strFTPpath1), System.Net.FtpWebRequest)
            req.Credentials = New System.Net.NetworkCredential(pstrAWHFTUserid, pstrAWHFTPasswd)
            ' LISTコマンドを指定
            req.Method = System.Net.WebRequestMethods.Ftp.ListDirectoryDetails
            ' 要求の終了後、接続を閉じる
            req.KeepAlive = False
            req.UseBinary = True
            ' TRUE の場合、PASV コマンドを使用してパッシブモードとなり、 FTP サーバーに接続します。
            ' FALSE の場合、PORT コマンドを使用してアクティブモードとなり、 FTP サーバーに接続します。
            req.UsePassive = False

            ' サーバーから応答があるまで待機します
            res = CType(req.GetResponse(), System.Net.FtpWebResponse)

            Dim responseString As String
            Dim reader As System.IO.StreamReader = New StreamReader(res.GetResponseStream(), enc)
            responseString = reader.ReadToEnd()
            ' The listing and the status are only written to the console, and nothing is returned
            ' to the caller.
            System.Console.WriteLine(responseString)

            reader.Close()

            ' 状態を表示する
            System.Console.WriteLine("{0}: {1}", res.StatusCode, res.StatusDescription)

            res.Close()


        Catch ex As Exception
        End Try

    End Sub

    'http file Download 
    Public Sub HttpFileDownload(ByVal strFtpDownloadFile As String, ByVal strLocalFile As String)
        Dim client As System.Net.WebClient
        client = New System.Net.WebClient()

        ' Blocks until the download finishes and writes to strLocalFile, replacing an existing
        ' file.
        client.DownloadFile(strFtpDownloadFile, strLocalFile)
        client.Dispose()
    End Sub

    'network connected?
    Public Function IsNetworkConnect() As Boolean
        ' Reports only that some network interface is up, not that any particular host can be
        ' reached.
        If System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable() Then
            Return True
        Else
            Return False
        End If
    End Function


    '指定したフォルダにEveryoneでFull Control権を与える
    Public Function FolderAccessEveryoneFullcontrol(strFolderName As String) As Boolean
        ' psuccess is cleared only in the Catch, so True is returned when the path check is False
        ' and nothing was changed.
        Dim psuccess As Boolean

        '初期化
        psuccess = True

        If System.IO.Directory.Exists(strFolderName) Then
            Dim dirInfo As New System.IO.DirectoryInfo(strFolderName)

            Try
                Dim acl As System.Security.AccessControl.DirectorySecurity = dirInfo.GetAccessControl()

                'dirInfoに対するEveryone（すべてのユーザー）のアクセス制御情報を追加する
                Dim rule As New System.Security.AccessControl.FileSystemAccessRule(
                    "Everyone",
                    System.Security.AccessControl.FileSystemRights.FullControl,
                    System.Security.AccessControl.InheritanceFlags.ContainerInherit,
                    System.Security.AccessControl.PropagationFlags.None,
                    System.Security.AccessControl.AccessControlType.Allow)
                ' AddAccessRule merges the rule into the ACL read above; the folder is unchanged
                ' until SetAccessControl writes it back.
                acl.AddAccessRule(rule)

                'dirInfoに新しいアクセス制御リストを設定
                dirInfo.SetAccessControl(acl)
            Catch ex As Exception
                psuccess = False
            End Try

        End If

        Return psuccess
    End Function

    '作成日timestamp
    Public Function GetFileTimeStampCreate(strFileName As String) As String
        Dim boxDT As DateTime = IO.File.GetCreationTime(strFileName)
        ' Formats the local creation time as eight digits. For a path that does not exist,
        ' File.GetCreationTime returns a fixed placeholder time instead of throwing, so the result
        ' is still an eight-digit string; the sibling methods below behave the same way.
        Return Format(boxDT, "yyyyMMdd")
    End Function

    '更新日timestamp
    Public Function GetFileTimeStampUpdate(strFileName As String) As String
        Dim boxDT As DateTime = IO.File.GetLastWriteTime(strFileName)
        Return Format(boxDT, "yyyyMMdd")
    End Function

    'アクセス日timestamp
    Public Function GetFileTimeStampAccessed(strFileName As String) As String
        Dim boxDT As DateTime = IO.File.GetLastAccessTime(strFileName)
        Return Format(boxDT, "yyyyMMdd")
    End Function

    '作成日timestamp YYYYMMDDHHMMSS
    Public Function GetFileTimeStampCreateDT(strFileName As String) As String
        Dim boxDT As DateTime = IO.File.GetCreationTime(strFileName)
        ' Same as GetFileTimeStampCreate but down to the second, fourteen digits in all.
        Return Format(boxDT, "yyyyMMddHHmmss")
    End Function

    '更新日timestamp YYYYMMDDHHMMSS
    Public Function GetFileTimeStampUpdateDT(strFileName As String) As String
        Dim boxDT As DateTime = IO.File.GetLastWriteTime(strFileName)
        Return Format(boxDT, "yyyyMMddHHmmss")
    End Function

    'アクセス日timestamp YYYYMMDDHHMMSS
    Public Function GetFileTimeStampAccessedDT(strFileName As String) As String
        Dim boxDT As DateTime = IO.File.GetLastAccessTime(strFileName)
        Return Format(boxDT, "yyyyMMddHHmmss")
    End Function

    'CombBoxの先頭にStrAdd追加する
    Public Sub ComboFirstAdd(ObjName As ComboBox, StrAddText As String)
        ' When a duplicate exists, ComboAddCheckOk has already selected it, and ComboLastUseFirst
        ' then moves that selected item to the top.
        If ComboAddCheckOk(ObjName, StrAddText) Then

            ObjName.Items.Add(StrAddText)
            'コンボボックスにテキストが既にある時は先頭の前に追加する時は後ろから前の順番に移動する
            For indx As Int64 = ObjName.Items.Count To 2 Step -1
                ObjName.Items.Item(indx - 1) = ObjName.Items.Item(indx - 2)
            Next
            ObjName.Items.Item(0) = StrAddText
            ObjName.SelectedIndex = 0
        Else
            ComboLastUseFirst(ObjName)
        End If
    End Sub

    'Add時の重複テキストを除く,除いた時は重複した選択text（SelectedIndex）を移動するか？
    Public Sub ComboLastUseFirst(ObjName As ComboBox)
        Dim StrBoxText As String

        'Listからの使用なら
        If ObjName.SelectedIndex = -1 Then
            ' With no selection, item 0 is used, and the shifting loop below does not run because
            ' it would count down from -1 to 1.
            StrBoxText = ObjName.Items(0)
        Else
            StrBoxText = ObjName.Items(ObjName.SelectedIndex)
        End If

        'コンボボックスにテキストが既にある時は先頭の前に追加する時は後ろから前の順番に移動する
        For indx As Int64 = ObjName.SelectedIndex To 1 Step -1
            ObjName.Items.Item(indx) = ObjName.Items.Item(indx - 1)
        Next
        ObjName.Items.Item(0) = StrBoxText
        ObjName.SelectedIndex = 0

    End Sub

    'Add時の重複テキストがあるか否かをcheck
    Public Function ComboAddCheckOk(ObjName As ComboBox, StrAddText As String) As Boolean
        Dim BoolReturns As Boolean
        BoolReturns = True
        'コンボボックスにテキストが既にある時は先頭の前に追加する時は後ろから前の順番に移動する
        For indx As Int64 = ObjName.Items.Count To 1 Step -1
            ' Items are Objects, so this equality is late-bound and matches only an exact,
            ' case-sensitive text.
            If ObjName.Items.Item(indx - 1) = StrAddText Then
                BoolReturns = False
                ' Besides returning False, a match selects that item, which ComboFirstAdd relies
                ' on. Scanning from the end means the highest-index duplicate is the one selected.
                ObjName.SelectedIndex = indx - 1
                Exit For
            End If
        Next

        Return BoolReturns

    End Function

    '    Wipe out（画面が画面右から消える）
    Public Sub WipeOutFormR2L(frmObj As Form)
        Dim i As Long
        Dim objWidth As Long
        objWidth = frmObj.Width
        ' The form narrows in 5-pixel steps with a repaint each time, then gets its original width
        ' back, so the effect ends with the form at full size.
        For i = frmObj.Width To 1 Step -5
            frmObj.Width = i
            frmObj.Refresh()
            Application.DoEvents()
        Next
        frmObj.Width = objWidth
    End Sub
    '    Wipe in（画面が画面左から現れる）
    Public Sub WipeInFormL2R(frmObj As Form)
        Dim i As Long
        Dim objWidth As Long
        objWidth = frmObj.Width
        ' VB evaluates a For loop's upper bound once, so the original width limits this loop even
        ' though Width changes inside it.
        For i = 1 To frmObj.Width Step 5
            frmObj.Width = i
            frmObj.Refresh()
            Application.DoEvents()
        Next
        frmObj.Width = objWidth
    End Sub

    '    Blind（画面が下から上へ消える）
    Public Sub WipeOutFormD2U(frmObj As Form)
        Dim i As Long
        Dim objHeight As Long
        objHeight = frmObj.Height
        ' Shrinks the height in 5-pixel steps and then restores it, like the width wipe above.
        For i = frmObj.Height To 1 Step -5
            frmObj.Height = i
            frmObj.Refresh()
            Application.DoEvents()
        Next
        frmObj.Height = objHeight
    End Sub

    ''' <summary>
    ''' The step count scales with the larger side. For example, at 600 px wide, intOrgMax = 30 ×
    ''' 300/600 = 15 steps, WidthCenter = 40 px per step, and ConFadeOpacity = 10 × 15/30 = 5. The
    ''' form shrinks toward its centre, fading only in the last steps, and is not restored
    ''' afterwards.
    ''' </summary>
    Public Sub WipeOutFormWide2Center(frmObj As Form)
        Const ConOrgMax As Long = 30
        Dim ConFadeOpacity As Long = 10
        Dim intLoop As Long
        Dim objWidth As Long
        Dim objHeight As Long
        Dim objOrgX As Long
        Dim objOrgY As Long
        Dim intOrgMax As Long
        Dim WidthCenter As Long
        Dim HeightCenter As Long

        objOrgX = frmObj.Left
        objWidth = frmObj.Width
        objOrgY = frmObj.Top
        objHeight = frmObj.Height
        If objWidth > objHeight Then
            ' Larger forms get fewer steps. At 1200 px wide, 30 × 300 / 1200 = 7.5, which rounds
            ' to 8 steps when stored in the Long.
            intOrgMax = ConOrgMax * (300 / objWidth) 'x300/30xxx
            ' The fade threshold scales with the step count: with 8 steps, 10 × 8 / 30 ≈ 2.67,
            ' stored as 3.
            ConFadeOpacity = ConFadeOpacity * intOrgMax / ConOrgMax
        Else
            intOrgMax = ConOrgMax * (300 / objHeight) 'x300/30xxx
            ConFadeOpacity = ConFadeOpacity * intOrgMax / ConOrgMax
        End If
        ' The size of one step. At 1200 px with 8 steps, each step is 150 px, so step 8 restores
        ' the full width.
        WidthCenter = objWidth / intOrgMax
        HeightCenter = objHeight / intOrgMax
        For intLoop = intOrgMax To 1 Step -1
            ' Only steps below the threshold fade. With a threshold of 5, steps 4 to 1 give
            ' opacity 0.8, 0.6, 0.4 and 0.2, and higher steps stay fully opaque.
            If intLoop < ConFadeOpacity Then
                frmObj.Opacity = 0
                frmObj.Opacity = intLoop * (1 / ConFadeOpacity)
                frmObj.Refresh()
            Else
                frmObj.Opacity = 1
                frmObj.Refresh()
            End If
            frmObj.Width = WidthCenter * intLoop
            frmObj.Height = HeightCenter * intLoop
            ' Subtracting half the current width from the original centre keeps the form centred
            ' while it shrinks.
            frmObj.Left = objOrgX + (objWidth / 2) - (WidthCenter * intLoop / 2)
            frmObj.Top = objOrgY + (objHeight / 2) - (HeightCenter * intLoop / 2)
            Application.DoEvents()
            frmObj.Refresh()
        Next

    End Sub
    ''' <summary>
    ''' Grows from the centre to about 1.3 times the scaled size (intOrgMax × ConFadeWideCenter),
    ''' then shrinks back to intOrgMax steps. With the 600 px example, that ends at 40 × 15 = 600
    ''' px.
    ''' </summary>
    Public Sub WipeOutFormCenter2Wide(frmObj As Form)
        Const ConOrgMax As Long = 30
        Dim ConFadeOpacity As Long = 10
        Dim ConFadeWideCenter As Double = 1.3
        Dim intLoop As Long
        Dim objWidth As Long
        Dim objHeight As Long
        Dim objOrgX As Long
        Dim objOrgY As Long
        Dim intOrgMax As Long
        Dim WidthCenter As Long
        Dim HeightCenter As Long


        objOrgX = frmObj.Left
        objWidth = frmObj.Width
        objOrgY = frmObj.Top
        objHeight = frmObj.Height
        If objWidth > objHeight Then
            intOrgMax = ConOrgMax * (300 / objWidth) 'x300/30xxx
            ConFadeOpacity = ConFadeOpacity * intOrgMax / ConOrgMax
        Else
            intOrgMax = ConOrgMax * (300 / objHeight) 'x300/30xxx
            ConFadeOpacity = ConFadeOpacity * intOrgMax / ConOrgMax
        End If

        WidthCenter = objWidth / intOrgMax
        HeightCenter = objHeight / intOrgMax
        ' The Double upper bound is converted to the Long loop type: 15 × 1.3 = 19.5 becomes 20,
        ' so with the 600 px example the form grows to 40 × 20 = 800 px.
        For intLoop = 1 To intOrgMax * ConFadeWideCenter
            ' In the growth loop the opacity rises over the first steps: with a threshold of 5,
            ' steps 1 to 4 give 0.2 to 0.8, and every later step is fully opaque.
            If intLoop < ConFadeOpacity Then
                frmObj.Opacity = 0
                frmObj.Opacity = intLoop * (1 / ConFadeOpacity)
                frmObj.Refresh()
            Else
                frmObj.Opacity = 1
                frmObj.Refresh()
            End If
            frmObj.Width = WidthCenter * intLoop
            frmObj.Height = HeightCenter * intLoop
            frmObj.Left = objOrgX + (objWidth / 2) - (WidthCenter * intLoop / 2)
            frmObj.Top = objOrgY + (objHeight / 2) - (HeightCenter * intLoop / 2)
            Application.DoEvents()
            frmObj.Refresh()
        Next
        ' Shrinks back from the enlarged size to intOrgMax steps (from 20 to 15 in the example)
        ' without touching opacity.
        For intLoop = intOrgMax * ConFadeWideCenter To intOrgMax Step -1
            frmObj.Width = WidthCenter * intLoop
            frmObj.Height = HeightCenter * intLoop
            frmObj.Left = objOrgX + (objWidth / 2) - (WidthCenter * intLoop / 2)
            frmObj.Top = objOrgY + (objHeight / 2) - (HeightCenter * intLoop / 2)
            Application.DoEvents()
            frmObj.Refresh()
        Next

    End Sub

    '含む
    Public Function HasString(target As String, word As String) As Boolean
        ' An empty word returns False, whereas IndexOf("") would report a match at 0.
        If word = "" Then
            Return False
        End If
        ' String.IndexOf(String) compares using the current culture and is case-sensitive.
        If target.IndexOf(word) >= 0 Then
            Return True
        Else
            Return False
        End If
    End Function

End Module
