' Forms and the module's FTP fields are shared, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' These tests call the module's functions unqualified and share one FtpServerFixture.
''' </summary>
Public Class ModuleAWCommonLibTests
    Implements IClassFixture(Of FtpServerFixture)

    Private ReadOnly ftp As FtpServerFixture

    Public Sub New(ftp As FtpServerFixture)
        Me.ftp = ftp
    End Sub

    <Fact>
    Public Sub DatedFoldersAreMadeUnderTheFolderAndTheLogAppendsLines()
        Dim root = FtpServerFixture.NewTempFolder()
        ' Every expected folder name below is formatted from this one reading of the clock.
        Dim now = DateTime.Now
        Dim baseName = FolderNameAddYenmark(root)

        ' VB strings don't escape backslashes, so the format holds \\, an escaped literal
        ' backslash; for 14 Dec 2026 this gives base & "2026\20261214\".
        Assert.Equal(baseName & now.ToString("yyyy\\yyyyMMdd") & "\", MakeFolderYearDate(root))
        Assert.True(Directory.Exists(Path.Combine(root, now.ToString("yyyy"), now.ToString("yyyyMMdd"))))
        Dim yearDateTime = MakeFolderYearDateTime(root)
        ' Only the prefix down to the minute is checked, and the returned folder must exist.
        Assert.StartsWith(baseName & now.ToString("yyyy\\yyyyMMdd\\yyyyMMddHHmm"), yearDateTime)
        Assert.True(Directory.Exists(yearDateTime))
        Assert.Equal(baseName & now.ToString("yyyyMMdd") & "\", MakeFolderDate(root))
        Assert.True(Directory.Exists(Path.Combine(root, now.ToString("yyyyMMdd"))))
        Assert.Equal(baseName & now.ToString("yyyyMMddHHmm") & "\", MakeFolderDateTime(root))
        Assert.True(Directory.Exists(Path.Combine(root, now.ToString("yyyyMMddHHmm"))))

        Dim log = Path.Combine(root, "app.log")
        LogfileOutput("first", log)
        LogfileOutput("second", log)
        Dim lines = File.ReadAllLines(log)
        Assert.Equal(2, lines.Length)
        ' Each line is 14 timestamp digits, a space and the message; two lines after two calls
        ' show the file is appended to.
        Assert.Matches("^\d{14} first$", lines(0))
        Assert.Matches("^\d{14} second$", lines(1))
    End Sub

    <Fact>
    Public Sub DateAndTimeStringsConvertAndShortInputGivesEmpty()
        ' The converters take fixed-width digit strings; a wrong length such as the seven digits
        ' of "2026121" gives an empty string.
        Assert.Equal("2026/12/14", ValToDate("20261214"))
        Assert.Equal("", ValToDate("2026121"))
        Assert.Equal("20261214", DateToVal("2026/12/14"))
        Assert.Equal("", DateToVal("2026/12/1"))
        Assert.Equal("12:34:56", ValToTime("123456"))
        Assert.Equal("", ValToTime("12345"))
        Assert.Equal("123456", TimeToVal("12:34:56"))
        Assert.Equal("", TimeToVal("12:34:5"))
        ' In "030612" the first two digits become the years and the next two the months; the last
        ' two don't appear in the result.
        Assert.Equal("03歳06か月", Val2ExamAge("030612"))
        Assert.Equal("", Val2ExamAge("03061"))

        Dim stamped = Path.Combine(FtpServerFixture.NewTempFolder(), "stamped.txt")
        File.WriteAllText(stamped, "x")
        ' A fixed last-write time lets both results be exact: date only, and date with time to the
        ' second.
        File.SetLastWriteTime(stamped, New DateTime(2025, 3, 4, 5, 6, 7))
        Assert.Equal("20250304", GetFileTimeStampUpdate(stamped))
        Assert.Equal("20250304050607", GetFileTimeStampUpdateDT(stamped))
    End Sub

    <Fact>
    Public Sub PathsAndNames()
        ' A backslash is added only when the text doesn't already end with one.
        Assert.Equal("C:\", FolderNameAddYenmark("C:"))
        Assert.Equal("C:\a\", FolderNameAddYenmark("C:\a\"))
        Assert.True(HasString("abc", "b"))
        Assert.False(HasString("abc", "x"))
        ' An empty search text counts as not found.
        Assert.False(HasString("abc", ""))

        Dim folder = FtpServerFixture.NewTempFolder()
        Dim file1 = Path.Combine(folder, "f.txt")
        File.WriteAllText(file1, "x")
        Assert.Equal(FileSystemType.File, GetFileSystemType(file1))
        Assert.Equal(FileSystemType.Directory, GetFileSystemType(folder))
        Assert.Equal(FileSystemType.None, GetFileSystemType(Path.Combine(folder, "missing")))

        Assert.Equal("00:11:22:33:44:55", MacAddressToView("001122334455"))
        Assert.Equal("127.0.0.1", GetHostNameToIPAddress("localhost"))
        Assert.Equal("localhost", GetIPAddressToHostName("127.0.0.1"))
    End Sub

    <Fact>
    Public Sub FileAssociationIsMadeFoundAndDeleted()
        ' A random suffix keeps the extension from matching one left by an earlier run or one
        ' already registered.
        Dim extension = ".bravetor" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim executable = "/opt/some tool/viewer.exe"

        MakeExtRelation(extension, executable, "", "BraveTor test file", "Open")
        ' The lookup goes by the extension of the name only; no such file needs to exist.
        Assert.Equal(executable, GetExtApPath("/tmp/file" & extension).Trim())

        DelExtRelation(extension)
        Assert.Equal("", GetExtApPath("/tmp/file" & extension))
        ' Deleting removes the extension's key from ClassesRoot itself.
        Assert.Null(Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(extension))
        ' A name with no extension finds no program.
        Assert.Equal("", GetExtApPath("/tmp/file"))
    End Sub

    <Fact>
    Public Sub FtpAndHttpTransfersKeepTheBytes()
        ' The module's shared fields are set directly; the FTP names below, such as box/up.bin,
        ' are given relative to them.
        pstrAWHFTFTPBaseSite = "ftp://127.0.0.1:" & ftp.Port
        pstrAWHFTFTPBaseFolder = "/"
        pstrAWHFTLocalBaseFolder = ""
        pstrAWHFTUserid = ftp.User
        pstrAWHFTPasswd = ftp.Password
        Dim local = FtpServerFixture.NewTempFolder()
        ' The upper bound 20000 makes 20001 bytes, and seed 1 gives the same content each run.
        Dim data(20000) As Byte
        Call New Random(1).NextBytes(data)
        Dim source = Path.Combine(local, "up.bin")
        File.WriteAllBytes(source, data)

        FtpMakeFolder("box")
        Assert.True(Directory.Exists(Path.Combine(ftp.Root, "box")))
        FtpFileUpload("box/up.bin", source)
        Assert.Equal(data, File.ReadAllBytes(Path.Combine(ftp.Root, "box", "up.bin")))
        ' FtpRename returns the new name, and the file stays in the box folder.
        Assert.Equal("moved.bin", FtpRename("box/up.bin", "moved.bin"))
        Assert.True(File.Exists(Path.Combine(ftp.Root, "box", "moved.bin")))

        Dim console = Global.System.Console.Out
        Dim listing As New StringWriter()
        ' The listing is written to the console, so Console.Out is swapped for a StringWriter and
        ' restored in Finally even if the call throws.
        Global.System.Console.SetOut(listing)
        Try
            FtpGetFileList("box/")
        Finally
            Global.System.Console.SetOut(console)
        End Try
        Assert.Contains("moved.bin", listing.ToString())

        Dim downloaded = Path.Combine(local, "down.bin")
        FtpFileDownload("box/moved.bin", downloaded)
        Assert.Equal(data, File.ReadAllBytes(downloaded))

        ' A name without a drive is taken from and written to the local base folder
        pstrAWHFTLocalBaseFolder = FolderNameAddYenmark(local)
        FtpFileUpload("box/relative.bin", "up.bin")
        FtpFileDownload("box/relative.bin", "relative.bin")
        Assert.Equal(data, File.ReadAllBytes(Path.Combine(local, "relative.bin")))

        Dim port = FtpServerFixture.FreePort()
        ' Python's http.server serves the local folder so up.bin comes back over HTTP; the process
        ' is killed explicitly because disposing it doesn't stop it.
        Using http = FtpServerFixture.StartServer(port, "-m http.server " & port & " --bind 127.0.0.1 --directory " & local)
            Dim fetched = Path.Combine(local, "http.bin")
            HttpFileDownload("http://127.0.0.1:" & port & "/up.bin", fetched)
            Assert.Equal(data, File.ReadAllBytes(fetched))
            http.Kill()
        End Using
    End Sub

    <Fact>
    Public Sub ComboFirstAddPutsTheTextFirstWithoutDuplicates()
        Using combo As New ComboBox()
            ComboFirstAdd(combo, "a")
            ComboFirstAdd(combo, "b")
            ComboFirstAdd(combo, "c")
            ' Each new text is inserted at index 0.
            Assert.Equal({"c", "b", "a"}, combo.Items.Cast(Of String)())
            ' Adding an existing text moves it to the front instead of adding a second copy, and
            ' selects it.
            ComboFirstAdd(combo, "a")
            Assert.Equal({"a", "c", "b"}, combo.Items.Cast(Of String)())
            Assert.Equal(0, combo.SelectedIndex)
        End Using
    End Sub

    <Fact>
    Public Sub FormEffectsEndAtTheFormsSize()
        ' Each effect runs on a shown form and must leave the size as it found it.
        Using form As New Form() With {.StartPosition = FormStartPosition.Manual, .Size = New Drawing.Size(600, 300)}
            form.Show()
            Dim size = form.Size
            WipeOutFormR2L(form)
            Assert.Equal(size, form.Size)
            WipeInFormL2R(form)
            Assert.Equal(size, form.Size)
            WipeOutFormD2U(form)
            Assert.Equal(size, form.Size)
            WipeOutFormCenter2Wide(form)
            Assert.Equal(size, form.Size)
        End Using
    End Sub

    <Fact>
    Public Sub Hiragana2RomajiSpellsKana()
        ' "S" gives lower case and "L" upper case; a small っ doubles the next consonant.
        Assert.Equal("sakura", Hiragana2Romaji("さくら", "S", 0))
        Assert.Equal("gakkou", Hiragana2Romaji("がっこう", "S", 0))
        Assert.Equal("SAKURA", Hiragana2Romaji("さくら", "L", 0))
        Assert.Equal("shinnbunn", Hiragana2Romaji("しんぶん", "S", 0))
        ' With mode 0 ん is spelt "nn", with mode 1 "n", but before a vowel it stays "nn", as in
        ' "anni".
        Assert.Equal("shinbun", Hiragana2Romaji("しんぶん", "S", 1))
        Assert.Equal("anni", Hiragana2Romaji("あんい", "S", 1))
        Assert.Equal("va", Hiragana2Romaji("う" & ChrW(&H309B) & "ぁ", "S", 0))
        Assert.Equal("kya", Hiragana2Romaji("きゃ", "S", 0))
        Assert.Equal("jyi", Hiragana2Romaji("じぃ", "S", 0))
        ' Empty input gives an empty result.
        Assert.Equal("", Hiragana2Romaji("", "S", 0))
    End Sub
End Class
