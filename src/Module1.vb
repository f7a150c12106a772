''' <summary>
''' Provides helpers for registry access through the Windows Script Host shell, append-only text
''' logging, loading embedded bitmaps, and reading or building XML parameter documents. Registry
''' read and write failures are logged to log.txt beside the executable and reported as a False
''' return instead of an exception. The XML lookups search the whole document by element name and
''' show failures in a message box instead of throwing.
''' </summary>
Module Module1

    Public Function WriteStringValue(ByVal KeyName As String, ByVal KeyValue As String) As Boolean
        Dim fResult As Boolean = True
        Try
            Dim Ws = CreateObject("Wscript.Shell")
            ' RegWrite creates or overwrites the value at KeyName as a string, and any failure is
            ' logged and turns the result into False.
            Ws.RegWrite(KeyName, KeyValue, "REG_SZ")
        Catch exc As Exception
            fResult = False
            TextFileLogging(Now & " - deleteValues(" & KeyName & ")" & vbCrLf & exc.Message)
        End Try
        Return fResult
    End Function

    Public Function ReadValue(ByVal KeyName As String, ByRef KeyValue As String) As Boolean
        Dim fResult As Boolean = False
        Try
            Dim Ws = CreateObject("Wscript.Shell")
            ' KeyValue is assigned only if RegRead succeeds, so on failure the caller's value is
            ' left as it was.
            KeyValue = Ws.RegRead(KeyName)
            fResult = True
        Catch exc As Exception
            TextFileLogging(Now & " - Reading Values(" & KeyName & ")" & vbCrLf & exc.Message)
        End Try
        Return fResult
    End Function

    Function TextFileLogging(ByVal MessageString As String)
        ' Every error inside logging is swallowed, so a logging call never throws back into the
        ' registry helpers.
        Try
            Dim fs = CreateObject("Scripting.FileSystemObject")
            ' Mode 8 opens the file for appending and True creates it if absent, so each call adds
            ' one entry after the earlier ones.
            Dim fd = fs.OpenTextFile(System.AppDomain.CurrentDomain.BaseDirectory & "\log.txt", 8, True)
            fd.writeline(Now & vbCrLf & MessageString & vbCrLf & "-------------------------")
            fd.Close()
        Catch exc As Exception
        End Try
    End Function

    Public Function GetImage(ByVal Name As String) As Image
        Try
            Dim thisExe As Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            Dim RootName As String = thisExe.GetName().Name
            ' The resource is found by the assembly name, a dot and Name; for example "logo.png"
            ' in assembly "Tool" is "Tool.logo.png". If there is no match, bmp stays Nothing.
            Dim file As System.IO.Stream = thisExe.GetManifestResourceStream(RootName & "." & Name)
            Dim bmp As Bitmap
            If Not file Is Nothing Then
                bmp = New Bitmap(file)
            End If
            Return bmp
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Function

    Function SearchParameter(ByVal Doc As Xml.XmlDocument, ByVal ParameterName As String) As String
        Try
            ' Only the first matching element in document order is used. A missing element leaves
            ' xnode as Nothing, so reading InnerText fails and "**Error**" is returned.
            Dim xnode As Xml.XmlNode = Doc.SelectSingleNode("//" & ParameterName)
            Return xnode.InnerText
        Catch ex As Exception
            MsgBox("Failed importing parameter: " & ParameterName & vbCrLf & ex.ToString, MsgBoxStyle.Exclamation, "HealthMonitor")
            Return "**Error**"
        End Try
    End Function

    Function SearchParameterArray(ByVal Doc As Xml.XmlDocument, ByVal ParameterName As String) As String()
        Try
            Dim sArray As String
            Dim nthing As Xml.XmlNode
            Dim xnodes As Xml.XmlNodeList
            sArray = ""
            xnodes = Doc.SelectNodes("//" & ParameterName)
            For Each nthing In xnodes
                ' Each text is joined with a trailing ";" and then split, so "a" and "b" become
                ' "a;b;", then "a;b", then {"a","b"}. A text that itself contains ";" splits into
                ' extra entries.
                sArray = sArray & nthing.InnerText & ";"
            Next
            If sArray <> "" Then
                sArray = sArray.Remove(sArray.Length - 1, 1)
                Return sArray.Split(";")
            Else
                'no params for this section, return empty array of strings
                Return Array.CreateInstance(GetType(System.String), 0)
            End If
        Catch ex As Exception
            MsgBox("Error importing parameter:" & ParameterName)
        End Try
    End Function



    Public Function CreateAppendElement(ByVal parentNode As Xml.XmlNode, ByVal name As String, Optional ByVal innerText As String = Nothing) As Xml.XmlElement
        Dim newElem As Xml.XmlElement = parentNode.OwnerDocument.CreateElement(name)
        ' Nothing leaves the new element empty, while an empty string still sets its InnerText.
        If innerText IsNot Nothing Then newElem.InnerText = innerText
        parentNode.AppendChild(newElem)
        Return newElem
    End Function
End Module
