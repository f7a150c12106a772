' The host's part: loads each channel's settings (saving the defaults on a first run), then
' notifies through every enabled channel and logs the result.
Module Program
    Function Main(ByVal Args As String()) As Integer
        If Args.Length <> 2 Then
            Console.WriteLine("usage: Example.exe SUBJECT MESSAGE")
            Return 2
        End If

        Dim Engine As New Notifications.NotifClasses.ProcessEngine()
        If Not Engine.ReadParameters() Then
            Engine.LoadDefaultParameters()
            Engine.SaveParameters()
        End If

        Dim Channels As Object() = {New Notifications.NotifClasses.EMail(), New Notifications.NotifClasses.NETSEND(), _
            New Notifications.NotifClasses.SMS(), New Notifications.NotifClasses.Script()}
        For Each Channel As Object In Channels
            If Not Channel.ReadParameters() Then
                Channel.LoadDefaultParameters()
                Channel.SaveParameters()
            End If
            If Channel.Enabled Then
                Dim Line As String = Channel.GetType().Name & ": " & Channel.Notify(Args(0), Args(1))
                Console.WriteLine(Line)
                Engine.Log(Line)
            End If
        Next
        Return 0
    End Function
End Module
