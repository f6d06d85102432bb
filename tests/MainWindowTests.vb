Imports System.IO
Imports System.Threading

''' <summary>
''' The launch test runs the program under mono as its own process; the other tests act on the
''' shared forms through Ui.
''' </summary>
Public Class MainWindowTests
    ''' <summary>
    ''' Mixed case, so lines that differ only in case count as duplicates.
    ''' </summary>
    Const Hash = "0123456789abcdef0123456789ABCDEF01234567"

    Private Shared Function WindowsTitledHashToMagnet() As Integer
        Dim info As New ProcessStartInfo("xwininfo", "-root -tree") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using xwininfo = Process.Start(info)
            ' xwininfo lists one window per line, each with its name in quotes.
            Return xwininfo.StandardOutput.ReadToEnd().Split({vbLf}, StringSplitOptions.None).Count(Function(l) l.Contains("""HashToMagnet"""))
        End Using
    End Function

    <Fact>
    Sub StartUnderMonoOpensTheMainWindowAndKeepsRunning()
        ' Counted first, so windows that were already open don't count.
        Dim before = WindowsTitledHashToMagnet()
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "HashToMagnet.exe") & """") With {.UseShellExecute = False}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using program = Process.Start(info)
            Try
                Dim limit = DateTime.Now.AddSeconds(30)
                ' Stops early if the program exits, or after 30 seconds.
                Do Until WindowsTitledHashToMagnet() > before Or program.HasExited Or DateTime.Now > limit
                    Thread.Sleep(200)
                Loop
                Assert.True(WindowsTitledHashToMagnet() > before, "no main window")
                ' The program has to keep running after showing its window, not just open it.
                Thread.Sleep(3000)
                Assert.False(program.HasExited)
            Finally
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Sub ToMagnetIsEnabledOnlyWhenTheListHasText()
        OnUi(Sub() MainForm.TextBoxHash.Text = "")
        Assert.False(OnUi(Function() MainForm.ToolStripButtonToMagnet.Enabled))
        OnUi(Sub() MainForm.TextBoxHash.Text = "x")
        Assert.True(OnUi(Function() MainForm.ToolStripButtonToMagnet.Enabled))
    End Sub

    <Fact>
    Sub OnTopTogglesTopMost()
        ' Each click flips TopMost, so two clicks restore the starting state.
        OnUi(Sub() MainForm.ToolStripButtonOnTop.PerformClick())
        Assert.True(OnUi(Function() MainForm.TopMost))
        OnUi(Sub() MainForm.ToolStripButtonOnTop.PerformClick())
        Assert.False(OnUi(Function() MainForm.TopMost))
    End Sub

    <Fact>
    Sub TypedOrPastedDuplicateLineIsRemovedAndCtrlASelectsAll()
        Dim box = OnUi(Function() MainForm.TextBoxHash)
        OnUi(Sub()
                 box.Text = "not a hash"
                 box.Select(box.TextLength, 0)
                 RaiseInput(box, "OnKeyDown", New KeyEventArgs(Keys.Enter))
                 box.SelectedText = Hash
                 ' The second line is the same hash lowercased with spaces around it, and it must
                 ' not be added.
                 box.SelectedText = vbLf & " " & Hash.ToLower() & " "
             End Sub)
        ' The Enter keypress must not leave an empty line, and the lines are joined with CRLF.
        Assert.Equal("not a hash" & vbCrLf & Hash, OnUi(Function() box.Text))
        OnUi(Sub() RaiseInput(box, "OnKeyDown", New KeyEventArgs(Keys.A Or Keys.Control)))
        Assert.Equal(OnUi(Function() box.Text), OnUi(Function() box.SelectedText))
    End Sub

    Private Shared Sub SetClipboardFromAnotherProgram(text As String)
        ' Setting the clipboard from outside the process makes the change look like a copy in
        ' another program.
        Dim info As New ProcessStartInfo("xsel", "--clipboard --input") With {.UseShellExecute = False, .RedirectStandardInput = True}
        Using xsel = Process.Start(info)
            xsel.StandardInput.Write(text)
            ' Closing input lets xsel finish; waiting makes sure the clipboard holds the text
            ' before the test goes on.
            xsel.StandardInput.Close()
            xsel.WaitForExit()
        End Using
    End Sub

    <Fact>
    Sub ClipboardWatchAppendsHashesAndMagnetLinks()
        Dim magnet = "magnet:?xt=urn:btih:" & New String("B"c, 40)
        Dim other = New String("C"c, 40)
        OnUi(Sub() MainForm.TextBoxHash.Text = "")
        OnUi(Sub() MainForm.ToolStripButtonClipboard.PerformClick())
        Try
            SetClipboardFromAnotherProgram("see " & Hash & " and " & magnet & "&dn=x")
            ' The magnet is added without its &dn=x part.
            WaitFor(Function() MainForm.TextBoxHash.Text.Contains(magnet))
            ' The hash seen again must not be added twice.
            SetClipboardFromAnotherProgram(Hash & " again, and " & other)
            WaitFor(Function() MainForm.TextBoxHash.Text.Contains(other))
            Assert.Equal({Hash, magnet, other}, OnUi(Function() MainForm.TextBoxHash.Lines))
            OnUi(Function() MainForm.TextBoxHash.Focus())
            OpenConvert(OnUi(Function() MainForm.TextBoxHash.Text))
            ' While the conversion window is open, clipboard changes must not reach the list.
            SetClipboardFromAnotherProgram(New String("E"c, 40))
            ' Gives the clipboard watch time to react before the list is checked.
            Thread.Sleep(1500)
            CloseConvert()
            Assert.Equal({Hash, magnet, other}, OnUi(Function() MainForm.TextBoxHash.Lines))
        Finally
            ' The second click turns the watch off, so the D hash below must be ignored.
            OnUi(Sub() MainForm.ToolStripButtonClipboard.PerformClick())
        End Try
        SetClipboardFromAnotherProgram(New String("D"c, 40))
        Thread.Sleep(1500)
        Assert.Equal({Hash, magnet, other}, OnUi(Function() MainForm.TextBoxHash.Lines))
    End Sub
End Class
