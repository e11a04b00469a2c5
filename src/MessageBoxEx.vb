''' <summary>
''' A message box that closes itself when the timeout (in milliseconds) passes.
''' </summary>
Public Class MessageBoxEx
    ''' <summary>
    ''' The members keep the order of Windows.Forms.DialogResult (None 0 through No 7), so the CType
    ''' at the end of Show converts each answer by its number.
    ''' </summary>
    Public Enum DialogResult
        None
        OK
        Cancel
        Abort
        Retry
        Ignore
        Yes
        No
    End Enum

    ''' <summary>
    ''' Builds the dialog from the buttons and icon, then shows it modally while a timer closes it
    ''' after timeout milliseconds. A Windows Forms Timer rejects an Interval of 0 or less.
    ''' </summary>
    Public Shared Function Show(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon, ByVal timeout As Integer) As DialogResult
        Dim results() As Windows.Forms.DialogResult
        Select Case buttons
            Case MessageBoxButtons.OKCancel : results = {Windows.Forms.DialogResult.OK, Windows.Forms.DialogResult.Cancel}
            Case MessageBoxButtons.AbortRetryIgnore : results = {Windows.Forms.DialogResult.Abort, Windows.Forms.DialogResult.Retry, Windows.Forms.DialogResult.Ignore}
            Case MessageBoxButtons.YesNoCancel : results = {Windows.Forms.DialogResult.Yes, Windows.Forms.DialogResult.No, Windows.Forms.DialogResult.Cancel}
            Case MessageBoxButtons.YesNo : results = {Windows.Forms.DialogResult.Yes, Windows.Forms.DialogResult.No}
            Case MessageBoxButtons.RetryCancel : results = {Windows.Forms.DialogResult.Retry, Windows.Forms.DialogResult.Cancel}
            ' MessageBoxButtons.OK and any value not listed above give a single OK button.
            Case Else : results = {Windows.Forms.DialogResult.OK}
        End Select
        Dim box As New Form With {.Text = caption, .FormBorderStyle = FormBorderStyle.FixedDialog, .MaximizeBox = False, .MinimizeBox = False,
            .StartPosition = FormStartPosition.CenterScreen, .TopMost = True, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink}
        Dim panel As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .AutoSize = True, .Padding = New Padding(10)}
        Dim message As New FlowLayoutPanel With {.AutoSize = True, .WrapContents = False}
        Dim image As Icon = Nothing
        ' The alias values share these numbers (Asterisk with Information, Exclamation with
        ' Warning, Hand and Stop with Error), so they match here too. None leaves no picture.
        Select Case icon
            Case MessageBoxIcon.Information : image = SystemIcons.Information
            Case MessageBoxIcon.Question : image = SystemIcons.Question
            Case MessageBoxIcon.Warning : image = SystemIcons.Warning
            Case MessageBoxIcon.Error : image = SystemIcons.Error
        End Select
        ' The picture is added before the label so it sits to the left of the text.
        If image IsNot Nothing Then message.Controls.Add(New PictureBox With {.Image = image.ToBitmap(), .SizeMode = PictureBoxSizeMode.AutoSize})
        message.Controls.Add(New Label With {.Text = text, .AutoSize = True, .Anchor = AnchorStyles.Left})
        panel.Controls.Add(message)
        Dim row As New FlowLayoutPanel With {.AutoSize = True, .Anchor = AnchorStyles.Right}
        For Each result In results
            ' The caption is the enum name, for example "Retry".
            Dim button As New Button With {.Text = result.ToString(), .DialogResult = result}
            row.Controls.Add(button)
            ' The first button answers Enter, for example Abort for AbortRetryIgnore.
            If box.AcceptButton Is Nothing Then box.AcceptButton = button
            ' Escape presses Cancel only in the sets that include it.
            If result = Windows.Forms.DialogResult.Cancel Then box.CancelButton = button
        Next
        panel.Controls.Add(row)
        box.Controls.Add(panel)
        Dim timer As New Timer With {.Interval = timeout}
        ' Closing a modal form that no button has answered makes ShowDialog return Cancel. A
        ' timeout therefore reads as Cancel.
        AddHandler timer.Tick, Sub() box.Close()
        ' Counting starts before the dialog appears, so the delay includes the time taken to
        ' display it.
        timer.Start()
        Dim answer As Windows.Forms.DialogResult = box.ShowDialog()
        ' The timer is disposed first, so it cannot tick against a disposed form.
        timer.Dispose()
        box.Dispose()
        Return CType(answer, DialogResult)
    End Function
End Class
