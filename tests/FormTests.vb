Imports System.IO
Imports Xunit

' Drives the form as a user does. Under Mono "C:\" and "D:\" are folders in the working directory, so each
' run lays out its televet folders in a new one. Mail goes to the stand-in of stubs/mailserver.sh.
Public Class FormTests
    ''' <summary>
    ''' Old-style smtp.ini: a server line, then a password line whose key is in lower case and
    ''' padded with spaces. The update is expected to keep the server line and replace this password
    ''' line with strRightFile.
    ''' </summary>
    Const strOldFile As String = "SMTP server=auth.smtp.oneandone.co.uk" & vbCrLf & "  smtp password = old_SMTP_PASSWORD_placeholder" & vbCrLf
    ''' <summary>
    ''' The password line the update writes. A folder whose smtp.ini already equals this gets no
    ''' backup and is left out of the mail.
    ''' </summary>
    Const strRightFile As String = "SMTP Password=SMTP_PASSWORD_PLACEHOLDER" & vbCrLf

    Private Shared Sub NewDrives()
        ' GetRandomFileName gives a new name on each call. FullName is absolute, so later relative
        ' paths such as "C:\/televet1" resolve beneath it.
        Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    End Sub

    Private Shared Sub Lay(strFolder As String, strFile As String, strText As String)
        Directory.CreateDirectory(strFolder)
        File.WriteAllText(strFolder & "\" & strFile, strText)
    End Sub

    ''' <summary>
    ''' Pumps messages so the form's own handlers keep running on this thread. It gives up after 40
    ''' seconds and returns the elapsed seconds either way, so callers must check btnGo themselves.
    ''' </summary>
    Private Shared Function WaitUntilReady(frm As frmTelUpdatePeldadexEmailSettings) As Double
        Dim started = Now
        Do Until frm.btnGo.Enabled OrElse (Now - started).TotalSeconds > 40
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return (Now - started).TotalSeconds
    End Function

    ' Shows the form, waits for "Update settings", presses it and closes the message box that ends the
    ' job. Returns the box's caption.
    Private Shared Function RunJob() As String
        Dim frm As New frmTelUpdatePeldadexEmailSettings
        frm.Show()
        WaitUntilReady(frm)
        Dim strCaption As String = Nothing
        ' This is a WinForms timer, so it ticks inside the message box's modal loop. PerformClick
        ' returns only after the handler ends, which needs the box to be closed.
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               ' The list is copied first because closing a form changes OpenForms
                               ' during the loop. If several boxes appear, only the last caption
                               ' is kept.
                               For Each f In Application.OpenForms.Cast(Of Form).ToList
                                   If f IsNot frm Then strCaption = f.Text : f.Close()
                               Next
                           End Sub
        t.Start()
        frm.btnGo.PerformClick()
        t.Stop()
        Return strCaption
    End Function

    Private Shared Function Mails() As List(Of String)
        ' Delivered messages land in the "new" subfolder of MAILBOX. A missing folder counts as no
        ' mail, so the first message still shows as new.
        Dim strDir = Path.Combine(Environment.GetEnvironmentVariable("MAILBOX"), "new")
        If Not Directory.Exists(strDir) Then Return New List(Of String)
        Return Directory.GetFiles(strDir).Select(Function(f) File.ReadAllText(f)).ToList
    End Function

    Private Shared Function NewMail(lstBefore As List(Of String)) As String
        ' Except compares whole texts, so it fails unless exactly one message not seen before has
        ' arrived.
        Return Assert.Single(Mails().Except(lstBefore))
    End Function

    Private Shared Function Backups(strFolder As String) As String()
        ' Backups sit directly in "C:\". They are matched by the folder name followed by "\SMTP_"
        ' anywhere in the path.
        Return Directory.GetFiles("C:\").Where(Function(f) f.Contains(strFolder & "\SMTP_")).ToArray
    End Function

    Private Shared Function Files() As Dictionary(Of String, String)
        ' Maps each file's relative path to its text. Comparing two snapshots catches any file
        ' that was added, removed or edited.
        Return Directory.GetFiles(".", "*", SearchOption.AllDirectories).ToDictionary(Function(f) f, Function(f) File.ReadAllText(f))
    End Function

    <Fact>
    Public Sub StartShowsVersionWaitsThenEnablesUpdate()
        Using frm As New frmTelUpdatePeldadexEmailSettings
            frm.Show()
            Assert.Equal("Update Peldadex Email Settings v1.00", frm.Text)
            Assert.Equal("Preparing settings, please wait...", frm.lblProgress.Text)
            Assert.True(frm.pbWaitingForAVG.Visible)
            Assert.False(frm.btnGo.Enabled)
            ' Start-up must hold btnGo disabled for 19 to 30 seconds.
            Assert.InRange(WaitUntilReady(frm), 19.0, 30.0)
            Assert.Equal("Ready to start", frm.lblProgress.Text)
            Assert.False(frm.pbWaitingForAVG.Visible)
            Assert.True(frm.btnGo.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub UpdateFixesOldLineWritesMissingFileLeavesRightOneAndMailsTheUpdated()
        NewDrives()
        ' televet1 has the old line, televet2 is an empty folder, and televet3 is already right.
        ' So 2 folders should change.
        Lay("C:\/televet1", "smtp.ini", strOldFile)
        Directory.CreateDirectory("D:\/televet2")
        Lay("C:\/televet3", "smtp.ini", strRightFile)
        Dim lstMails = Mails()

        Assert.Equal("Thanks for your help!", RunJob())

        Assert.Equal("SMTP server=auth.smtp.oneandone.co.uk" & vbCrLf & strRightFile, File.ReadAllText("C:\/televet1\SMTP.ini"))
        Assert.Equal(strOldFile, File.ReadAllText(Assert.Single(Backups("televet1"))))
        ' Only the server line and the trailing password line of the newly written file are
        ' checked.
        Dim strWritten = File.ReadAllText("D:\/televet2\SMTP.ini")
        Assert.Contains("SMTP server=auth.smtp.oneandone.co.uk" & vbCrLf, strWritten)
        Assert.EndsWith(vbCrLf & strRightFile, strWritten)
        Assert.Equal(strRightFile, File.ReadAllText("C:\/televet3\smtp.ini"))
        Assert.Empty(Backups("televet3"))
        Dim strMail = NewMail(lstMails)
        Assert.Contains("2 folders updated: ", strMail)
        Assert.Contains(vbTab & "C:\/televet1", strMail)
        Assert.Contains(vbTab & "D:\/televet2", strMail)
        Assert.DoesNotContain("televet3", strMail)
        Assert.Contains("Subject: " & Environment.MachineName & " - Email settings updated", strMail)
    End Sub

    <Fact>
    Public Sub NothingToDoEndsWithoutChanges()
        NewDrives()
        ' With no televet folders, the job ends with the error caption.
        Assert.Equal("Error updating email settings", RunJob())

        NewDrives()
        Lay("C:\/televet1", "smtp.ini", strRightFile)
        ' This matches strRightFile in key and value apart from letter case and spacing. The run
        ' must treat it as already correct: no file written, no mail sent, and a short "Thanks"
        ' caption.
        Lay("D:\/televet2", "smtp.ini", strOldFile.Replace("old_", ""))
        Dim dicBefore = Files()
        Dim lstMails = Mails()
        Assert.Equal("Thanks", RunJob())
        Assert.Equal(dicBefore, Files())
        Assert.Equal(lstMails, Mails())
    End Sub

    <Fact>
    Public Sub MailNamesThePracticeOrElseTheMachine()
        ' Each case pairs the pracdets.ini text with the expected sender name. The key is matched
        ' ignoring case and spaces, and the value stops at the next "=" and is trimmed, so "Hill
        ' Vets=Ltd " gives "Hill Vets". A blank name falls back to the machine name.
        For Each c In {({"Practice Name=Vale Vets", "Vale Vets"}), ({"Town=Vale" & vbCrLf & " practice name = Hill Vets=Ltd ", "Hill Vets"}), ({"Practice Name= ", Environment.MachineName})}
            NewDrives()
            Lay("C:\/televet1", "smtp.ini", strOldFile)
            Lay("C:\/televet1", "pracdets.ini", c(0))
            Dim lstMails = Mails()
            Assert.Equal("Thanks for your help!", RunJob())
            Dim strMail = NewMail(lstMails)
            Assert.Contains("From: """ & c(1) & """ <notify@mailhost.example>", strMail)
            Assert.Contains("Subject: " & c(1) & " - Email settings updated", strMail)
            Assert.Contains("1 folders updated: ", strMail)
        Next
    End Sub
End Class
