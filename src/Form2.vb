' Converts lines of Form1's hash box between bare 40-character info hashes and magnet links on a
' worker thread. It can also download a .torrent file for each hash from a list of mirrors and
' rename it after the name stored inside. ButtonRun_Click records the last line to process and
' starts ConvertHash on a new thread. ConvertHash touches controls only through Invoke and the
' small delegate and handler pairs: GetUpdate reads each line into shared CommonInfo fields, and
' HashUpdate and txtUpdate write back. BtnUpdate, or ButtonStop_Click when stopped, re-enables the
' controls.
Option Explicit On
Imports System.IO, System.Net, System.Threading, System.Text, System.Text.RegularExpressions

Public Class Form2

#Region "声明变量"
    Private Td As Thread
#End Region

#Region "转换线程函数"
    Private Sub ButtonRun_Click(sender As Object, e As EventArgs) Handles ButtonRun.Click
        ButtonRun.Enabled = False
        GroupBoxAdv.Enabled = False
        ButtonStop.Enabled = True
        ModuleControl.CommonInfo.TextLineEnd = LineFromCharIndex(Form1.TextBoxHash, Form1.TextBoxHash.TextLength - 1)
        TextBoxInfo.Text = Nothing
        ' Td is kept so that both Stop and closing the form can abort the run.
        Td = New Thread(AddressOf ConvertHash)
        Td.Start()
    End Sub
#End Region

#Region "跨线程调用ui函数"
    ''' <summary>
    ''' Each Dg_ delegate pairs with the Sub below it so the worker can run that Sub through Invoke,
    ''' which executes on the UI thread and waits for it to finish.
    ''' </summary>
    Delegate Sub Dg_updateInfo(ByVal str As String)
    Private Sub txtUpdate(ByVal str As String)
        TextBoxInfo.AppendText(str)
    End Sub
    Delegate Sub Dg_updateBtn()
    Private Sub BtnUpdate()
        ButtonRun.Enabled = True
        GroupBoxAdv.Enabled = True
        ButtonStop.Enabled = False
    End Sub
    Delegate Sub Dg_updateHash(ByVal start As Integer, ByVal length As Integer, ByVal hash As String)
    ''' <summary>
    ''' Replaces the whole original line, found by start and length from GetUpdate, with the magnet
    ''' prefix and the hash; the new text has no line break, so later line numbers are unchanged.
    ''' </summary>
    Private Sub HashUpdate(ByVal start As Integer, ByVal length As Integer, ByVal hash As String)
        Form1.TextBoxHash.Select(start, length)
        Form1.TextBoxHash.SelectedText = "magnet:?xt=urn:btih:" & hash
    End Sub
    Delegate Sub Dg_Get(ByVal i As Integer)
    Private Sub GetUpdate(ByVal i As Integer)
        ' Results go through shared fields because Invoke with a Sub returns nothing. LineLength is
        ' the untrimmed length, so the replacement covers the whole line, padding included.
        ModuleControl.CommonInfo.Temp = Form1.TextBoxHash.Lines(i).Trim.ToUpper
        ModuleControl.CommonInfo.LineStart = Form1.TextBoxHash.GetFirstCharIndexFromLine(i)
        ModuleControl.CommonInfo.LineLength = Form1.TextBoxHash.Lines(i).Length
    End Sub
#End Region

