' The channels' Notify, SMS.TestPhone and the icons.
Imports System.Net
Imports System.Windows.Forms

Public Class ChannelTests
    ''' <summary>
    ''' Log file in the test binaries' folder. The failure tests compare its length before and after
    ''' a call, and expect a failing Notify to have added to it.
    ''' </summary>
    Private Shared ReadOnly ProgramLog As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "log.txt")

    Private Shared Function LogLength() As Long
        ' A missing log counts as length 0, so an entry that creates the file still shows as
        ' growth.
        Return If(IO.File.Exists(ProgramLog), New IO.FileInfo(ProgramLog).Length, 0)
    End Function

    ' Waits, bounded, until File holds Text.
    Private Shared Function Arrived(ByVal File As String, ByVal Text As String) As Boolean
        ' 50 tries at 100 ms give up after about five seconds. It returns False instead of
        ' throwing, so the caller's Assert reports the miss.
        For Attempt As Integer = 1 To 50
            If IO.File.Exists(File) AndAlso IO.File.ReadAllText(File).Contains(Text) Then Return True
            Threading.Thread.Sleep(100)
        Next
        Return False
    End Function

    ' A loopback SMTP server that takes one mail and returns the whole dialogue it received.
    Private Shared Function ReceiveOneMail(ByVal Listener As Sockets.TcpListener) As String
        ' Serves a single client. It sends the greeting first, replies 354 to DATA, 250 after the
        ' lone "." that ends the body, and 221 to QUIT, which ends the loop. Anything else gets
        ' 250. Every line is recorded, body lines included.
        Using Client As Sockets.TcpClient = Listener.AcceptTcpClient()
            Dim Reader As New IO.StreamReader(Client.GetStream())
            Dim Writer As New IO.StreamWriter(Client.GetStream()) With {.AutoFlush = True, .NewLine = vbCrLf}
            Dim Received As New Text.StringBuilder()
            Dim InData As Boolean = False
            Writer.WriteLine("220 localhost")
            Dim Line As String = Reader.ReadLine()
            Do While Line IsNot Nothing
                Received.AppendLine(Line)
                If InData Then
                    ' Inside DATA only a line holding just "." ends the body; other body lines get
                    ' no reply.
                    If Line = "." Then InData = False : Writer.WriteLine("250 queued")
                ElseIf Line.StartsWith("DATA") Then
                    InData = True : Writer.WriteLine("354 end with .")
                ElseIf Line.StartsWith("QUIT") Then
                    Writer.WriteLine("221 bye") : Exit Do
                Else
                    Writer.WriteLine("250 ok")
                End If
                Line = Reader.ReadLine()
            Loop
            Return Received.ToString()
        End Using
    End Function

    <Fact>
    Public Sub EMailSendsAnHtmlMailToTheServer()
        Dim Listener As New Sockets.TcpListener(IPAddress.Loopback, 25)
        ' Started before Notify runs so the connection is not refused. Finally stops it even when
        ' an assertion fails.
        Listener.Start()
        Try
            ' AcceptTcpClient blocks, so the server runs on its own task while Notify runs on this
            ' thread.
            Dim Server = Threading.Tasks.Task.Run(Function() ReceiveOneMail(Listener))
            Dim Mail As New NotifClasses.EMail With {.SMTPServer = "localhost", .ReceiverAddress = "admin@example.org",
                .SenderName = "Disk Watch", .SenderAddress = "watch@example.org"}
            Assert.True(Mail.Notify("Disk low", "C: at 95%" & vbCrLf & "D: at 80%"))
            ' Up to ten seconds for the dialogue to finish, so a stalled exchange fails instead of
            ' hanging the run.
            Assert.True(Server.Wait(10000))
            Assert.Contains("admin@example.org", Server.Result)
            Assert.Contains("From: ""Disk Watch"" <watch@example.org>", Server.Result)
            Assert.Contains("Subject: Disk low", Server.Result)
            Assert.Contains("X-Mailer: HealthMonitor", Server.Result)
            ' The CRLF between the two lines is expected as <br> in the HTML body.
            Assert.Contains("C: at 95%<br>D: at 80%", Server.Result)
        Finally
            Listener.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub EMailToAnUnreachableServerGivesFalseAndALogEntry()
        Dim Before As Long = LogLength()
        Dim Mail As New NotifClasses.EMail With {.SMTPServer = "127.0.0.2"}
        Assert.False(Mail.Notify("Disk low", "C: at 95%"))
        Assert.True(LogLength() > Before)
    End Sub

    <Fact>
    Public Sub NetSendDeliversTheMessageWithSingleQuotes()
        ' A fresh GUID keeps lines left in the shared netsend.txt by earlier runs from satisfying
        ' the check.
        Dim Token As String = Guid.NewGuid().ToString()
        Assert.True(New NotifClasses.NETSEND With {.ReceiverAddress = "desk1"}.Notify("ignored", "Disk ""C"" low " & Token))
        ' The expected line is receiver, tab, message, with the message's double quotes turned
        ' into single ones.
        Assert.True(Arrived(IO.Path.Combine(IO.Path.GetTempPath(), "netsend.txt"), "desk1" & vbTab & "Disk 'C' low " & Token))
        ' A receiver of only a space is expected to give False.
        Assert.False(New NotifClasses.NETSEND With {.ReceiverAddress = " "}.Notify("ignored", "Disk low"))
    End Sub

    <Fact>
    Public Sub ScriptGetsQuotedSubjectAndMessage()
        Dim Output As String = IO.Path.GetTempFileName()
        ' With sh -c, the first word after the command string becomes $0 and the next $1. So %S
        ' feeds $0 and %M feeds $1, and the message's CRLF becomes " | ": "line one | line two".
        Dim Runner As New NotifClasses.Script With {.ScriptPath = "/bin/sh", .ScriptCRLFSymbol = " | ",
            .ScriptArguments = "-c ""echo [$0][$1] > " & Output & """ %S %M"}
        Assert.True(Runner.Notify("Disk ""C"" low", "line one" & vbCrLf & "line two"))
        ' Trim drops the newline that echo adds.
        Assert.Equal("[Disk 'C' low][line one | line two]", IO.File.ReadAllText(Output).Trim())
    End Sub

    <Fact>
    Public Sub ScriptFailsWhenSlowBlankOrMissing()
        ' A script still running after five seconds, a blank path and a missing file are each
        ' expected to give False. Only the missing file is checked for a log entry.
        Assert.False(New NotifClasses.Script With {.ScriptPath = "/bin/sleep", .ScriptArguments = "5"}.Notify("s", "m"))
        Assert.False(New NotifClasses.Script With {.ScriptPath = " "}.Notify("s", "m"))
        Dim Before As Long = LogLength()
        Assert.False(New NotifClasses.Script With {.ScriptPath = "/no/such/script"}.Notify("s", "m"))
        Assert.True(LogLength() > Before)
    End Sub

    <Fact>
    Public Sub SmsSendsTheMessageThroughTheModem()
        Dim Token As String = Guid.NewGuid().ToString()
        Assert.True(New NotifClasses.SMS With {.SMSReceiverNumber = "+15550100", .SMSComPort = "COM3"}.Notify("ignored", "Disk low " & Token))
        Assert.True(Arrived(IO.Path.Combine(IO.Path.GetTempPath(), "gsmlink-COM3.txt"), "+15550100" & vbTab & "Disk low " & Token))
    End Sub

    <Fact>
    Public Sub SmsFailsWithoutNumberOrWithABadPort()
        Assert.False(New NotifClasses.SMS With {.SMSReceiverNumber = "", .SMSComPort = "COM3"}.Notify("s", "m"))
        Assert.False(New NotifClasses.SMS With {.SMSReceiverNumber = "+15550100", .SMSComPort = "LPT1"}.Notify("s", "m"))
    End Sub

    ' Calls TestPhone, closing any message box it shows; Shown gets the boxes' titles.
    Private Shared Function TestPhoneClosingBoxes(ByVal Phone As NotifClasses.SMS, ByRef Shown As String) As String
        Dim Seen As String = Nothing
        ' A Windows Forms timer ticks through the message loop that a modal box runs, so it can
        ' close the box while TestPhone waits on it.
        Dim Closer As New Timer With {.Interval = 200}
        AddHandler Closer.Tick, Sub()
                                    ' ToArray copies the list first, because closing a form
                                    ' changes OpenForms during the loop.
                                    For Each Box As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                        Seen &= Box.Text
                                        Box.Close()
                                    Next
                                End Sub
        Closer.Start()
        Try
            Return Phone.TestPhone()
        Finally
            ' Shown stays Nothing when no box appeared, and it is set even when TestPhone throws.
            Closer.Stop()
            Shown = Seen
        End Try
    End Function

    <Fact>
    Public Sub TestPhoneShowsTheModemOrReturnsTheFailure()
        Dim Shown As String = Nothing
        ' A good port is expected to return Nothing and show a box with that title.
        Assert.Null(TestPhoneClosingBoxes(New NotifClasses.SMS With {.SMSComPort = "COM3"}, Shown))
        Assert.Contains("HealthMonitor Interface", Shown)
        Assert.Null(TestPhoneClosingBoxes(New NotifClasses.SMS With {.SMSComPort = ""}, Shown))
        Assert.NotNull(Shown)
        ' A bad port is expected to return a failure text naming the port, and to show no box.
        Dim Failure As String = TestPhoneClosingBoxes(New NotifClasses.SMS With {.SMSComPort = "LPT1"}, Shown)
        Assert.StartsWith("Failed to test phone" & vbCrLf, Failure)
        Assert.Contains("LPT1", Failure)
        Assert.Null(Shown)
    End Sub

    <Fact>
    Public Sub EveryChannelHasAnIcon()
        Assert.NotNull(New NotifClasses.EMail().Icon)
        Assert.NotNull(New NotifClasses.NETSEND().Icon)
        Assert.NotNull(New NotifClasses.SMS().Icon)
        Assert.NotNull(New NotifClasses.Script().Icon)
    End Sub
End Class
