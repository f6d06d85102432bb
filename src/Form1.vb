''' <summary>
''' Collects hash or magnet text from the clipboard and from typing into TextBoxHash, then hands it
''' to Form2. The form joins the Windows clipboard viewer chain through NewViewer, and WndProc
''' appends each regM match from new clipboard text as its own CRLF-ended line. TextChanged turns
''' bare LFs into CRLF and drops a caret line that repeats another line. Two shared flags link the
''' handlers: CommonInfo.isView gates capture and is cleared while the box has focus, and
''' CommonInfo.isWndShows suppresses the TextChanged clean-up and keeps capture paused while Form2
''' opens.
''' </summary>
Public Class Form1

    '声明 Windows API 函数（剪切板查看器要求）
    Declare Auto Function SetClipboardViewer Lib "user32" (ByVal HWnd As IntPtr) As IntPtr
    Declare Auto Function ChangeClipboardChain Lib "user32" (ByVal HWnd As IntPtr, ByVal HWndNext As IntPtr) As Boolean
    Declare Auto Function SendMessage Lib "User32" (ByVal HWnd As IntPtr, ByVal Msg As Int32, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Int64
    '剪切板查看器新增和移除，如果查看器链中的第一个窗口被销毁，
    '应用程序必须从查看器链中移除自己，并保存另一个返回值
    Public Sub NewViewer(watch As Boolean)
        ' On register, the returned handle is the next window in the chain, which WndProc forwards
        ' to. On unregister, capture stops first, the form leaves the chain, and WM_CHANGECBCHAIN
        ' goes to the stored next window.
        If watch = True Then
            '获取下一个查看器的句柄
            CommonInfo.mNextClipBoardViewerHWnd = SetClipboardViewer(Me.Handle)
            CommonInfo.isView = True
        Else
            CommonInfo.isView = False
            ChangeClipboardChain(Me.Handle, CommonInfo.mNextClipBoardViewerHWnd)
            SendMessage(CommonInfo.mNextClipBoardViewerHWnd, CommonInfo.WM_CHANGECBCHAIN, Me.Handle, CommonInfo.mNextClipBoardViewerHWnd)
        End If
    End Sub

#Region "窗体样式事件"
    Private Sub ToolStripButtonOnTop_Click(sender As Object, e As EventArgs) Handles ToolStripButtonOnTop.Click
        Me.TopMost = Me.ToolStripButtonOnTop.Checked
    End Sub

    Private Sub ToolStripButtonClipboard_Click(sender As Object, e As EventArgs) Handles ToolStripButtonClipboard.Click
        Call NewViewer(Me.ToolStripButtonClipboard.Checked)
    End Sub

    Private Sub TextBoxHash_GotFocus(sender As Object, e As EventArgs) Handles TextBoxHash.GotFocus
        If Me.ToolStripButtonClipboard.Checked = True Then
            ' Typing pauses capture so clipboard text isn't appended mid-edit; LostFocus resumes
            ' it.
            CommonInfo.isView = False
        End If
    End Sub

    Private Sub TextBoxHash_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBoxHash.KeyDown
        If e.KeyCode = Keys.A And e.Control = True Then
            TextBoxHash.SelectAll()
        End If
        ' Lines end in CRLF, as the duplicate and blank-line removal count on; Mono types a bare LF.
        If e.KeyCode = Keys.Enter Then
            ' Setting SelectedText replaces any selection and leaves the caret after the new
            ' break.
            TextBoxHash.SelectedText = vbCrLf
            e.SuppressKeyPress = True
        End If
    End Sub
    Private Sub TextBoxHash_LostFocus(sender As Object, e As EventArgs) Handles TextBoxHash.LostFocus
        ' The box also loses focus when the 转换 window opens, and capture stays paused while it shows.
        If Me.ToolStripButtonClipboard.Checked = True And CommonInfo.isWndShows = False Then
            CommonInfo.isView = True
        End If
    End Sub

    Private Sub TextBoxHash_TextChanged(sender As Object, e As EventArgs) Handles TextBoxHash.TextChanged
        If Me.TextBoxHash.TextLength > 0 Then
            If Me.ToolStripButtonToMagnet.Enabled = False Then
                Me.ToolStripButtonToMagnet.Enabled = True
            End If
            If CommonInfo.isWndShows = False Then
                ' Pasted lines may end in a bare LF, but the removals below and in
                ' ToolStripButtonToMagnet_Click take each line break as CRLF, so make them CRLF first,
                ' with no removal during the change and the caret kept where it was.
                If Me.TextBoxHash.Text.Replace(vbCrLf, "").Contains(vbLf) Then
                    ' Works out where the caret lands after normalising, from the text before it:
                    ' prefix "a" + LF + "b" becomes "a" + CRLF + "b", so the caret moves from 3 to
                    ' 4.
                    CommonInfo.m = Me.TextBoxHash.Text.Substring(0, Me.TextBoxHash.SelectionStart).Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf).Length
                    ' Assigning Text raises TextChanged again; the flag makes that nested call
                    ' skip this block.
                    CommonInfo.isWndShows = True
                    Me.TextBoxHash.Text = Me.TextBoxHash.Text.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
                    CommonInfo.isWndShows = False
                    Me.TextBoxHash.Select(CommonInfo.m, 0)
                End If
                ' Compares the caret's line, as given by LineFromCharIndex, with every other line,
                ' ignoring case and surrounding spaces.
                For CommonInfo.i = 0 To Me.TextBoxHash.Lines.Length - 1
                    CommonInfo.m = LineFromCharIndex(Me.TextBoxHash, Me.TextBoxHash.SelectionStart)
                    If CommonInfo.i <> CommonInfo.m Then
                        CommonInfo.CaretLine = Me.TextBoxHash.Lines(CommonInfo.m).Trim.ToUpper
                        CommonInfo.OtherLine = Me.TextBoxHash.Lines(CommonInfo.i).Trim.ToUpper
                        If CommonInfo.CaretLine = CommonInfo.OtherLine And CommonInfo.CaretLine.Length > 0 Then
                            If CommonInfo.m > 0 Then
                                Me.TextBoxHash.Select(Me.TextBoxHash.GetFirstCharIndexFromLine(CommonInfo.m) - 2, Me.TextBoxHash.Lines(CommonInfo.m).Length + 2)
                            Else
                                ' On the first line there is no break before it, so the CRLF after
                                ' it goes instead.
                                Me.TextBoxHash.Select(Me.TextBoxHash.GetFirstCharIndexFromLine(CommonInfo.m), Me.TextBoxHash.Lines(CommonInfo.m).Length + 2)
                            End If
                            ' This edit raises TextChanged again, which checks the new caret line,
                            ' so Exit For stops this pass after one removal.
                            Me.TextBoxHash.SelectedText = ""
                            Exit For
                        End If
                    End If
                Next
            End If
        Else
            If Me.ToolStripButtonToMagnet.Enabled = True Then
                Me.ToolStripButtonToMagnet.Enabled = False
            End If
        End If
        Me.TextBoxHash.ScrollToCaret()
    End Sub

    Private Sub ToolStripButtonToMagnet_Click(sender As Object, e As EventArgs) Handles ToolStripButtonToMagnet.Click
        CommonInfo.isView = False
        ' Keeps capture paused while Form2 shows and stops TextChanged from editing the box during
        ' the clean-up.
        CommonInfo.isWndShows = True
        Do
            If Me.TextBoxHash.Lines.Length > 0 Then
                Try
                    ' The upper bound is fixed at the starting line count, so after any deletion
                    ' the last index overruns Lines and throws; the Catch then rescans, and the
                    ' loop ends only after a pass that deletes nothing.
                    For CommonInfo.i = 0 To Me.TextBoxHash.Lines.Length - 1
                        If Me.TextBoxHash.Lines(CommonInfo.i) = "" Then
                            If CommonInfo.i > 0 Then
                                ' An empty line after the first is removed by deleting the CRLF
                                ' before it.
                                Me.TextBoxHash.Select(Me.TextBoxHash.GetFirstCharIndexFromLine(CommonInfo.i) - 2, 2)
                                Me.TextBoxHash.SelectedText = ""
                            Else
                                Me.TextBoxHash.Select(Me.TextBoxHash.GetFirstCharIndexFromLine(CommonInfo.i), 2)
                                Me.TextBoxHash.SelectedText = ""
                            End If
                        End If
                    Next
                Catch ex As Exception
                    Continue Do
                End Try
                Exit Do
            Else
                Exit Do
            End If
        Loop
        If Me.TextBoxHash.Text.Length > 0 Then
            ' Form2 opens only if something besides blank lines is left.
            Form2.ShowDialog(Me)
        End If
    End Sub

    Private Sub ToolStripButtonAbout_Click(sender As Object, e As EventArgs) Handles ToolStripButtonAbout.Click
        MessageBox.Show("版本:" + Application.ProductVersion + vbCrLf + vbCrLf +
        "用于把磁力链接的Hash码补完成完整的磁力链接，以及通过Hash或磁力链获取种子(需要链接网络)。" + vbCrLf + vbCrLf +
        "Email: author@mail.example", "关于", MessageBoxButtons.OK)
    End Sub
#End Region
    Private Sub Form1_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If Me.ToolStripButtonClipboard.Checked = True Then
            ' Leaves the clipboard chain so Windows doesn't keep sending messages to a closed
            ' window.
            Call NewViewer(False)
        End If
    End Sub
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Form2's TextBoxPath defaults to the program's folder, ending in a backslash.
        Form2.TextBoxPath.Text = Application.StartupPath + "\"
        Me.ToolStripButtonToMagnet.Enabled = False
    End Sub
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            Case CommonInfo.WM_DRAWCLIPBOARD
                ' The message goes on to the next viewer before anything else, so the rest of the
                ' chain still sees every change.
                SendMessage(CommonInfo.mNextClipBoardViewerHWnd, m.Msg, m.WParam, m.LParam)
                '判断是否允许把剪贴板内容转换到接收控件
                If Clipboard.ContainsText = True And CommonInfo.isView = True Then
                    '获取剪贴板内容
                    If CommonInfo.Temp <> Clipboard.GetText Then
                        ' Temp stores the last captured text, so the same clipboard content is not
                        ' appended twice.
                        CommonInfo.Temp = Clipboard.GetText
                        CommonInfo.CBCTemp = CommonInfo.regM.Matches(CommonInfo.Temp)
                        For Each CommonInfo.CBTemp In CommonInfo.CBCTemp
                            CommonInfo.CBText = CommonInfo.CBTemp.Value.Replace("&", "")
                            If Me.TextBoxHash.TextLength > 0 Then
                                ' Starts each match on a new line unless the box already ends in a
                                ' line break.
                                If Me.TextBoxHash.Text(Me.TextBoxHash.TextLength - 1) <> vbLf Then
                                    Me.TextBoxHash.AppendText(vbCrLf)
                                End If
                            End If
                            Me.TextBoxHash.AppendText(CommonInfo.CBText)
                        Next
                    End If
                End If
            Case CommonInfo.WM_CHANGECBCHAIN
                '判断是否为第一个查看器窗口的句柄：
                If m.WParam = CommonInfo.mNextClipBoardViewerHWnd Then
                    ' The window leaving is our next one, so its successor from lParam takes its
                    ' place; otherwise the notice passes down the chain.
                    CommonInfo.mNextClipBoardViewerHWnd = m.LParam
                Else
                    SendMessage(CommonInfo.mNextClipBoardViewerHWnd, m.Msg, m.WParam, m.LParam)
                End If
        End Select
        MyBase.WndProc(m)
    End Sub
End Class
