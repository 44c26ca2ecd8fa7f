Imports System.Xml.Linq

''' <summary>
''' xUnit builds one FtpServerFixture and shares it among all tests of this class.
''' </summary>
Public Class LauncherTests
    Implements IClassFixture(Of FtpServerFixture)

    Private ReadOnly ftp As FtpServerFixture

    Public Sub New(ftp As FtpServerFixture)
        Me.ftp = ftp
    End Sub

    <Fact>
    Public Sub StartDownloadsBothFilesRunsTheDownloaderAndExits()
        Dim bin = AppDomain.CurrentDomain.BaseDirectory
        ' These bytes are offered on the server and later compared with the copy the program
        ' downloads.
        Dim ini = Text.Encoding.ASCII.GetBytes("[MAIN]" & vbCrLf & "COUNT=0" & vbCrLf)
        File.Copy(Path.Combine(bin, "VELLABEXDownloader.exe"), Path.Combine(ftp.Root, "VELLABEXDownloader.exe"), True)
        File.WriteAllBytes(Path.Combine(ftp.Root, "VELLABEXDownloader.ini"), ini)

        ' A copy of the program beside a copy of its config, pointed at the test's server
        Dim program = FtpServerFixture.NewTempFolder()
        ' The program, its config and the System.*.dll files from the test output are copied, so
        ' the program runs from a folder of its own.
        For Each name In {"BraveTor.exe", "BraveTor.exe.config"}.Concat(Directory.GetFiles(bin, "System.*.dll").Select(AddressOf Path.GetFileName))
            File.Copy(Path.Combine(bin, name), Path.Combine(program, name))
        Next
        Dim config = XDocument.Load(Path.Combine(program, "BraveTor.exe.config"))
        ' Indexes the add elements by their key attribute; ToDictionary throws if a key appears
        ' twice.
        Dim settings = config.Descendants("add").ToDictionary(Function(e) e.Attribute("key").Value)
        settings("pstrAWHFTFTPBaseSite").SetAttributeValue("value", "ftp://127.0.0.1:" & ftp.Port)
        settings("pstrAWHFTUserid").SetAttributeValue("value", ftp.User)
        settings("pstrAWHFTPasswd").SetAttributeValue("value", ftp.Password)
        config.Save(Path.Combine(program, "BraveTor.exe.config"))

        Dim work = FtpServerFixture.NewTempFolder()
        ' The path is quoted so a folder name with spaces stays one argument to mono.
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(program, "BraveTor.exe") & """") With {
            .UseShellExecute = False, .WorkingDirectory = work}
        ' MONO_IOMAP=all makes Mono lenient about backslashes and letter case in paths.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using braveTor = Process.Start(info)
            Assert.True(braveTor.WaitForExit(60000), "BraveTor did not end")
            Assert.Equal(0, braveTor.ExitCode)
        End Using

        ' The downloaded files land beside BraveTor.exe in the program folder, not in the working
        ' folder.
        Assert.Equal(File.ReadAllBytes(Path.Combine(ftp.Root, "VELLABEXDownloader.exe")), File.ReadAllBytes(Path.Combine(program, "VELLABEXDownloader.exe")))
        Assert.Equal(ini, File.ReadAllBytes(Path.Combine(program, "VELLABEXDownloader.ini")))
        ' The stub writes its log in its own working folder, so finding it in work shows it was
        ' started there; the loop waits up to about ten seconds, since it may still be running
        ' after BraveTor exits.
        Dim log = Path.Combine(work, "VELLABEXDownloader.log")
        For tries = 1 To 100
            If File.Exists(log) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Contains("VELLABEXDownloader started", File.ReadAllText(log))
    End Sub
End Class
