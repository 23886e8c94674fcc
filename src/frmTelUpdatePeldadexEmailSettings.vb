Public Class frmTelUpdatePeldadexEmailSettings
    Public ReadOnly colDarkTheme As Color = Color.FromArgb(50, 156, 143)
    Public ReadOnly colLightTheme As Color = Color.FromArgb(186, 229, 218)

    Const strOldLine As String = "SMTP Password=OLD_SMTP_PASSWORD_PLACEHOLDER"
    Const strNewLine As String = "SMTP Password=SMTP_PASSWORD_PLACEHOLDER"

    Private Sub frmTelUpdatePeldadexEmailSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.BackColor = colLightTheme
        Me.btnGo.BackColor = colDarkTheme
        Me.btnGo.ForeColor = Color.White

        ' The minor version is padded to two digits, e.g. version 1.5 shows as " v1.05".
        Me.Text = Me.Text & " v" & My.Application.Info.Version.Major.ToString & "." & My.Application.Info.Version.Minor.ToString("00")

        'Show progress while waiting for AVG
        Me.lblProgress.Text = "Preparing settings, please wait..."
        Dim t As New Timer
        t.Interval = 500
        Me.pbWaitingForAVG.Maximum = 40
        ' The designer starts the bar at 1, so 39 ticks of 500 ms (about 19.5 seconds) pass before
        ' btnGo is enabled. The designer Maximum of 20 is overridden to 40 above.
        AddHandler t.Tick, Sub()
                               Me.pbWaitingForAVG.Value += 1
                               ' Stopping the timer here keeps Value from ever being pushed past
                               ' Maximum, which the ProgressBar would reject with an exception.
                               If Me.pbWaitingForAVG.Value = Me.pbWaitingForAVG.Maximum Then
                                   t.Stop()
                                   Me.pbWaitingForAVG.Value = Me.pbWaitingForAVG.Maximum
                                   Me.pbWaitingForAVG.Refresh()
                                   ' This blocks the UI thread so the full bar stays visible for
                                   ' 400 ms before it is hidden.
                                   System.Threading.Thread.Sleep(400)
                                   Me.lblProgress.Text = "Ready to start"
                                   Me.pbWaitingForAVG.Visible = False
                                   Me.btnGo.Enabled = True
                               End If
                           End Sub
        t.Start()
    End Sub

    Private Sub btnGo_Click(sender As Object, e As EventArgs) Handles btnGo.Click
        'Get all varieties of drive letter that exist on computer and generate a paths list to search
        UpdateProgress("Starting")
        ' Only top-level folders whose names start with "televet" on these two drives are
        ' searched.
        Dim lstPaths = ReturnAllTelevetFolderPaths(New List(Of String)({"C:\", "D:\"}))
        If lstPaths.Count = 0 Then ReportError("No televet folders found") : Exit Sub

        'Process all televet folders on computer
        Dim lstFoldersUpdated As New List(Of String)
        Dim blnUpdateFailed As Boolean = False
        For Each p In lstPaths

            'If SMTP.ini is missing write it and skip processing this folder
            If Not SMTPfileExists(p) Then
                lstFoldersUpdated.Add(p)
                Continue For
            End If

            'If the SMTP.ini file exists and requires updating, carry out update
            If UpdateRequired(p) Then
                If UpdateSMTPinFolder(p) Then lstFoldersUpdated.Add(p) Else blnUpdateFailed = True 'If update is successful, add to list of updated folders
            End If ' End update required
        Next
        If lstFoldersUpdated.Count = 0 Then
            If Not blnUpdateFailed Then MessageBox.Show("No changes required, your settings are already correct - thanks for your help.", "Thanks", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Application.Exit()
            Exit Sub
        End If

        UpdateProgress("Finished!")
        'Try and send an email to Peldadex to notify update is complete whether successful or not
        Try
            ' The last changed folder supplies the practice name, and the changed folders fill the
            ' folder count and list in the body.
            SendSuccessEmail(lstFoldersUpdated.Last, lstFoldersUpdated)
        Catch ex As Exception
            MessageBox.Show("All settings have now been changed, but there was an issue sending a test email to Peldadex - there may be another issue with your email service." & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & "Please contact Peldadex Systems support if you are experiencing further email problems.", "Thanks for your help!", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Application.Exit()
            Exit Sub
        End Try

        MessageBox.Show("All settings have now been changed, please reopen Peldadex to begin using the correct settings.", "Thanks for your help!", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Application.Exit()
    End Sub

    Private Function ReturnAllTelevetFolderPaths(lstSearchRoot As List(Of String)) As List(Of String)
        Dim lstReturn As New List(Of String)

        'Cycle drives getting Televet folders
        For Each s In lstSearchRoot
            Try
                If IO.Directory.Exists(s) Then
                    For Each tel As String In IO.Directory.GetDirectories(s, "televet*") 'Telemedx doesn't start with televet - so would not be picked up by this app
                        lstReturn.Add(tel)
                    Next
                End If
            Catch 'can't read the drive? doesn't exist?
            End Try

        Next

        Return lstReturn
    End Function

    ''' <summary>
    ''' This check has a side effect: a missing file is written with default settings and False is
    ''' returned. True only means the file was already there.
    ''' </summary>
    Private Function SMTPfileExists(strTelevetFolder As String) As Boolean
        If Not IO.File.Exists(strTelevetFolder & "\smtp.ini") Then
            'File does not exist - SharpLink computer - write file
            IO.File.WriteAllText(strTelevetFolder & "\SMTP.ini", "SMTP server=auth.smtp.oneandone.co.uk" & vbCrLf &
                                 "SMTP port=587" & vbCrLf &
                                 "SMTP Username=notify@mailhost.example" & vbCrLf &
                                 "SMTP Password=SMTP_PASSWORD_PLACEHOLDER" & vbCrLf)

            Return False 'We created the smtp.ini file, hence update required
        End If

        Return True 'smtp.ini exists
    End Function

    Private Function UpdateRequired(strTelevetFolder As String) As Boolean
        UpdateProgress("Checking " & strTelevetFolder)

        Dim lstLines() As String = IO.File.ReadAllLines(strTelevetFolder & "\smtp.ini")

        For Each s In lstLines
            'Check for strOldLine within file
            If s.Trim.ToLower.Replace(" ", "") = strOldLine.ToLower.Replace(" ", "") Then Return True
        Next

        'No match, update not required
        Return False
    End Function

    Private Function UpdateSMTPinFolder(strTelevetFolder As String) As Boolean
        UpdateProgress("Updating " & strTelevetFolder)

        Try
            'Rename existing file
            Dim strBackupTimestamp As String = "SMTP_" & Now.ToString("yyyy-MM-dd_HH-mm-ss") & ".ini"
            IO.File.Move(strTelevetFolder & "\smtp.ini", strTelevetFolder & "\" & strBackupTimestamp)

            'Cycle through original file writing lines from backup file to new file, correcting strOldLine
            Dim lstLines() As String = IO.File.ReadAllLines(strTelevetFolder & "\" & strBackupTimestamp)
            For Each s In lstLines
                'Check for strOldLine within file
                If s.Trim.ToLower.Replace(" ", "") = strOldLine.ToLower.Replace(" ", "") Then
                    IO.File.AppendAllText(strTelevetFolder & "\SMTP.ini", strNewLine & vbCrLf)
                Else 'No change to line
                    IO.File.AppendAllText(strTelevetFolder & "\SMTP.ini", s & vbCrLf)
                End If
            Next
        Catch ex As Exception
            ReportError(strTelevetFolder & ":" & vbCrLf & ex.Message)
            Return False
        End Try

        Return True
    End Function

    Private Sub SendSuccessEmail(strTelevetFolder As String, lstFoldersUpdated As List(Of String))
        'Send an email to Peldadex to notify update completed
        'Get practice name if possible
        Dim strPracticeName As String = ""
        If IO.File.Exists(strTelevetFolder & "\pracdets.ini") Then
            For Each line In IO.File.ReadLines(strTelevetFolder & "\pracdets.ini", System.Text.Encoding.Default)
                ' Both "=" spacings are accepted. The value is the text between the first and
                ' second "=", e.g. "Practice Name = Vale Vets" gives "Vale Vets".
                If line.ToUpper.Trim.StartsWith("PRACTICE NAME=") OrElse line.ToUpper.Trim.StartsWith("PRACTICE NAME =") Then
                    strPracticeName = line.Split("="c).ElementAt(1).Trim
                    Exit For
                End If
            Next
        End If
        ' The machine name is used when pracdets.ini or the key is absent, or the value is blank.
        If strPracticeName = "" Then strPracticeName = My.Computer.Name
        Dim strBody As String = strPracticeName & ": Email settings updated" & vbCrLf & "Date: " & Now.ToString("yyyy-MM-dd HH:mm:ss") & vbCrLf & "Machine: " & My.Computer.Name & vbCrLf & lstFoldersUpdated.Count & " folders updated: " & vbCrLf & vbTab & Join(lstFoldersUpdated.ToArray, vbCrLf & vbTab)
        'Create mail message container
        Dim message As New Net.Mail.MailMessage
        Dim smtp As New Net.Mail.SmtpClient

        'Send email
        message.From = New Net.Mail.MailAddress("notify@mailhost.example", strPracticeName)
        message.To.Add("support@helpdesk.example")
        message.Subject = strPracticeName & " - Email settings updated"
        message.Body = strBody

        smtp.Host = "auth.smtp.oneandone.co.uk"
        smtp.Credentials = New Net.NetworkCredential("notify@mailhost.example", "SMTP_PASSWORD_PLACEHOLDER")
        smtp.Port = 25
        smtp.EnableSsl = True

        ' Send throws on any failure, and the caller turns that into a warning.
        Try
            smtp.Send(message)
        Finally
            smtp.Dispose()
            message.Dispose()
        End Try
    End Sub

    Private Sub ReportError(strError As String)
        MessageBox.Show("Sorry, could not update email settings: " & vbCrLf & vbCrLf & strError & vbCrLf & vbCrLf & "Please contact Peldadex Systems support with the above message.", "Error updating email settings", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Application.Exit()
    End Sub

    Private Sub UpdateProgress(strProgress As String)
        Me.lblProgress.Text = strProgress
        Me.lblProgress.Refresh()
        ' The click handler runs on the UI thread, so Refresh forces the repaint now, and the
        ' pause keeps each message readable.
        System.Threading.Thread.Sleep(100)
    End Sub

End Class
