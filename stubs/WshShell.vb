' Stand-in for Windows Script Host's Wscript.Shell COM object, which Mono does not have: only the
' registry members that Notifications calls. It hands on to Microsoft.Win32.Registry; Mono keeps
' HKLM under /etc/mono/registry, or under MONO_REGISTRY_PATH when that is set.
Imports Microsoft.Win32

<System.Runtime.InteropServices.ProgId("Wscript.Shell")>
Public Class WshShell
    ' "HKLM\SOFTWARE\A\B\Name" gives the key SOFTWARE\A\B under LocalMachine and the value Name.
    Private Shared Function SplitName(ByVal Name As String, ByRef ValueName As String) As String
        Dim Parts As String() = Name.Split("\"c)
        ValueName = Parts(Parts.Length - 1)
        Return String.Join("\", Parts, 1, Parts.Length - 2)
    End Function

    Public Sub RegWrite(ByVal Name As String, ByVal Value As Object, ByVal Type As String)
        Dim ValueName As String = Nothing
        Using Key As RegistryKey = Registry.LocalMachine.CreateSubKey(SplitName(Name, ValueName))
            Dim Text As String = CStr(Value)
            ' Mono's registry files drop a value that is only white space (such as a line break),
            ' so such a value is kept as UTF-8 bytes, which RegRead turns back into text.
            If Text <> "" AndAlso Text.Trim() = "" Then
                Key.SetValue(ValueName, System.Text.Encoding.UTF8.GetBytes(Text))
            Else
                Key.SetValue(ValueName, Text)
            End If
        End Using
    End Sub

    Public Function RegRead(ByVal Name As String) As Object
        Dim ValueName As String = Nothing
        Using Key As RegistryKey = Registry.LocalMachine.OpenSubKey(SplitName(Name, ValueName))
            Dim Value As Object = Nothing
            If Key IsNot Nothing Then Value = Key.GetValue(ValueName)
            If Value Is Nothing Then Throw New System.IO.IOException("Unable to open registry key """ & Name & """ for reading.")
            If TypeOf Value Is Byte() Then Return System.Text.Encoding.UTF8.GetString(Value)
            Return Value
        End Using
    End Function
End Class
