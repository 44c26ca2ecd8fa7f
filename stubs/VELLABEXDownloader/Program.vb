' Stand-in for VELLABEXDownloader, the program that BraveTor downloads and starts; it is not part
' of BraveTor. It only appends one line to VELLABEXDownloader.log in its working directory.
Module Program
    Sub Main()
        System.IO.File.AppendAllText("VELLABEXDownloader.log", "VELLABEXDownloader started" & Microsoft.VisualBasic.vbCrLf)
    End Sub
End Module
