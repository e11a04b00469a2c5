<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test starts Form1 as the program does, in a temporary strPath, against the list stand-in that
''' LOTW_USER_LIST_URL names and the logging window stand-in whose contact file TTHWIN_QSO names.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ' tests/run.sh dates the served list so.
    Const ListDate As String = "2026/12/10"
    ''' <summary>
    ''' Each test instance gets its own folder. It ends in a separator because the module appends
    ''' file names straight onto strPath.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()) & Path.DirectorySeparatorChar
    ''' <summary>
    ''' Kept so that Dispose can dispose every form before its folder is deleted.
    ''' </summary>
    Private ReadOnly started As New List(Of Form1)

    ''' <summary>
    ''' xUnit creates one instance per test. strPath and the other settings are shared module
    ''' fields, so the tests cannot run in parallel.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(dir)
        strPath = dir
        ' The contact file lives in the test folder, so Logged can write it.
        Environment.SetEnvironmentVariable("TTHWIN_QSO", dir & "qso.txt")
        NewProcess()
    End Sub

    ''' <summary>
    ''' Forms are disposed first; deleting the folder also removes every file the test wrote.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each form In started
            form.Dispose()
        Next
        Directory.Delete(dir, True)
    End Sub

    ' The module's settings as a new run of the program has them.
    Private Sub NewProcess()
        ' Rereads the variable so an address that a test changed does not carry over. Unlike the
        ' module's initializer, this gives no default address.
        lotw_user_list_url = Environment.GetEnvironmentVariable("LOTW_USER_LIST_URL")
        get_ver = "" : update_lotw_user_date = "" : update_lotw_user_date_mae = "" : update_lotw_user_date_now = ""
        kidou_size = "Normal" : MsgBox_show = "No"
    End Sub

    ''' <summary>
    ''' Show runs Form1's load, so tests assert on the download and title as soon as this returns.
    ''' </summary>
    Private Function Start() As Form1
        Dim form As New Form1()
        started.Add(form)
        form.Show()
        Return form
    End Function

    ' What an earlier start leaves: the ini with the list's date and the list.
    Private Sub Installed(ParamArray settings() As String)
        ' Extra settings lines follow the version and date, for example
        ' Installed("MsgBox_show=Yes").
        File.WriteAllLines(dir & "Check_LoTW_User.ini", {"ver=1.3", "update_lotw_user_date=" & ListDate}.Concat(settings))
        ' Neither call is K1ABC, so finding K1ABC later shows that a fresh list was downloaded.
        File.WriteAllLines(dir & "lotw1.txt", {"JA1ABC,2026-11-30,10:15:02", "JH1XYZ,2026-12-01,23:40:11"})
    End Sub

    ' The logging program's answer, which begins with a line break.
    Private Sub Logged(ByVal callsign As String, ByVal time As String)
        ' A time ending in J is the case Form1 acts on. UnlistedCallNoJapanTimeAndBlankCall shows
        ' that "12:00" leaves the display unchanged.
        File.WriteAllLines(dir & "qso.txt", {"", callsign, "26/12/15", time, "59", "59", "7", "SSB", "100110", "PM95", "J", "Taro", "Tokyo", "", ""})
    End Sub

    ''' <summary>
    ''' Pumps messages so the form's timers tick on this thread. The final done() is returned, so
    ''' False means the ms limit passed.
    ''' </summary>
    Private Shared Function WaitFor(ByVal done As Func(Of Boolean), Optional ByVal ms As Integer = 10000) As Boolean
        Dim watch = Stopwatch.StartNew()
        Do Until done() OrElse watch.ElapsedMilliseconds > ms
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return done()
    End Function

    ' Every 100 ms, hands each open form other than Form1, a message box, to seen.
    Private Shared Function Watch(ByVal seen As Action(Of Form)) As Timer
        Dim watcher As New Timer With {.Interval = 100}
        AddHandler watcher.Tick, Sub()
                                     ' The forms are copied with ToList because seen may close one
                                     ' and change OpenForms.
                                     For Each box In Application.OpenForms.OfType(Of Form).Where(Function(f) TypeOf f IsNot Form1).ToList()
                                         seen(box)
                                     Next
                                 End Sub
        watcher.Start()
        Return watcher
    End Function

    ' Application.Exit leaves the calling thread's message loop ended, as at the program's end, so a
    ' start that ends the program runs on a thread of its own.
    Private Shared Sub OnOwnThread(ByVal body As Action)
        Dim thread As New Threading.Thread(Sub() body())
        thread.Start()
        ' Blocks the test until body ends, so assertions see its results.
        thread.Join()
    End Sub

    Private Function Ini() As String
        Return File.ReadAllText(dir & "Check_LoTW_User.ini")
    End Function

    <Fact>
    Public Sub FirstStartDownloadsTheListAndShowsItsDate()
        Dim form = Start()
        Assert.Equal(" " & ListDate, form.Text)
        ' K1ABC appears only in the served list, never in Installed's file.
        Assert.Contains("K1ABC,", File.ReadAllText(dir & "lotw1.txt"))
        Assert.Contains("update_lotw_user_date=" & ListDate, Ini())
    End Sub

    <Fact>
    Public Sub LaterStartDownloadsAChangedListReadsItAndAsksTheLoggingWindow()
        Installed()
        ' An older date than the served list forces a download.
        File.WriteAllLines(dir & "Check_LoTW_User.ini", {"ver=1.3", "update_lotw_user_date=2020/01/01"})
        Logged("JA1ABC", "12:00J")
        Dim form = Start()
        Assert.Equal(" " & ListDate, form.Text)
        Assert.Contains("update_lotw_user_date=" & ListDate, Ini())
        Assert.Contains("K1ABC", lotw_user_txt_ary)
        ' Timer1 runs and Timer2 is stopped once the logging program's contact file is found.
        Assert.True(form.Timer1.Enabled)
        Assert.False(form.Timer2.Enabled)
    End Sub

    <Fact>
    Public Sub UnchangedDateDownloadsNothing()
        Installed()
        Start()
        ' The dates match, so the installed two-call list stays and is read unchanged.
        Assert.Equal({"JA1ABC", "JH1XYZ"}, lotw_user_txt_ary)
    End Sub

    <Fact>
    Public Sub IniWithNoVersionIsDeletedWithThePosiFiles()
        Installed()
        File.WriteAllLines(dir & "Check_LoTW_User.ini", {"update_lotw_user_date=" & ListDate})
        File.WriteAllText(dir & "Check_LoTW_User_F1_posi.ini", "")
        File.WriteAllText(dir & "Check_LoTW_User_F2_posi.ini", "")
        Start()
        Assert.Empty(Directory.GetFiles(dir, "*.ini"))
    End Sub

    <Fact>
    Public Sub NoListToBeHadShowsTheMessageAndEnds()
        ' Nothing listens on port 1, so the request fails at once.
        lotw_user_list_url = "http://127.0.0.1:1/lotw-user-activity.csv"
        Dim box As Form = Nothing
        Dim form As Form1 = Nothing
        OnOwnThread(Sub()
                        ' Closing the message box lets Form1 go on and end the program.
                        Using closer = Watch(Sub(f)
                                                 box = f
                                                 f.Close()
                                             End Sub)
                            form = Start()
                            WaitFor(Function() form.IsDisposed)
                        End Using
                    End Sub)
        Assert.NotNull(box)
        Assert.True(form.IsDisposed)
        Assert.False(File.Exists(dir & "lotw1.txt"))
    End Sub

    <Fact>
    Public Sub ListedCallShowsBlueWithLoTWUserInRed()
        Installed()
        Logged("JA1ABC", "12:00J")
        Dim form = Start()
        Assert.True(WaitFor(Function() form.Label3.Text = "LoTW User"))
        Assert.Equal("JA1ABC", form.Label2.Text)
        Assert.Equal(Color.Blue, form.Label2.ForeColor)
        Assert.Equal(Color.Red, form.Label3.ForeColor)
    End Sub

    <Fact>
    Public Sub UnlistedCallNoJapanTimeAndBlankCall()
        Installed()
        Logged("JR2QQQ", "12:00J")
        Dim form = Start()
        Assert.True(WaitFor(Function() form.Label2.Text = "JR2QQQ"))
        Assert.Equal("", form.Label3.Text)
        Logged("JA1ABC", "12:00")
        ' Expected to time out: a time without J must leave the label as it was.
        Assert.False(WaitFor(Function() form.Label2.Text <> "JR2QQQ", 3000))
        ' A blank callsign clears the label and sets it back to black.
        Logged("", "12:00J")
        Assert.True(WaitFor(Function() form.Label2.Text = ""))
        Assert.Equal(Color.Black, form.Label2.ForeColor)
    End Sub

    <Fact>
    Public Sub WaitsForTheLoggingProgram()
        Installed()
        Dim form = Start()
        ' With no contact file yet, Timer2 keeps checking for the logging program.
        Assert.True(form.Timer2.Enabled)
        Logged("JA1ABC", "12:00J")
        Assert.True(WaitFor(Function() form.Label2.Text = "JA1ABC"))
        Assert.True(form.Timer1.Enabled)
        Assert.False(form.Timer2.Enabled)
    End Sub

    <Fact>
    Public Sub MinimizeIsSavedAndHonouredAtTheNextStart()
        Installed()
        Dim form = Start()
        form.CheckBox1.Checked = True
        Assert.True(WaitFor(Function() form.WindowState = FormWindowState.Minimized))
        Assert.Contains("kidou_size=Minimized", Ini())
        form.Close()
        ' Only the module fields are reset; the ini written by the first form stays in the folder.
        NewProcess()
        Dim again = Start()
        Assert.True(again.CheckBox1.Checked)
        Assert.True(WaitFor(Function() again.WindowState = FormWindowState.Minimized))
    End Sub

    <Fact>
    Public Sub ExitSavesTheBoundsForTheNextStart()
        Installed()
        Dim form As Form1 = Nothing
        OnOwnThread(Sub()
                        form = Start()
                        form.Bounds = New Rectangle(30, 40, 350, 200)
                        ' The Exit item ends the program, hence the own thread; the bounds it
                        ' writes are read by the next start.
                        form.ExitToolStripMenuItem.PerformClick()
                        WaitFor(Function() form.IsDisposed)
                    End Sub)
        Assert.True(form.IsDisposed)
        NewProcess()
        Assert.Equal(New Rectangle(30, 40, 350, 200), Start().Bounds)
    End Sub

    <Fact>
    Public Sub NoticeIsShownAfterAHitWhenMsgBoxShowIsYes()
        Installed("MsgBox_show=Yes")
        Logged("JA1ABC", "12:00J")
        Dim caption As String = Nothing
        ' Records the caption of the first form that is not Form1.
        Using watcher = Watch(Sub(f) caption = f.Text)
            Start()
            Assert.True(WaitFor(Function() caption IsNot Nothing))
        End Using
        Assert.Equal("JA1ABC　は ＬｏＴＷ　Ｕｓｅｒです。", caption)
        ' The notice closes by itself, leaving only this test's Form1 open.
        Assert.True(WaitFor(Function() Application.OpenForms.Count = 1))
    End Sub
End Class
