' Checks whether a call sign sent by another program's window is on the LoTW user list, and alerts
' the user when it is. On load the form restores its saved position and loads its settings. It
' downloads the user list when the list date has changed and reads lotw1.txt. It then uses two
' timers to find a window of class TThwin and send it WM_COPYDATA command 115. WM_COPYDATA
' messages coming back are parsed in WndProc, but only while go_link_flag is 1; until then they go
' to the base handler.
Imports System.Runtime.InteropServices

Public Class Form1
    Private Declare Function FindWindow Lib "user32.dll" Alias "FindWindow" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpClassName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpWindowName As String) As IntPtr
    Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessage" (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByRef lParam As COPYDATASTRUCT) As IntPtr
    Private Declare Function SetForegroundWindow Lib "user32.dll" Alias "SetForegroundWindow" (ByVal wnd As Integer) As IntPtr
    ''' <summary>
    ''' Matches the Win32 COPYDATASTRUCT layout. Because lpData is declared as String,
    ''' PtrToStructure in WndProc marshals the incoming buffer straight into a managed string.
    ''' </summary>
    Private Structure COPYDATASTRUCT
        Public dwData As IntPtr     'ポインタサイズの整数値
        Public cbData As Integer    '32ビット符号付き整数値
        Public lpData As String   'テキストデータ
    End Structure

    Public Const THW_APPLIHWND As Integer = &H100000


    ''' <summary>
    ''' Standard Win32 message number used both to send commands and to receive text.
    ''' </summary>
    Private Const WM_COPYDATA As Integer = &H4A
    Dim tmp_thw As String
    Dim tmp_buf As String
    ''' <summary>
    ''' Last call sign that was looked up. WndProc compares against it so each new call sign is
    ''' searched and announced only once.
    ''' </summary>
    Dim get_call_mae As String
    Dim tmp As String
    Dim get_call, get_time, get_code, get_gl, get_qra, get_qth, get_rmk1, get_rmk2 As String
    Dim set_code, set_gl, set_qra, set_qth, set_rmk1, set_rmk2 As String
    Dim WndProc_str As String
    Dim get_call_flag As Integer
    Dim t1, t2 As Integer
    Dim tt1, tt2, tt3 As Integer
    Dim mng_saki As String
    Dim mng_str As String
    Dim time_str As String
    Dim sent_data_flag As Integer
    Dim rmk_fp, find_fp1, find_fp2, dwData_fp As Integer
    Dim hamlog_exe_flag As Integer
    Dim cmmd As Integer
    Dim Hwnd1, Hwnd2, Hwnd21, Hwnd22 As Integer
    Dim cds As COPYDATASTRUCT

    <VBFixedString(256)> Dim cbuff As String

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Text = ""
        Label2.Text = ""
        Label3.Text = ""
        ToolStripStatusLabel1.Text = "       Check_LoTW_User.exe ver " & ver & "  @EVVOTEC"
        go_link_flag = 0    '連携動作不許可
        ffp1 = 0
        ffp2 = 0

        ' The position file is applied before the settings. Val turns a missing or non-numeric
        ' value into 0.
        If System.IO.File.Exists(strPath & "Check_LoTW_User_F1_posi.ini") = True Then
            load_posi_Form1()
            Me.Top = Val(Form1_Top)
            Me.Left = Val(Form1_Left)
            Me.Height = Val(Form1_Height)
            Me.Width = Val(Form1_Width)
        End If

        If System.IO.File.Exists(strPath & "Check_LoTW_User.ini") = True Then '設定ファイルがある場合
            load_ini_file()
            update_lotw_user_date_mae = update_lotw_user_date
            ' A stored version that is empty or at most 1.20 (for example "1.2" gives 120) causes
            ' the settings file and both position files to be deleted. Values already loaded stay
            ' in use for this run.
            If (get_ver = "") Or Val(get_ver) * 100 <= 120 Then    'ver 1.2 以前の場合
                Dim iniPath As String = strPath & "Check_LoTW_User.ini"
                If System.IO.File.Exists(iniPath) Then
                    Dim fi = New System.IO.FileInfo(iniPath)
                    fi.Delete()
                End If
                Dim Form1_posi_iniPath As String = strPath & "Check_LoTW_User_F1_posi.ini"
                If System.IO.File.Exists(Form1_posi_iniPath) Then
                    Dim Form1_posi_fi = New System.IO.FileInfo(Form1_posi_iniPath)
                    Form1_posi_fi.Delete()
                End If
                Dim Form2_posi_iniPath As String = strPath & "Check_LoTW_User_F2_posi.ini"
                If System.IO.File.Exists(Form2_posi_iniPath) Then
                    Dim Form2_posi_fi = New System.IO.FileInfo(Form2_posi_iniPath)
                    Form2_posi_fi.Delete()
                End If
            End If
            Call get_lotw_user_list_date_sub()
            ' The date stored in the settings is compared with the one just fetched by
            ' get_lotw_user_list_date_sub. The list is downloaded only when they differ, and the
            ' new date is saved so the next start skips the download.
            If update_lotw_user_date_mae <> update_lotw_user_date_now Then  '日付が異なる場合      
                Call Download_lotw_user_list_sub()                          ' LoTW_User_List.dat をダウンロード
                update_lotw_user_date_mae = update_lotw_user_date_now
                update_lotw_user_date = update_lotw_user_date_now
                save_ini_file()
            Else
                update_lotw_user_date = update_lotw_user_date_mae
            End If

            If System.IO.File.Exists(strPath & "lotw1.txt") = True Then
                Call read_lotw_user_txt_sub()
                ffp1 = 1
                ' With no stored date, the title falls back to the last write time of lotw1.txt.
                ' It keeps the text before the first space, which in the usual date-time format is
                ' the date part.
                If update_lotw_user_date = "" Then
                    Dim str2 As String = Nothing
                    Dim delemiter1(0) As String
                    Dim strArray2() As String
                    str2 = System.IO.File.GetLastWriteTime(strPath & "lotw1.txt")
                    delemiter1(0) = " "
                    strArray2 = str2.Split(delemiter1, System.StringSplitOptions.None)
                    update_lotw_user_date = strArray2(0)
                End If
            Else
                MessageBox.Show(strPath & "lotw1.txt がありません！　インターネット接続はＯＫ？")
                Application.Exit()
            End If
            ' Setting CheckBox1.Checked here raises CheckedChanged whenever the value changes, and
            ' that handler writes kidou_size and saves the settings again.
            If ffp1 = 1 Then
                If kidou_size = "Minimized" Then
                    CheckBox1.Checked = True
                    CheckBox1.ForeColor = Color.Pink
                Else
                    CheckBox1.Checked = False
                    CheckBox1.ForeColor = Color.Black
                End If
                go_link_flag = 1    '連携動作許可
                If kidou_size = "Minimized" Then
                    Me.WindowState = FormWindowState.Minimized
                Else
                    Me.WindowState = FormWindowState.Normal
                End If
            End If
            ' FindWindow returns zero when no such window exists. In that case Timer2 polls for
            ' it; otherwise Timer1 sends a command every second.
            Hwnd1 = FindWindow("TThwin", vbNullString) ' ウインドウの取得
            If Hwnd1 < 1 Then
                Timer2.Enabled = True
            Else
                If System.IO.File.Exists(strPath & "Check_LoTW_User.ini") = True Then
                    Timer1.Interval = 1000
                    Timer1.Enabled = True
                End If
            End If

        Else
            ' On first run, with no settings file, only the list date is fetched and the list
            ' downloaded. lotw1.txt is not read and no timer is started in this branch.
            Call get_lotw_user_list_date_sub()
            Call Download_lotw_user_list_sub()          ' LoTW_User_List.dat をダウンロード
        End If

        ' An empty date means none was stored or fetched. Application.Exit does not end this
        ' method, so the title line below still runs.
        If update_lotw_user_date = "" Then
            MessageBox.Show(strPath & "lotw1.txt がありません！　インターネット接続はＯＫ？")
            Application.Exit()
        End If
        Me.Text = " " & update_lotw_user_date

    End Sub

    ''' <summary>
    ''' Each tick looks for the window again and hands polling to Timer2 if it is gone. Otherwise it
    ''' enables linking and sends command 115 with no data, passing Me.Handle as wParam, which
    ''' WM_COPYDATA defines as the sending window.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Hwnd1 = FindWindow("TThwin", vbNullString) ' ウインドウの取得
        If Hwnd1 < 1 Then
            Timer2.Enabled = True
        Else

            ffp2 = 1
            go_link_flag = 1    '連携動作許可
            hamlog_exe_flag = 1 ''Exit 動作待ち
            cmmd = 115
            cds.dwData = cmmd
            cbuff = Nothing
            cds.cbData = 0
            ' SendMessage blocks until the target window has processed the message.
            Hwnd2 = SendMessage(Hwnd1, WM_COPYDATA, Me.Handle, cds)
        End If

    End Sub

    ''' <summary>
    ''' Only WM_COPYDATA messages received while go_link_flag is 1 are handled here; everything else
    ''' goes to the base class.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Dim cds As COPYDATASTRUCT
        If m.Msg = WM_COPYDATA And go_link_flag = 1 Then
            cds = CType(Marshal.PtrToStructure(m.LParam, GetType(COPYDATASTRUCT)), COPYDATASTRUCT)
            tmp_thw = cds.lpData
            dwData_fp = cds.dwData
            ' Each CR/LF is replaced by "~" so that Trim (spaces only) and the single-character
            ' strip below treat a line break as one character. For example, CR LF "JA1" CR LF "x"
            ' becomes "~JA1~x", then "JA1~x", then is split back into two lines.
            tmp_thw = Replace(tmp_thw, Chr(13) & Chr(10), "~")
            tmp_thw = Trim(tmp_thw)
            If Strings.Left(tmp_thw, 1) = "~" Then
                tmp_thw = Mid(tmp_thw, 2, Len(tmp_thw) - 1)
            End If
            tmp_thw = Replace(tmp_thw, "~", Chr(13) & Chr(10))
            If tmp_thw = "" Then
                Exit Sub
            End If
            Dim Delemiter1(0) As String
            Delemiter1(0) = Chr(13) & Chr(10)
            Dim strArray2() As String
            strArray2 = tmp_thw.Split(Delemiter1, StringSplitOptions.None)
            ' At least two lines are needed.
            If strArray2.GetUpperBound(0) > 0 Then
                ' A blank first field clears the labels and stores the blank as the previous call
                ' sign, so a call sign that arrives again is searched again.
                If Trim(strArray2(0)) = "" Then
                    get_call = strArray2(0)
                    get_call_mae = get_call
                    Label2.Text = get_call
                    Label2.ForeColor = Color.Black
                    Label3.Text = ""
                ElseIf Trim(strArray2(0)) <> "" And InStr(strArray2(1), "/") > 0 Then
                    If InStr(strArray2(2), "J") > 0 Or InStr(strArray2(2), "U") > 0 Or InStr(strArray2(2), "Z") > 0 Then '日本以外のコールは対象外
                        get_call = Trim(strArray2(0))
                        get_code = Trim(strArray2(7))
                        get_qra = Trim(strArray2(10))
                        get_qth = Trim(strArray2(11))
                        get_rmk1 = Trim(strArray2(12))
                        get_rmk2 = Trim(strArray2(13))
                        find_fp1 = 0
                        find_fp2 = 0

                        If get_call_mae <> get_call Then
                            ' The call sign counts as found when IndexOf returns 0 or more.
                            index1 = lotw_user_txt_ary.IndexOf(get_call)
                            If index1 >= 0 Then
                                ' get_call_mae is updated only on a match, so a call sign that is
                                ' not found is searched again on every message.
                                get_call_mae = get_call
                                Label2.Text = get_call
                                Label2.ForeColor = Color.Blue
                                Label3.Text = "LoTW User"
                                Label3.ForeColor = Color.Red
                                find_fp1 = 1
                                ' Brings the form forward for two seconds. Thread.Sleep runs on
                                ' the UI thread, so the form and any sender waiting in SendMessage
                                ' are held for that time. A minimized form is restored and then
                                ' minimized again.
                                If Me.WindowState = FormWindowState.Minimized Then
                                    Me.TopMost = True
                                    Me.WindowState = FormWindowState.Normal
                                    Me.Refresh()
                                    Threading.Thread.Sleep(2000)
                                    Me.WindowState = FormWindowState.Minimized
                                    Me.TopMost = False
                                Else
                                    Me.TopMost = True
                                    Application.DoEvents()
                                    Threading.Thread.Sleep(2000)
                                    Me.TopMost = False
                                End If
                                ' The message box is shown with a 3000 ms timeout argument.
                                If MsgBox_show = "Yes" Then
                                    MessageBoxEx_sub()
                                End If
                            Else
                                Label2.Text = get_call
                                Label3.Text = ""
                            End If
                        End If
                    End If
                End If
            End If
        Else
            MyBase.WndProc(m)
        End If

    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Select Case WindowState
            ' Position is saved only in the Normal state, so minimized or maximized bounds never
            ' overwrite the stored geometry.
            Case FormWindowState.Normal
                '通常の場合
                Form1_Top = Me.Top
                Form1_Left = Me.Left
                Form1_Height = Me.Height
                Form1_Width = Me.Width
                Call save_posi_Form1()
            Case FormWindowState.Minimized
                '最小化されている場合
            Case FormWindowState.Maximized
        End Select
    End Sub

    ''' <summary>
    ''' Reads the file named by fileName1 with Input, which returns comma-delimited fields. Each
    ''' field is checked for the four key prefixes, and Replace strips the key to leave the value
    ''' text. A key that is absent leaves its previous value unchanged.
    ''' </summary>
    Private Sub load_posi_Form1()
        FileOpen(fileNo1, fileName1, OpenMode.Input)
        Do Until EOF(fileNo1)
            Input(fileNo1, tmp)
            If InStr(tmp, "Form1_Top=") > 0 Then
                Form1_Top = Replace(tmp, "Form1_Top=", "")
            End If
            If InStr(tmp, "Form1_Left=") > 0 Then
                Form1_Left = Replace(tmp, "Form1_Left=", "")
            End If
            If InStr(tmp, "Form1_Height=") > 0 Then
                Form1_Height = Replace(tmp, "Form1_Height=", "")
            End If
            If InStr(tmp, "Form1_Width=") > 0 Then
                Form1_Width = Replace(tmp, "Form1_Width=", "")
            End If
        Loop
        FileClose(fileNo1)

    End Sub

    ''' <summary>
    ''' OpenMode.Output truncates the file. The four key=value lines written here are the format
    ''' load_posi_Form1 parses.
    ''' </summary>
    Private Sub save_posi_Form1()
        Form1_Top = Me.Top.ToString
        Form1_Left = Me.Left.ToString
        Form1_Height = Me.Height.ToString
        Form1_Width = Me.Width.ToString

        FileOpen(fileNo1, fileName1, OpenMode.Output)
        PrintLine(fileNo1, "Form1_Top=" & Form1_Top)
        PrintLine(fileNo1, "Form1_Left=" & Form1_Left)
        PrintLine(fileNo1, "Form1_Height=" & Form1_Height)
        PrintLine(fileNo1, "Form1_Width=" & Form1_Width)
        FileClose(fileNo1)

    End Sub

    ''' <summary>
    ''' Saves the geometry the same way as FormClosing, then exits. Application.Exit raises
    ''' FormClosing for the open form, so a Normal window is saved twice.
    ''' </summary>
    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Select Case WindowState
            Case FormWindowState.Normal
                '通常の場合
                Form1_Top = Me.Top
                Form1_Left = Me.Left
                Form1_Height = Me.Height
                Form1_Width = Me.Width
                Call save_posi_Form1()
            Case FormWindowState.Minimized
                '最小化されている場合
            Case FormWindowState.Maximized
        End Select
        Application.Exit()

    End Sub

    Sub MessageBoxEx_sub()
        Dim result As MessageBoxEx.DialogResult = MessageBoxEx.Show("このメッセージボックスは3秒後に自動で閉じます。", get_call & "　は ＬｏＴＷ　Ｕｓｅｒです。", MessageBoxButtons.OKCancel, MessageBoxIcon.Information, 3000)
    End Sub


    ''' <summary>
    ''' Applies the start-up size at once and saves the settings on every change, including changes
    ''' made by Form1_Load.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        If CheckBox1.Checked = True Then
            kidou_size = "Minimized"
            CheckBox1.ForeColor = Color.Pink
            Me.WindowState = FormWindowState.Minimized
        Else
            kidou_size = "Normal"
            CheckBox1.ForeColor = Color.Black
            Me.WindowState = FormWindowState.Normal
        End If
        save_ini_file()
    End Sub

    ''' <summary>
    ''' While FindWindow returns no window, this sets the same flags and sends the same command as
    ''' Timer1. Once the window is found, it stops itself and polling passes to Timer1.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Hwnd1 = FindWindow("TThwin", vbNullString) ' ウインドウの取得
        If Hwnd1 < 1 Then
            ffp2 = 1
            go_link_flag = 1    '連携動作許可
            hamlog_exe_flag = 1 ''Exit 動作待ち
            cmmd = 115
            cds.dwData = cmmd
            cbuff = Nothing
            cds.cbData = 0
            Hwnd2 = SendMessage(Hwnd1, WM_COPYDATA, Me.Handle, cds)
        Else
            Timer2.Enabled = False
            Timer1.Enabled = True

        End If
    End Sub
End Class
