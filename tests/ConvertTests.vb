Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports HashToMagnet.ModuleControl

''' <summary>
''' Each test gets a fresh instance, so every test has its own two temporary folders, and Dispose
''' deletes both.
''' </summary>
Public Class ConvertTests
    Implements IDisposable
    ''' <summary>
    ''' Mirror a keeps files under the first two and last two characters of this hash, so it is
    ''' served from a/01/67/.
    ''' </summary>
    Const Hash = "0123456789ABCDEF0123456789ABCDEF01234567"
    ''' <summary>
    ''' Root of everything the mirror script serves; the a/, b/ and c/ mirror URLs map to its
    ''' subfolders.
    ''' </summary>
    Private ReadOnly served As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    ''' <summary>
    ''' Save path for downloads; tests check its exact file list, so it starts empty.
    ''' </summary>
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    ''' <summary>
    ''' Set only by StartMirror; Dispose kills it when present.
    ''' </summary>
    Private mirror As Process

    <Fact>
    Sub ConvertCompletesBareHashesAndDoubleClickCopiesTheLog()
        Dim magnet = "magnet:?xt=urn:btih:" & New String("B"c, 40)
        ' Mixes lowercase hex, blank lines, LF and CRLF endings, a magnet with a dn parameter and
        ' a line that is no hash.
        OpenConvert("0123456789abcdefABCDEF0123456789abcdef01" & vbLf & vbLf & magnet & vbCrLf & vbCrLf & magnet & "&dn=name" & vbCrLf & "not a hash")
        Try
            Dim info = RunConvert()
            ' The bare hash comes back uppercased and prefixed, blank lines are gone, and the
            ' magnet lines and the invalid line stay as given.
            Assert.Equal({"magnet:?xt=urn:btih:0123456789ABCDEFABCDEF0123456789ABCDEF01", magnet, magnet & "&dn=name", "not a hash"}, OnUi(Function() MainForm.TextBoxHash.Lines))
            ' Split gives one piece more than the number of markers, so this counts exactly two
            ' skipped lines.
            Assert.Equal(2, info.Split({"转换：跳过"}, StringSplitOptions.None).Length - 1)
            ' Numbering counts lines after blanks are dropped, so the invalid line is 4, echoed in
            ' upper case.
            Assert.Contains("4. NOT A HASH" & vbCrLf & "错误：不正确的格式", info)
            OnUi(Sub() RaiseInput(ConvertForm.TextBoxInfo, "OnMouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0)))
            Assert.Equal(info, OnUi(Function() Clipboard.GetText()))
        Finally
            ' The forms are shared default instances, so the window must close even when an
            ' assertion fails.
            CloseConvert()
        End Try
    End Sub

    Private Shared Function Torrent(name As String) As Byte()
        ' The bencode length prefix counts UTF-8 bytes, so "种子 名" gets 10 (three 3-byte characters
        ' and a space).
        Return Encoding.UTF8.GetBytes("d8:announce17:http://127.0.0.1/4:infod6:lengthi1e4:name" & Encoding.UTF8.GetByteCount(name) & ":" & name & "12:piece lengthi16384eee")
    End Function

    Private Sub Serve(file As String, data As Byte())
        Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(served, file)))
        IO.File.WriteAllBytes(Path.Combine(served, file), data)
    End Sub

    ''' <summary>
    ''' Binding port 0 makes the system pick an unused port, which is released so the mirror script
    ''' can bind it.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ''' <summary>Serves the test's folder through stubs/mirror and points the three mirrors at it.</summary>
    Private Sub StartMirror()
        Dim port = FreePort()
        ' Output is redirected so the script's messages stay out of the test output.
        mirror = Process.Start(New ProcessStartInfo("sh", String.Format("""{0}"" ""{1}"" {2}", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "mirror"), served, port)) With {.UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True})
        Dim base = "http://127.0.0.1:" & port & "/"
        CommonInfo.Url = {base & "a/", base & "b/", base & "c/"}
        ' Polls for up to about 10 seconds, 100 tries 100 ms apart, until the script accepts
        ' connections.
        For attempt = 1 To 100
            Try
                Using New TcpClient("127.0.0.1", port)
                End Using
                Return
            Catch ex As SocketException
                Thread.Sleep(100)
            End Try
        Next
    End Sub

    Private Sub OpenForDownload(lines As String)
        OpenConvert(lines)
        OnUi(Sub()
                 ConvertForm.CheckBoxGetTorrent.Checked = True
                 ' Download mode needs a save path; this one ends in a backslash.
                 ConvertForm.TextBoxPath.Text = folder & "\"
             End Sub)
    End Sub

    Private Function Download(lines As String) As String
        OpenForDownload(lines)
        Try
            Return RunConvert()
        Finally
            CloseConvert()
        End Try
    End Function

    <Fact>
    Sub DownloadSavesTheTorrentUnderItsName()
        StartMirror()
        Dim data = Torrent("种子 名")
        Serve("a/01/67/" & Hash & ".torrent", data)
        Dim emptyOnFirst = New String("E"c, 40)
        ' Mirror a answers with an empty file for this hash, and only mirror b has the torrent, so
        ' success needs the fallback to b.
        Serve("a/EE/EE/" & emptyOnFirst & ".torrent", {})
        Serve("b/" & emptyOnFirst & ".torrent", Torrent("second"))
        Dim info = Download(Hash & vbCrLf & emptyOnFirst)
        Assert.Contains("成功" & vbCrLf & "【种子 名】", info)
        Assert.Contains("成功" & vbCrLf & "【second】", info)
        ' Files are named after the torrent's name, not the hash; ordinal order puts "second"
        ' first.
        Assert.Equal({Path.Combine(folder, "second.torrent"), Path.Combine(folder, "种子 名.torrent")}, Directory.GetFiles(folder).OrderBy(Function(f) f, StringComparer.Ordinal))
        Assert.Equal(data, IO.File.ReadAllBytes(Path.Combine(folder, "种子 名.torrent")))
    End Sub

    <Fact>
    Sub DownloadErrorsAreReportedAndTheDownloadRemoved()
        StartMirror()
        Dim notTorrent = New String("A"c, 40)
        Serve("a/01/67/" & Hash & ".torrent", Torrent("exists"))
        ' Hash resolves to "exists", and a file with that name is already there, so saving
        ' collides.
        IO.File.WriteAllText(Path.Combine(folder, "exists.torrent"), "kept")
        Serve("b/" & notTorrent & ".torrent", Encoding.UTF8.GetBytes("<html>not a torrent</html>"))
        ' The F hash is served nowhere; the three failures must be logged in input order.
        Dim info = Download(Hash & vbCrLf & notTorrent & vbCrLf & New String("F"c, 40))
        Dim exists = info.IndexOf("失败(文件已存在)"), wrong = info.IndexOf("失败(种子文件错误)"), missing = info.IndexOf("失败(下载文件错误)")
        ' Once exists is found, each later index has to be larger, so all three markers must be
        ' present.
        Assert.True(0 <= exists And exists < wrong And wrong < missing, info)
        ' Nothing from the failed downloads may remain, and the existing file is not overwritten.
        Assert.Equal({Path.Combine(folder, "exists.torrent")}, Directory.GetFiles(folder))
        Assert.Equal("kept", IO.File.ReadAllText(Path.Combine(folder, "exists.torrent")))
    End Sub

    <Fact>
    Sub StopCancelsADownloadThatNeverAnswers()
        ' Started but never accepted, so a request connects and waits forever for an answer.
        Dim silent As New TcpListener(IPAddress.Loopback, 0)
        silent.Start()
        Dim base = "http://127.0.0.1:" & CType(silent.LocalEndpoint, IPEndPoint).Port & "/"
        CommonInfo.Url = {base, base, base}
        OpenForDownload(Hash)
        Try
            OnUi(Sub() ConvertForm.ButtonRun.PerformClick())
            ' The accepted connection proves the request is in flight before Stop is clicked.
            Dim accepted = silent.AcceptTcpClientAsync()
            Assert.True(accepted.Wait(30000), "no connection")
            OnUi(Sub() ConvertForm.ButtonStop.PerformClick())
            Assert.EndsWith("任务取消", OnUi(Function() ConvertForm.TextBoxInfo.Text))
            Assert.True(OnUi(Function() ConvertForm.ButtonRun.Enabled))
            accepted.Result.Close()
        Finally
            CloseConvert()
            silent.Stop()
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If mirror IsNot Nothing Then mirror.Kill()
        Directory.Delete(served, True)
        Directory.Delete(folder, True)
    End Sub
End Class