#Region "转换函数"
    Private Sub ConvertHash()
        ' Controls belong to the UI thread, so the folder is fetched through Invoke once at the
        ' start, and edits made during the run don't change where files go.
        Dim Path As String = Invoke(New Func(Of String)(Function() TextBoxPath.Text))
        Dim updateinfo As New Dg_updateInfo(AddressOf txtUpdate)
        Using wc As New WebClient
            Dim sr As StreamReader
            Dim t, name As String
            Dim lineIndex As Integer
            Dim mirror As Byte
            Dim hashMatch As Match
            For lineIndex = 0 To ModuleControl.CommonInfo.TextLineEnd
                ' Re-read on every pass rather than cached up front, because HashUpdate lengthens
                ' earlier lines and shifts the character offsets of later ones. Invoke waits, so
                ' Temp, LineStart and LineLength are set before they are used below.
                Invoke(New Dg_Get(AddressOf GetUpdate), lineIndex)
                Invoke(updateinfo, (lineIndex + 1) & ". " & ModuleControl.CommonInfo.Temp & vbCrLf)
                hashMatch = ModuleControl.CommonInfo.regM.Match(ModuleControl.CommonInfo.Temp)
                ' The match must start at the first character. A bare 40-character hash matches
                ' the second alternative with length 40; "magnet:?xt=urn:btih:" plus 40 characters
                ' gives 60, and with a trailing "&" it gives 61.
                If hashMatch.Success And hashMatch.Index = 0 Then
                    ' Accepted forms: the whole line is exactly a 40- or 60-character match, or a
                    ' 61-character match followed by more than three characters (Temp length 65 or
                    ' more, e.g. "&DN=X" after the hash). A 41-character string, for example, is
                    ' rejected. Both magnet forms reduce Temp to the 40 characters after the
                    ' 20-character prefix.
                    If hashMatch.Length = ModuleControl.CommonInfo.Temp.Length And hashMatch.Length <> 61 Then
                        If hashMatch.Length = 60 Then
                            ModuleControl.CommonInfo.Temp = hashMatch.Value.Substring(20, 40)
                        End If
                    ElseIf hashMatch.Length = 61 And ModuleControl.CommonInfo.Temp.Length > 64 Then
                        ModuleControl.CommonInfo.Temp = hashMatch.Value.Substring(20, 40)
                    Else
                        GoTo WrongFormat
                    End If
                    ' Only bare hashes are rewritten in the box; magnet lines stay as typed, but
                    ' their hash is still in Temp for the download.
                    If hashMatch.Length = 40 Then
                        Invoke(updateinfo, "转换：补完Hash字串" & vbCrLf)
                        Invoke(New Dg_updateHash(AddressOf HashUpdate), ModuleControl.CommonInfo.LineStart, ModuleControl.CommonInfo.LineLength, ModuleControl.CommonInfo.Temp)
                    Else
                        Invoke(updateinfo, "转换：跳过(字串是磁力链接)" & vbCrLf)
                    End If
                    If CheckBoxGetTorrent.Checked Then
                        wc.Headers.Add(HttpRequestHeader.UserAgent, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/42.0.2311.135 Safari/537.36")
                        Invoke(updateinfo, "获取：尝试获取种子...")
                        ' Mirrors are tried in order, and the loop leaves at the first mirror
                        ' whose download does not throw, whatever the file contains; only an
                        ' exception moves on to the next mirror. An index past the end of Url also
                        ' throws here and counts as a failed mirror.
                        For mirror = 0 To 2
                            Try
                                If mirror = 0 Then
                                    ' The first mirror uses a sharded path: for a hash starting AB
                                    ' and ending EF the URL is Url(0) & "AB/EF/" & hash &
                                    ' ".torrent". The other mirrors append hash and extension
                                    ' straight to the mirror string. Either way the file is first
                                    ' saved under the hash as its name.
                                    wc.DownloadFile(ModuleControl.CommonInfo.Url(mirror) & ModuleControl.CommonInfo.Temp.Substring(0, 2) & "/" & ModuleControl.CommonInfo.Temp.Substring(38, 2) & "/" & ModuleControl.CommonInfo.Temp & ModuleControl.CommonInfo.TorrentExtension, Path & ModuleControl.CommonInfo.Temp & ModuleControl.CommonInfo.TorrentExtension)
                                Else
                                    wc.DownloadFile(ModuleControl.CommonInfo.Url(mirror) & ModuleControl.CommonInfo.Temp & ModuleControl.CommonInfo.TorrentExtension, Path & ModuleControl.CommonInfo.Temp & ModuleControl.CommonInfo.TorrentExtension)
                                End If
                                sr = New StreamReader(Path & ModuleControl.CommonInfo.Temp & ModuleControl.CommonInfo.TorrentExtension)
                                t = sr.ReadLine
                                ' A usable file must begin with a bencoded dictionary whose first
                                ' key is announce; without that header the file is deleted as a
                                ' bad torrent.
                                name = ModuleControl.CommonInfo.regH.Match(t).Value
                                If name <> "" Then
                                    ' The name key may sit on a later line, so lines are scanned
                                    ' until "name<digits>:" turns up, and t then holds the line
                                    ' that contains it.
                                    name = ModuleControl.CommonInfo.regN.Match(t).Value
                                    If name = "" Then
                                        While sr.EndOfStream = False
                                            t = sr.ReadLine
                                            name = ModuleControl.CommonInfo.regN.Match(t).Value
                                            If name <> "" Then
                                                Exit While
                                            End If
                                        End While
                                    End If
                                    sr.Close()
                                    If name <> "" Then
                                        t = t.Substring(t.IndexOf(name) + name.Length)
                                        ' Bencode lengths count bytes, so the text after the token
                                        ' is re-encoded as UTF-8 and that many bytes are decoded.
                                        ' Example: the token "name12:" gives Substring(4, 2) =
                                        ' "12", so the first 12 bytes form the name.
                                        t = Encoding.UTF8.GetString(Encoding.UTF8.GetBytes(t), 0, CShort(name.Substring(4, name.Length - 5)))
                                        ' A file that already has this name wins: the new download
                                        ' is deleted and the mirror loop ends.
                                        If File.Exists(Path & t & ModuleControl.CommonInfo.TorrentExtension) Then
                                            My.Computer.FileSystem.DeleteFile(Path & ModuleControl.CommonInfo.Temp & ModuleControl.CommonInfo.TorrentExtension)
                                            Invoke(updateinfo, "失败(文件已存在)" & vbCrLf & vbCrLf)
                                            Exit For
                                        Else
                                            My.Computer.FileSystem.RenameFile(Path & ModuleControl.CommonInfo.Temp & ModuleControl.CommonInfo.TorrentExtension, t & ModuleControl.CommonInfo.TorrentExtension)
                                            Invoke(updateinfo, "成功" & vbCrLf & "【" & t & "】" & vbCrLf & vbCrLf)
                                            Exit For
                                        End If
                                    End If
                                Else
                                    sr.Close()
                                End If
                                ' Reached when either the header or the name key is missing.
                                My.Computer.FileSystem.DeleteFile(Path & ModuleControl.CommonInfo.Temp & ModuleControl.CommonInfo.TorrentExtension)
                                Invoke(updateinfo, "失败(种子文件错误)" & vbCrLf & vbCrLf)
                                Exit For
                            Catch ex As Exception
                                ' An empty download throws before the reader is closed, which would
                                ' keep the file open against the next mirror's download.
                                If sr IsNot Nothing Then sr.Close()
                                ' The failure message is written only after the third mirror, so
                                ' earlier failures fall through silently to the next one.
                                If mirror = 2 Then
                                    Try
                                        Invoke(updateinfo, "失败(下载文件错误)" & vbCrLf & vbCrLf)
                                    Catch exa As Exception

                                    End Try
                                End If
                            End Try
                        Next
                    End If
                Else
WrongFormat:
                    Invoke(updateinfo, "错误：不正确的格式" & vbCrLf & vbCrLf)
                End If
            Next
        End Using
        Invoke(updateinfo, "任务完成")
        ' Restores the buttons through the UI thread once every line is done.
        Invoke(New Dg_updateBtn(AddressOf BtnUpdate))
    End Sub
#End Region

#Region "停止线程函数"
    ''' <summary>
    ''' This handler runs on the UI thread, so it re-enables the controls directly instead of going
    ''' through BtnUpdate.
    ''' </summary>
    Private Sub ButtonStop_Click(sender As Object, e As EventArgs) Handles ButtonStop.Click
        Try
            If Td IsNot Nothing AndAlso Td.IsAlive Then
                Td.Abort()
            End If
        Catch ex As Exception
        End Try
        TextBoxInfo.AppendText(vbCrLf & vbCrLf & "任务取消")
        ButtonStop.Enabled = False
        GroupBoxAdv.Enabled = True
        ButtonRun.Enabled = True
    End Sub
#End Region

#Region "Form2事件"
    ''' <summary>
    ''' Sets the shared CommonInfo flags, then ends a running conversion. If Run was never pressed,
    ''' Td is Nothing and the IsAlive check throws, which the empty Catch absorbs.
    ''' </summary>
    Private Sub Form2_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyClass.FormClosing
        If Form1.ToolStripButtonClipboard.Checked = True Then
            ModuleControl.CommonInfo.isView = True
        End If
        ModuleControl.CommonInfo.isWndShows = False
        Try
            If Td.IsAlive Then
                Td.Abort()
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The folder box stays disabled until torrent download is checked, and
    ''' CheckBoxGetTorrent_CheckedChanged toggles it from then on.
    ''' </summary>
    Private Sub Form2_Load(sender As Object, e As EventArgs) Handles MyClass.Load
        GroupBoxAdv.Enabled = True
        ButtonRun.Enabled = True
        ButtonStop.Enabled = False
        CheckBoxGetTorrent.Checked = False
        TextBoxPath.Enabled = False
        TextBoxInfo.Text = Nothing
    End Sub
#End Region

#Region "其他控件事件"
    Private Sub CheckBoxGetTorrent_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxGetTorrent.CheckedChanged
        If CheckBoxGetTorrent.Checked = True Then
            TextBoxPath.Enabled = True
        Else
            TextBoxPath.Enabled = False
        End If
    End Sub

    Private Sub TextBoxPath_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles TextBoxPath.MouseDoubleClick
        If FolderBrowserDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Dim Path As String = FolderBrowserDialog.SelectedPath
            ' ConvertHash joins Path and file names directly, so the folder must end in "\". A
            ' drive root already does.
            If Path.Chars(Path.Length - 1) <> "\" Then
                Path += "\"
            End If
            TextBoxPath.Text = Path
        End If
    End Sub

    Private Sub TextBoxInfo_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBoxInfo.KeyDown
        If e.KeyCode = Keys.A And e.Control Then
            TextBoxInfo.SelectAll()
        End If
    End Sub
    ''' <summary>
    ''' Double-clicking copies the whole log to the clipboard.
    ''' </summary>
    Private Sub TextBoxInfo_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles TextBoxInfo.MouseDoubleClick
        TextBoxInfo.SelectAll()
        TextBoxInfo.Copy()
    End Sub

#End Region

End Class
