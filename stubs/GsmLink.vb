' Stand-in for GsmLink, the GSM modem library, and for the modem itself: neither can be had on this
' machine. It holds only the members that Notifications calls. A port named COM1, COM2, ... opens;
' any other name fails. A sent message is appended to gsmlink-<port>.txt in the temp folder.
Namespace GsmLink.Comm
    Public Class CommDriver
        Public ReadOnly PortName As String

        Public Sub New(ByVal PortName As String)
            Me.PortName = PortName
        End Sub
    End Class

    Public Class CommDriverFactory
        Public Shared Function GetCommDriver(ByVal PortName As String) As CommDriver
            Return New CommDriver(PortName)
        End Function
    End Class
End Namespace

Namespace GsmLink
    Public Class GsmDevice
        Private ReadOnly _Name As String
        Private ReadOnly _Driver As Comm.CommDriver
        Private _IsStarted As Boolean = False

        Public Sub New(ByVal Name As String, ByVal Driver As Comm.CommDriver)
            _Name = Name
            _Driver = Driver
        End Sub

        Public Sub Start()
            If Not System.Text.RegularExpressions.Regex.IsMatch(_Driver.PortName, "^COM[1-9][0-9]*$") Then
                Throw New System.IO.IOException("Cannot open port '" & _Driver.PortName & "': not a serial port name")
            End If
            _IsStarted = True
        End Sub

        Public Sub [Stop]()
            _IsStarted = False
        End Sub

        Public ReadOnly Property IsStarted() As Boolean
            Get
                Return _IsStarted
            End Get
        End Property

        Public ReadOnly Property Manufacturer() As String
            Get
                Return "GsmLink stand-in"
            End Get
        End Property

        Public ReadOnly Property Model() As String
            Get
                Return "Stand-in modem on " & _Driver.PortName
            End Get
        End Property

        Public ReadOnly Property SerialNumber() As String
            Get
                Return "STAND-IN-" & _Name
            End Get
        End Property

        Public Sub SendMessage(ByVal Number As String, ByVal Text As String)
            If Not _IsStarted Then Throw New InvalidOperationException("The device is not started")
            System.IO.File.AppendAllText(System.IO.Path.Combine(System.IO.Path.GetTempPath(), "gsmlink-" & _Driver.PortName & ".txt"), Number & vbTab & Text & vbLf)
        End Sub
    End Class
End Namespace
