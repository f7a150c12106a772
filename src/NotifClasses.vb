Option Explicit On 

Imports System.Drawing
Imports GsmLink

''' <summary>
''' NotifClasses only groups the channels. Each nested class keeps its settings in private
''' fields whose initial values match its LoadDefaultParameters. Each reads and saves those
''' settings as values under the same HKLM HealthMonitor\Notification registry key.
''' </summary>
Public Class NotifClasses

    ''''''''''''''''''''''''''''''''''''''''''
    'The PE Class
    ''''''''''''''''''''''''''''''''''''''''''
    Public Class ProcessEngine
        ''' <summary>
        ''' ProcessEngine keeps the alert rule, the timeout text and the log file path. Its Log
        ''' method is the one place here that appends to that file.
        ''' </summary>
        Private _NotificationRule As Integer = 1
        Private _NotificationTimeOut As String = "3 Hour"
        Private _LoggingFile As String = ""

        'Default Parameters Loader
        Public Sub LoadDefaultParameters()
            _NotificationRule = 1
            _NotificationTimeOut = "3 Hour"
            _LoggingFile = ""
        End Sub

        'Parameters Reader Function
        Public Function ReadParameters() As Boolean
            'Tries to get notification rule
            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Notification\NotificationRule", _NotificationRule) Then
                ' Reading stops at the first value that cannot be read, so later values are
                ' not attempted. Fields set by earlier reads are not put back.
                Return False
            End If

            'Tries to get notification timeout
            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Notification\NotificationTimeOut", _NotificationTimeOut) Then
                Return False
            End If

            'Tries to get logging file
            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Notification\LoggingFile", _LoggingFile) Then
                Return False
            End If

            ' True only when all three values were read.
            Return True
        End Function

        'Parameters Writter Function
        Public Function SaveParameters() As Boolean
            'Writes Notification Rule into Registry
            If Not WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Notification\NotificationRule", _NotificationRule) Then
                ' Saving also stops at the first failed write. Values already written stay in
                ' the registry, so False can leave the key partly updated. The Integer rule
                ' goes through WriteStringValue like the string fields.
                Return False
            End If

            'Write notification timeout into Registry
            If Not WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Notification\NotificationTimeOut", _NotificationTimeOut) Then
                Return False
            End If

            'Writes logging file into Registry
            If Not WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Notification\LoggingFile", _LoggingFile) Then
                Return False
            End If

            Return True
        End Function

        'Parameters Access
        Public Property Rule() As Integer
            Get
                Return _NotificationRule
            End Get
            Set(ByVal Value As Integer)
                _NotificationRule = Value
            End Set
        End Property

        Public Property TimeOut() As String
            Get
                Return _NotificationTimeOut
            End Get
            Set(ByVal Value As String)
                _NotificationTimeOut = Value
            End Set
        End Property

        Public Property LoggingFile() As String
            Get
                Return _LoggingFile
            End Get
            Set(ByVal Value As String)
                _LoggingFile = Value
            End Set
        End Property

        ''' <summary>
        ''' Appends one entry per call. An empty LoggingFile turns logging off. Any failure,
        ''' such as a bad path or an unavailable scripting runtime, is caught here, so callers
        ''' never see an exception from logging.
        ''' </summary>
        Public Sub Log(ByVal Message As String)
            Try
                If _LoggingFile <> "" Then
                    Dim fsoConnection As Object
                    Dim Stream As Object

                    ' Late-bound COM object, so the member calls below are resolved only at
                    ' run time.
                    fsoConnection = CreateObject("Scripting.FileSystemObject")
                    ' Mode 8 opens the file for appending, and True creates it when it does
                    ' not exist yet.
                    Stream = fsoConnection.OpenTextFile(_LoggingFile, 8, True)
                    ' Each entry is the current time, the message, then a dashed separator
                    ' line.
                    Stream.writeline(Now)
                    Stream.writeline(Message)
                    Stream.writeline("------------------------------------------------------------------------")
                    Stream.Close()
                End If
            Catch ex As Exception
            End Try
        End Sub


    End Class

    ''''''''''''''''''''''''''''''
    'The Email Notificator
    ''''''''''''''''''''''''''''''
    Public Class EMail
        ''' <summary>
        ''' These field values must stay equal to those set in LoadDefaultParameters, because
        ''' both are used as defaults.
        ''' </summary>
        Private _SMTPSenderAddress As String = "HealthMonitor@mydomain.com"
        Private _SMTPSenderName As String = "HealthMonitor"
        Private _SMTPReceiverAddress As String = "Administrator@mydomain.com"
        Private _SMTPServer As String = "[my smtp server address]"
        Private _SMTPAuthenticated As Boolean = False
        Private _SMTPAuthUsername As String = ""
        Private _SMTPAuthPassword As String = ""
        Private _SMTPEnabled As Boolean = False

        'Default Parameters Loader
        Public Sub LoadDefaultParameters()
            _SMTPSenderAddress = "HealthMonitor@mydomain.com"
            _SMTPSenderName = "HealthMonitor"
            _SMTPReceiverAddress = "Administrator@mydomain.com"
            _SMTPServer = "[my smtp server address]"
            _SMTPAuthenticated = False
            _SMTPAuthUsername = ""
            _SMTPAuthPassword = ""
            _SMTPEnabled = False
        End Sub

        'Parameters Reader Function
        Public Function ReadParameters() As Boolean
            'Tries to get SMTP Sender Address
            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Notification\SMTPSenderAddress", _SMTPSenderAddress) Then
                Return False
            End If

            'Tries to get SMTP Sender Name
            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Notification\SMTPSenderName", _SMTPSenderName) Then
                Return False
            End If

            'Tries to get SMTP Receiver Address
            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Notification\SMTPReceiverAddress", _SMTPReceiverAddress) Then
                Return False
            End If

            'Tries to get SMTP server
            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Notification\SMTPServer", _SMTPServer) Then
                Return False
            End If

            'Tries to get SMTP Server Authentication state
            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Notification\SMTPAuthenticated", _SMTPAuthenticated) Then
                Return False
            End If

            'Tries to get SMTP Server Authentication Username
            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Notification\SMTPAuthUsername", _SMTPAuthUsername) Then
                Return False
            End If

            'Tries to get SMTP Server Authentication Password 
            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Notification\SMTPAuthPassword", _SMTPAuthPassword) Then
                Return False
            End If

            'Tries to get SMTP enabled state
            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Notification\SMTPEnabled", _SMTPEnabled) Then
                Return False
            End If

            Return True
        End Function

        'Parameters Writter Function
        Public Function SaveParameters() As Boolean
            'Write SMTP Sender Address into Registry
            If Not WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Notification\SMTPSenderAddress", _SMTPSenderAddress) Then
                Return False
            End If

            'Write SMTP Sender Name into Registry
            If Not WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Notification\SMTPSenderName", _SMTPSenderName) Then
                Return False
            End If

            'Write SMTP Receiver Address into Registry
            If Not WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Notification\SMTPReceiverAddress", _SMTPReceiverAddress) Then
                Return False
            End If

            'Write SMTP Server into Registry
            If Not WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Notification\SMTPServer", _SMTPServer) Then
                Return False
            End If

            'Write SMTP Server Authentication state into Registry
            If Not WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Notification\SMTPAuthenticated", _SMTPAuthenticated) Then
                Return False
            End If

            'Write SMTP Server Authentication Username into Registry
            If Not WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Notification\SMTPAuthUsername", _SMTPAuthUsername) Then
                Return False
            End If

            'Write SMTP Server Authentication Password into Registry
            If Not WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Notification\SMTPAuthPassword", _SMTPAuthPassword) Then
                Return False
            End If

            'Write SMTP State into Registry
            If Not WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Notification\SMTPEnabled", _SMTPEnabled) Then
                Return False
            End If

            Return True
        End Function

        'Notification sending function
        Public Function Notify(ByVal Subject As String, ByVal MessageString As String) As Boolean
            ' The Try below covers building and sending, so every failure is logged and
            ' reported as False rather than thrown.
            Dim strBody As String
            Dim MailObj As New System.Web.Mail.MailMessage

            ' Line breaks in the message become <br> because the body goes out as HTML, where
            ' a bare CRLF would not start a new line.
            Try
                'Building Message
                strBody = "<html>" & _
                "<p align='center'>" & _
                "<font face='tahoma' size='2'>" & MessageString.Replace(vbCrLf, "<br>") & "<br><br>" & _
                "Visit&nbsp;" & _
                "<a href='http://www.status-watch.example'>" & _
                "http://www.status-watch.example</a></font></p></html>"

                'Filling Message's Fields
                MailObj.To = _SMTPReceiverAddress
                ' The sender name is wrapped in double quotes so a name with spaces or commas
                ' stays one display name in front of the address.
                MailObj.From = """" & _SMTPSenderName & """ <" & _SMTPSenderAddress & ">"
                MailObj.Subject = Subject
                MailObj.Body = strBody
                MailObj.BodyFormat = System.Web.Mail.MailFormat.Html

                'Setting the Message's Custom Header
                MailObj.Headers.Add("X-Mailer", "HealthMonitor (http:/www.status-watch.example)")

                'Setting the Server's Authentication Parameters if Necessary.
                If _SMTPAuthenticated = True Then
                    TextFileLogging("Activating SMTP Server Authentication")
                    ' The CDO value 1 selects basic authentication. The user name and password
                    ' fields are added only when authentication is switched on.
                    MailObj.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate", "1")
                    MailObj.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendusername", _SMTPAuthUsername)
                    MailObj.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendpassword", _SMTPAuthPassword)
                End If

                'Send the Message
                System.Web.Mail.SmtpMail.SmtpServer = _SMTPServer
                ' SmtpMail.SmtpServer is a shared setting for the whole process. It is set
                ' just before each send so that this instance's server is used.
                System.Web.Mail.SmtpMail.Send(MailObj)
                Return True
            Catch MailException As Exception
                ' ToString logs the full exception, including its stack trace, not only the
                ' message.
                TextFileLogging(MailException.ToString)
                Return False
            End Try
        End Function

        'Parameters Access
        Public Property SenderAddress() As String
            Get
                Return _SMTPSenderAddress
            End Get
            Set(ByVal Value As String)
                _SMTPSenderAddress = Value
            End Set
        End Property

        Public Property SenderName() As String
            Get
                Return _SMTPSenderName
            End Get
            Set(ByVal Value As String)
                _SMTPSenderName = Value
            End Set
        End Property

        Public Property ReceiverAddress() As String
            Get
                Return _SMTPReceiverAddress
            End Get
            Set(ByVal Value As String)
                _SMTPReceiverAddress = Value
            End Set
        End Property

        Public Property SMTPServer() As String
            Get
                Return _SMTPServer
            End Get
            Set(ByVal Value As String)
                _SMTPServer = Value
            End Set
        End Property

        Public Property SMTPAuthenticated() As Boolean
            Get
                Return _SMTPAuthenticated
            End Get
            Set(ByVal Value As Boolean)
                _SMTPAuthenticated = Value
            End Set
        End Property

        Public Property AuthUsername() As String
            Get
                Return _SMTPAuthUsername
            End Get
            Set(ByVal Value As String)
                _SMTPAuthUsername = Value
            End Set
        End Property

        Public Property AuthPassword() As String
            Get
                Return _SMTPAuthPassword
            End Get
            Set(ByVal Value As String)
                _SMTPAuthPassword = Value
            End Set
        End Property

        Public Property Enabled() As Boolean
            Get
                Return _SMTPEnabled
            End Get
            Set(ByVal Value As Boolean)
                _SMTPEnabled = Value
            End Set
        End Property

        ''' <summary>
        ''' The image is loaded again on every access of this property.
        ''' </summary>
        Public ReadOnly Property Icon() As Image
            Get
                Return GetImage("EmailNotification.ico")
            End Get
        End Property
    End Class

    ''''''''''''''''''''''''''''''
    'The Netsend Notificator
    ''''''''''''''''''''''''''''''
    Public Class NETSEND
        ''' <summary>
        ''' NETSEND sends the message to one receiver through the net send command. The receiver
        ''' address defaults to localhost.
        ''' </summary>
        Private _NETSENDReceiverAddress As String = "localhost"
        Private _NETSENDEnabled As Boolean = False

        'Default Parameters Loader
        Public Sub LoadDefaultParameters()
            _NETSENDReceiverAddress = "localhost"
            _NETSENDEnabled = False
        End Sub

        'Parameters Reader Function
        Public Function ReadParameters() As Boolean
            'Tries to get Netsend Receiver Address
            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Notification\NETSENDReceiverAddress", _NETSENDReceiverAddress) Then
                Return False
            End If

            'Tries to get Netsend enabling state
            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Notification\NETSENDEnabled", _NETSENDEnabled) Then
                Return False
            End If

            Return True
        End Function

        'Parameters Writter Function
        Public Function SaveParameters() As Boolean
            'Write Netsend Receiver Address into Registry
            If Not WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Notification\NETSENDReceiverAddress", _NETSENDReceiverAddress) Then
                Return False
            End If

            'Writes Netsend state into Registry
            If Not WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Notification\NETSENDEnabled", _NETSENDEnabled) Then
                Return False
            End If

            Return True
        End Function

        'Notification sending function
        Public Function Notify(ByVal Subject As String, ByVal MessageString As String) As Boolean
            ' Any error starting the command ends up as False.
            Try
                ' A blank or whitespace-only receiver returns False without running anything.
                If Trim(_NETSENDReceiverAddress) = "" Then Return False
                ' Double quotes in the message become single quotes so the text stays one
                ' quoted argument. AppWinStyle.Hide hides the window and Wait False returns at once,
                ' so True means only that the command was started, not that the message arrived.
                Shell("net send " & _NETSENDReceiverAddress & " """ & MessageString.Replace("""", "'") & """", AppWinStyle.Hide, False, -1)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        'Parameters Access
        Public Property ReceiverAddress() As String
            Get
                Return _NETSENDReceiverAddress
            End Get
            Set(ByVal Value As String)
                _NETSENDReceiverAddress = Value
            End Set
        End Property

        Public Property Enabled() As Boolean
            Get
                Return _NETSENDEnabled
            End Get
            Set(ByVal Value As Boolean)
                _NETSENDEnabled = Value
            End Set
        End Property

        Public ReadOnly Property Icon() As Image
            Get
                Return GetImage("NETSENDNotification.ico")
            End Get
        End Property
    End Class

    ''''''''''''''''''''''''''''
    'The SMS Notificator
    ''''''''''''''''''''''''''''
    Public Class SMS
        ''' <summary>
        ''' SMS keeps the receiver number and the COM port of the modem. The port string is what
        ''' TestPhone uses to reach the device.
        ''' </summary>
        Private _SMSReceiverNumber As String = ""
        Private _SMSComPort As String = ""
        Private _SMSEnabled As Boolean = False
        ''' <summary>
        ''' Kept as a field and replaced on every TestPhone and Notify call.
        ''' </summary>
        Private device As GsmLink.GsmDevice

        'Default Parameters Loader
        Public Sub LoadDefaultParameters()
            _SMSReceiverNumber = ""
            _SMSComPort = ""
            _SMSEnabled = False
        End Sub

        'Parameters Reader Function
        Public Function ReadParameters() As Boolean
            'Tries to get SMS Receiver Number
            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Notification\SMSReceiverNumber", _SMSReceiverNumber) Then
                Return False
            End If

            'Tries to get SMS Com Port
            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Notification\SMSComPort", _SMSComPort) Then
                Return False
            End If

            'Tries to get SMS enabling state
            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Notification\SMSEnabled", _SMSEnabled) Then
                Return False
            End If

            Return True
        End Function

        'Parameters Writter Function
        Public Function SaveParameters() As Boolean
            'Write SMS Receiver Number into Registry
            If Not WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Notification\SMSReceiverNumber", _SMSReceiverNumber) Then
                Return False
            End If

            'Write SMS Com Port into Registry
            If Not WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Notification\SMSComPort", _SMSComPort) Then
                Return False
            End If

            'Writes SMS state into Registry
            If Not WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Notification\SMSEnabled", _SMSEnabled) Then
                Return False
            End If

            Return True
        End Function

        'Notification sending function
        Public Function Notify(ByVal Subject As String, ByVal MessageString As String) As Boolean
            Try
                ' A blank receiver number or port returns False without reaching the modem.
                If Trim(_SMSReceiverNumber) = "" Or Trim(_SMSComPort) = "" Then Return False
                device = New GsmLink.GsmDevice("notify", GsmLink.Comm.CommDriverFactory.GetCommDriver(_SMSComPort))
                device.Start()
                device.SendMessage(_SMSReceiverNumber, MessageString)
                device.Stop()
                Return True
            Catch ex As Exception
                ' A modem that started is stopped again, so that its port is free for later use.
                If Not device Is Nothing AndAlso device.IsStarted Then device.Stop()
                TextFileLogging(ex.Message)
                Return False
            End Try
        End Function

        'Functions to test the phone
        Function TestPhone() As String
            Try
                ' ----- Try to create an instance of GsmDevice
                If Trim(_SMSComPort) = "" Then
                    ' An empty or blank port is reported in a message box. It is not returned
                    ' as text.
                    MsgBox("No valid Com Port")
                    ' Exit Function leaves the result as Nothing. The same happens when the
                    ' modem starts and its details are shown, so only an exception produces
                    ' returned text.
                    Exit Function
                End If

                ' The device is built fresh from the stored port string on each test.
                device = New GsmLink.GsmDevice("test", GsmLink.Comm.CommDriverFactory.GetCommDriver(_SMSComPort))
                ' ----- The Start method will connect the GsmDevice to the GSM modem and 
                ' ----- initialize it.
                device.Start()
                ' if the connection is successful and the modem has been initialized
                ' without errors, the IsStarted property returns True
                If device.IsStarted = True Then
                    ' ----- The properties Manufacturer, Model and SerialNumber of the 
                    ' ----- GsmDevice class return information about the modem
                    Dim msgText As String
                    ' Manufacturer, model and serial number are read only after IsStarted is
                    ' True, that is, once the modem is connected and initialised.
                    msgText = "Manufacturer: " & device.Manufacturer & _
                            vbCrLf
                    msgText = msgText & "Model: " & device.Model & _
                                                 vbCrLf
                    msgText = msgText & "Serial N.: " & device.SerialNumber & _
                                                        vbCrLf

                    MsgBox(msgText, vbOKOnly + vbInformation, "HealthMonitor Interface")
                    ' On the started path, Stop follows the closed message box; a failure after
                    ' Start stops the device in the Catch below.
                    device.Stop()
                End If
            Catch ex As Exception
                If Not device Is Nothing AndAlso device.IsStarted Then device.Stop()
                ' The failure text goes back to the caller and is not shown here.
                Return "Failed to test phone" & vbCrLf & ex.Message
            End Try
        End Function

        'Parameters Access
        Public Property SMSReceiverNumber() As String
            Get
                Return _SMSReceiverNumber
            End Get
            Set(ByVal Value As String)
                _SMSReceiverNumber = Value
            End Set
        End Property

        Public Property SMSComPort() As String
            Get
                Return _SMSComPort
            End Get
            Set(ByVal Value As String)
                _SMSComPort = Value
            End Set
        End Property

        Public Property Enabled() As Boolean
            Get
                Return _SMSEnabled
            End Get
            Set(ByVal Value As Boolean)
                _SMSEnabled = Value
            End Set
        End Property

        Public ReadOnly Property Icon() As Image
            Get
                Return GetImage("SMSNotification.ico")
            End Get
        End Property
    End Class

    ''''''''''''''''''''''''''''''
    'The Script Notificator
    ''''''''''''''''''''''''''''''
    Public Class Script
        ''' <summary>
        ''' Script runs an external program with arguments built from a template. %S stands for
        ''' the subject and %M for the message.
        ''' </summary>
        Private _ScriptPath As String = ""
        ''' <summary>
        ''' The CRLF symbol replaces line breaks in the arguments, since a single command line
        ''' cannot carry them. By default it is a line break itself, which leaves the text
        ''' unchanged.
        ''' </summary>
        Private _ScriptCRLFSymbol As String = vbCrLf
        Private _ScriptArguments As String = ""
        Private _ScriptEnabled As Boolean = False

        'Default Parameters Loader
        Public Sub LoadDefaultParameters()
            _ScriptPath = ""
            _ScriptArguments = ""
            _ScriptEnabled = False
            _ScriptCRLFSymbol = vbCrLf
        End Sub

        'Parameters Reader Function
        Public Function ReadParameters() As Boolean
            'Tries to get script file path
            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Notification\ScriptPath", _ScriptPath) Then
                Return False
            End If

            'Tries to get script arguments
            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Notification\ScriptArguments", _ScriptArguments) Then
                Return False
            End If

            'Tries to get script enabling state
            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Notification\ScriptEnabled", _ScriptEnabled) Then
                Return False
            End If

            'Tries to get Script Symbol string
            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Notification\ScriptCRLFSymbol", _ScriptCRLFSymbol) Then
                Return False
            End If

            Return True
        End Function

        'Parameters Writter Function
        Public Function SaveParameters() As Boolean
            'Write script path into Registry
            If Not WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Notification\ScriptPath", _ScriptPath) Then
                Return False
            End If

            'Write script arguments into Registry
            If Not WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Notification\ScriptArguments", _ScriptArguments) Then
                Return False
            End If

            'Writes script state into Registry
            If Not WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Notification\ScriptEnabled", _ScriptEnabled) Then
                Return False
            End If

            'Writes Script Symbol string into Registry
            If Not WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Notification\ScriptCRLFSymbol", _ScriptCRLFSymbol) Then
                Return False
            End If

            Return True
        End Function

        'Notification sending function
        Public Function Notify(ByVal Subject As String, ByVal MessageString As String) As Boolean
            Try
                ' A blank path returns False before any process is created.
                If Trim(_ScriptPath) = "" Then Return False

                Dim ScriptProc As New Process()
                Dim ScriptArguments As String

                ScriptArguments = _ScriptArguments

                ' Each placeholder is replaced by quoted text with inner double quotes turned
                ' into single quotes, so the value stays one argument. For example, subject
                ' Disk "C" low with template %S gives "Disk 'C' low". Because %S is filled
                ' first, a literal %M inside the subject is replaced by the message too.
                ScriptArguments = ScriptArguments.Replace("%S", """" & Subject.Replace("""", "'") & """") 'Linking Message subject in case it has a 2 or more words
                ScriptArguments = ScriptArguments.Replace("%M", """" & MessageString.Replace("""", "'") & """") 'Linking Message body in case it has a  2 or more words
                'correcting error message appearing in Windows2000

                ScriptArguments = ScriptArguments.Replace(vbCrLf, _ScriptCRLFSymbol)

                ' Line breaks were swapped for the symbol after the placeholders were filled,
                ' so the swap also covers line breaks brought in by the subject and the
                ' message.
                ScriptProc.StartInfo.FileName = _ScriptPath
                ScriptProc.StartInfo.Arguments = ScriptArguments
                ScriptProc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden 'hides cmd.exe box
                ' Together with the hidden window style, this keeps a console window from
                ' appearing for script hosts such as cmd.exe.
                ScriptProc.StartInfo.CreateNoWindow = True
                ScriptProc.Start()
                'Wait for no more than 1 second for the child process to die 
                'The wait is blocking so we must consider it is safer for our propram 
                'to continue running even if the child script is stil running
                ScriptProc.WaitForExit(1000)
                ' After the one-second wait, a script still running is killed and reported as
                ' failed. A script must finish within a second to count as sent. The exit code
                ' is not checked, so True means only that the process ended.
                If ScriptProc.HasExited = False Then
                    ScriptProc.Kill()
                    ScriptProc.Dispose()
                    Return False
                Else
                    ScriptProc.Dispose()
                    Return True
                End If
            Catch ex As Exception
                'Writes notification error
                TextFileLogging(ex.Message)
                ' Errors such as a missing script file are written to the text log and give
                ' False.
                Return False
            End Try
        End Function

        'Parameters Access
        Public Property ScriptPath() As String
            Get
                Return _ScriptPath
            End Get
            Set(ByVal Value As String)
                _ScriptPath = Value
            End Set
        End Property

        Public Property ScriptArguments() As String
            Get
                Return _ScriptArguments
            End Get
            Set(ByVal Value As String)
                _ScriptArguments = Value
            End Set
        End Property

        Public Property ScriptCRLFSymbol() As String
            Get
                Return _ScriptCRLFSymbol
            End Get
            Set(ByVal Value As String)
                _ScriptCRLFSymbol = Value
            End Set
        End Property

        Public Property Enabled() As Boolean
            Get
                Return _ScriptEnabled
            End Get
            Set(ByVal Value As Boolean)
                _ScriptEnabled = Value
            End Set
        End Property

        Public ReadOnly Property Icon() As Image
            Get
                Return GetImage("ScriptNotification.ico")
            End Get
        End Property
    End Class
End Class
