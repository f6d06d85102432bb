Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program's forms, the My.Forms default instances, on one thread with their own message
''' loop, and lets the tests act on them there while that loop goes on.
''' </summary>
Friend Module Ui
    Private main As Form

    Private Sub Start()
        If main IsNot Nothing Then Return
        Dim shown As New ManualResetEvent(False)
        Dim loopThread As New Thread(Sub()
                                         Dim form As Form = MainForm()
                                         AddHandler form.Shown, Sub() shown.Set()
                                         main = form
                                         Application.Run(form)
                                     End Sub)
        loopThread.SetApartmentState(ApartmentState.STA)
        loopThread.IsBackground = True
        loopThread.Start()
        shown.WaitOne()
    End Sub

    ''' <summary>The main form, read on the forms' thread.</summary>
    Function MainForm() As HashToMagnet.Form1
        Return HashToMagnet.My.Forms.Form1
    End Function

    ''' <summary>The conversion window, read on the forms' thread.</summary>
    Function ConvertForm() As HashToMagnet.Form2
        Return HashToMagnet.My.Forms.Form2
    End Function

    Function OnUi(Of T)(read As Func(Of T)) As T
        Start()
        Return CType(main.Invoke(read), T)
    End Function

    Sub OnUi(action As Action)
        Start()
        main.Invoke(action)
    End Sub

    Sub WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 30)
        Dim limit = DateTime.Now.AddSeconds(seconds)
        Do Until OnUi(condition)
            If DateTime.Now > limit Then Throw New TimeoutException("condition not met in " & seconds & " s")
            Thread.Sleep(50)
        Loop
    End Sub

    ''' <summary>Raises a control's event as input would, through its protected On… method.</summary>
    Sub RaiseInput(control As Control, method As String, args As EventArgs)
        GetType(Control).GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(control, {args})
    End Sub

    ''' <summary>
    ''' Puts the lines in the hash list, clicks 哈希→磁力链接, whose window stays open, and waits for it.
    ''' </summary>
    Sub OpenConvert(lines As String)
        OnUi(Sub() MainForm.TextBoxHash.Text = lines)
        Start()
        main.BeginInvoke(New Action(Sub() MainForm.ToolStripButtonToMagnet.PerformClick()))
        WaitFor(Function() ConvertForm.Visible)
    End Sub

    ''' <summary>Clicks 转换 and waits for the run to end; returns the info box's text.</summary>
    Function RunConvert() As String
        OnUi(Sub() ConvertForm.ButtonRun.PerformClick())
        WaitFor(Function() ConvertForm.TextBoxInfo.Text.EndsWith("任务完成") And ConvertForm.ButtonRun.Enabled)
        Return OnUi(Function() ConvertForm.TextBoxInfo.Text)
    End Function

    Sub CloseConvert()
        OnUi(Sub() ConvertForm.Close())
        WaitFor(Function() Not ConvertForm.Visible)
    End Sub
End Module
