' Settings saved and read through the registry, and ProcessEngine.Log.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The tests here share registry keys and the log file, so the assembly attribute above runs them
''' one at a time.
''' </summary>
Public Class SettingsTests
    Shared Sub New()
        ' Mono keeps the registry under MONO_REGISTRY_PATH: a fresh folder keeps the tests off the
        ' machine's own settings.
        Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Folder)
    End Sub

    ''' <summary>
    ''' Only writable properties are compared; read-only ones such as Icon are skipped. Expected's
    ''' property list is also read on Actual, so both must be the same type.
    ''' </summary>
    Private Shared Sub AssertSameSettings(ByVal Expected As Object, ByVal Actual As Object)
        For Each Setting As Reflection.PropertyInfo In Expected.GetType().GetProperties()
            If Setting.CanWrite Then Assert.Equal(Setting.GetValue(Expected), Setting.GetValue(Actual))
        Next
    End Sub

    <Fact>
    Public Sub SavedSettingsAreReadBackAndDefaultsMatchANewInstance()
        ' Each object holds values that differ from its defaults, so a read that silently fell
        ' back to defaults would fail the comparison.
        Dim Channels As Object() = {
            New NotifClasses.ProcessEngine With {.Rule = 2, .TimeOut = "5 Minute", .LoggingFile = "/tmp/alerts.log"},
            New NotifClasses.EMail With {.SenderAddress = "monitor@example.org", .SenderName = "Monitor", .ReceiverAddress = "admin@example.org",
                .SMTPServer = "mail.example.org", .SMTPAuthenticated = True, .AuthUsername = "user", .AuthPassword = "secret", .Enabled = True},
            New NotifClasses.NETSEND With {.ReceiverAddress = "desk1", .Enabled = True},
            New NotifClasses.SMS With {.SMSReceiverNumber = "+15550100", .SMSComPort = "COM3", .Enabled = True},
            New NotifClasses.Script With {.ScriptPath = "/bin/sh", .ScriptArguments = "-c %M", .ScriptCRLFSymbol = " | ", .Enabled = True}}
        For Each Changed As Object In Channels
            Assert.True(Changed.SaveParameters())
            ' A fresh instance must take every setting from the registry alone.
            Dim Reader As Object = Activator.CreateInstance(Changed.GetType())
            Assert.True(Reader.ReadParameters())
            AssertSameSettings(Changed, Reader)

            ' The defaults, as a first start saves them, come back as a new instance holds them.
            Changed.LoadDefaultParameters()
            ' After LoadDefaultParameters the object must equal a new instance. Then the defaults
            ' are saved and read back as well.
            AssertSameSettings(Activator.CreateInstance(Changed.GetType()), Changed)
            Assert.True(Changed.SaveParameters())
            Assert.True(Reader.ReadParameters())
            AssertSameSettings(Changed, Reader)
        Next
    End Sub

    <Fact>
    Public Sub ReadParametersFailsOnAMissingValue()
        Dim Phone As New NotifClasses.SMS
        ' Saving first writes every value, so the only missing one is the value deleted below.
        Assert.True(Phone.SaveParameters())
        ' Opened writable, as DeleteValue needs.
        Using Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\HealthMonitor\Notification", True)
            Key.DeleteValue("SMSEnabled")
        End Using
        Assert.False(Phone.ReadParameters())
    End Sub

    <Fact>
    Public Sub LogAppendsTimeMessageAndSeparatorOnlyWithALoggingFile()
        Dim LogFile As String = IO.Path.GetTempFileName()
        Dim Engine As New NotifClasses.ProcessEngine With {.LoggingFile = LogFile}
        Engine.Log("first entry")
        Engine.Log("second entry")
        Dim Lines As String() = IO.File.ReadAllLines(LogFile)
        ' GetTempFileName leaves the file empty, and each Log call adds a time, the message and a
        ' 72-dash separator. Two calls give 6 lines, with the second entry's time at index 3.
        Assert.Equal(6, Lines.Length)
        Assert.True(Date.TryParse(Lines(3), Nothing))
        Assert.Equal("second entry", Lines(4))
        Assert.Equal(New String("-"c, 72), Lines(5))

        Engine.LoggingFile = ""
        Engine.Log("not written")
        ' With an empty LoggingFile nothing is appended, so the count stays at 6.
        Assert.Equal(6, IO.File.ReadAllLines(LogFile).Length)
    End Sub
End Class
