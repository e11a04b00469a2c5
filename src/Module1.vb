Module Module1
    Public Const ver As String = "1.3"
    ' The program's folder, ending in a separator; the ini files and lotw1.txt are kept there.
    Public strPath As String = AppDomain.CurrentDomain.BaseDirectory
    ' The LoTW user list; the environment variable LOTW_USER_LIST_URL replaces its address.
    Public lotw_user_list_url As String = If(Environment.GetEnvironmentVariable("LOTW_USER_LIST_URL"), "https://lotw.arrl.org/lotw-user-activity.csv")
    Public go_link_flag, ffp1, ffp2, index1 As Integer
    Public Form1_Top, Form1_Left, Form1_Height, Form1_Width As String
    Public fileNo1 As Integer = 1
    Public get_ver, update_lotw_user_date, update_lotw_user_date_mae, update_lotw_user_date_now As String
    Public kidou_size As String = "Normal"
    Public MsgBox_show As String = "No"
    Public lotw_user_txt_ary As New List(Of String)

    Public ReadOnly Property fileName1 As String
        Get
            Return strPath & "Check_LoTW_User_F1_posi.ini"
        End Get
    End Property

    ''' <summary>
    ''' Check_LoTW_User.ini holds key=value lines, read in the same way as the posi file.
    ''' </summary>
    Public Sub load_ini_file()
        Dim fileNo As Integer = FreeFile()
        Dim tmp As String = ""
        FileOpen(fileNo, strPath & "Check_LoTW_User.ini", OpenMode.Input)
        Do Until EOF(fileNo)
            Input(fileNo, tmp)
            If InStr(tmp, "ver=") > 0 Then
                get_ver = Replace(tmp, "ver=", "")
            End If
            If InStr(tmp, "update_lotw_user_date=") > 0 Then
                update_lotw_user_date = Replace(tmp, "update_lotw_user_date=", "")
            End If
            If InStr(tmp, "kidou_size=") > 0 Then
                kidou_size = Replace(tmp, "kidou_size=", "")
            End If
            If InStr(tmp, "MsgBox_show=") > 0 Then
                MsgBox_show = Replace(tmp, "MsgBox_show=", "")
            End If
        Loop
        FileClose(fileNo)
    End Sub

    Public Sub save_ini_file()
        Dim fileNo As Integer = FreeFile()
        FileOpen(fileNo, strPath & "Check_LoTW_User.ini", OpenMode.Output)
        PrintLine(fileNo, "ver=" & ver)
        PrintLine(fileNo, "update_lotw_user_date=" & update_lotw_user_date)
        PrintLine(fileNo, "kidou_size=" & kidou_size)
        PrintLine(fileNo, "MsgBox_show=" & MsgBox_show)
        FileClose(fileNo)
    End Sub

    ''' <summary>
    ''' Sets update_lotw_user_date_now and update_lotw_user_date to the list's Last-Modified date as
    ''' yyyy/MM/dd. With no answer both stay as they were.
    ''' </summary>
    Public Sub get_lotw_user_list_date_sub()
        Try
            Dim req As Net.WebRequest = Net.WebRequest.Create(lotw_user_list_url)
            req.Method = "HEAD"
            Using res As Net.HttpWebResponse = req.GetResponse()
                update_lotw_user_date_now = res.LastModified.ToString("yyyy/MM/dd", Globalization.CultureInfo.InvariantCulture)
                update_lotw_user_date = update_lotw_user_date_now
            End Using
        Catch ex As Net.WebException
        End Try
    End Sub

    ''' <summary>
    ''' Downloads the list into lotw1.txt and saves the ini. With no answer nothing is written.
    ''' </summary>
    Public Sub Download_lotw_user_list_sub()
        Try
            Using client As New Net.WebClient()
                IO.File.WriteAllBytes(strPath & "lotw1.txt", client.DownloadData(lotw_user_list_url))
            End Using
            save_ini_file()
        Catch ex As Net.WebException
        End Try
    End Sub

    ''' <summary>
    ''' Each line of lotw1.txt is "CALL,date,time"; its callsign goes into lotw_user_txt_ary.
    ''' </summary>
    Public Sub read_lotw_user_txt_sub()
        lotw_user_txt_ary.Clear()
        For Each line As String In IO.File.ReadLines(strPath & "lotw1.txt")
            lotw_user_txt_ary.Add(Split(line, ",")(0))
        Next
    End Sub
End Module
