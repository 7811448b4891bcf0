Imports System.IO

Public Class MessagesTests

    <Fact>
    Public Sub GetMsg_GivesTheModulesTextOrEmptyForAnUnknownId()
        Assert.Equal("Select Pipe Network", MDMessages.GetMsg(2009))
        ' An id with no text gives an empty string instead of an error.
        Assert.Equal("", MDMessages.GetMsg(2099))
    End Sub

    <Fact>
    Public Sub ImportFile_LoadsTheModuleFromThePluginsFolderThenRunsMdimport()
        ' acad.exe runs under mono as a separate process on the sample drawing, with commands fed
        ' through standard input and everything it prints captured.
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(Folder, "acad.exe") & """ """ & Sample & """") With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True, .WorkingDirectory = Path.GetTempPath()}
        Using host As Process = Process.Start(start)
            host.StandardInput.Write("NETLOAD " & Path.Combine(Folder, "MDLink.dll") & vbLf & "MDIMPORTFILE" & vbLf)
            ' Closing input lets the host reach the end of its commands and exit; otherwise
            ' ReadToEnd below would keep waiting.
            host.StandardInput.Close()
            Dim output As String = host.StandardOutput.ReadToEnd()
            host.WaitForExit()
            ' Three prompts appear: before NETLOAD, before MDIMPORTFILE, and after its message
            ' once input runs out; NETLOAD prints nothing.
            Assert.Equal(vbLf & "Command: " & vbLf & "Command: " & vbLf & "MDIMPORT: importing an MD file is the work of the native module MDLink.arx, which this stand-in does not hold." & vbLf & vbLf & "Command: ", output)
        End Using
    End Sub

End Class
