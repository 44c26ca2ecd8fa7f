''' <summary>
''' When the timer fires, the form checks connectivity, downloads an executable and an ini file over
''' FTP into the application folder, launches that executable and ends. CommentAdd reports each step
''' as a new line in TextBox1. The downloads run whether or not the connectivity check succeeds.
''' </summary>
Public Class Form1
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim strSrcName As String
        Dim strDstName As String
        Dim strBuf As String

        ' Stopping the timer first keeps a later tick from starting the sequence again.
        Timer1.Stop()

        If IsNetworkConnect() = True Then
            CommentAdd("インターネットに接続できました")
        Else
            CommentAdd("インターネットに接続できませんでした")
        End If

        CommentAdd("ファイルの確認中")

        CommentAdd("ファイルのダウンロード中")
        InitFtp()

        strDstName = GetAppPath() + "\VELLABEXDownloader.exe"
        CommentAdd("ファイルのダウンロード中(1/2)" + strDstName)
        ' The remote path joins the base site, the base folder and the local file name, so local
        ' and remote names match.
        strSrcName = pstrAWHFTFTPBaseSite + pstrAWHFTFTPBaseFolder + System.IO.Path.GetFileName(strDstName)
        FtpFileDownload(strSrcName, strDstName, Nothing, True)
        ' DoEvents lets the form repaint between the blocking steps.
        System.Windows.Forms.Application.DoEvents()

        strDstName = GetAppPath() + "\VELLABEXDownloader.ini"
        CommentAdd("ファイルのダウンロード中(2/2)" + strDstName)
        strSrcName = pstrAWHFTFTPBaseSite + pstrAWHFTFTPBaseFolder + System.IO.Path.GetFileName(strDstName)
        FtpFileDownload(strSrcName, strDstName, Nothing, True)
        System.Windows.Forms.Application.DoEvents()

        System.Windows.Forms.Application.DoEvents()
        CommentAdd("ファイルのダウンロード完了")
        strBuf = GetAppPath() + "\VELLABEXDownloader.exe"
        CommentAdd("プログラム実行 : " + strBuf)
        ' End exits the application right after the launch, so nothing in this form runs
        ' afterwards.
        System.Diagnostics.Process.Start(strBuf)
        End
    End Sub

    Private Sub CommentAdd(ByVal strText As String)
        ' Every message ends with CRLF, so the box shows one message per line.
        Me.TextBox1.Text = Me.TextBox1.Text & strText & vbCrLf

        'スクロール位置を変更する
        Me.TextBox1.SelectionStart = Me.TextBox1.Text.Length
        'テキストボックスにフォーカスを移す
        Me.TextBox1.Focus()
        'キャレットが見える位置までスクロールする
        Me.TextBox1.ScrollToCaret()
        '再表示する
        Me.TextBox1.Refresh()
    End Sub
End Class
