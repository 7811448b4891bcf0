Imports System
Imports System.Text
Imports System.Runtime.InteropServices

Public Class MDMessages

    ''' <summary>
    ''' Reads a string-table entry from MDLink.arx into a buffer created with capacity 256. The
    ''' module must be loadable for the call to work.
    ''' </summary>
    Shared Function GetMsg(ByVal ind As Integer) As String

        ' Creates a StringBuilder instance to get and return the string
        Dim Result As New StringBuilder(256)

        ' Gets the string through MFC and return it
        msgNet(Result, ind)

        Return Result.ToString()

    End Function

    ' Returns the messages on the command line based on their respective string table ID.
    <DllImport("MDLink.arx", EntryPoint:="msgNet", _
     CharSet:=CharSet.Auto)> _
    Private Shared Function msgNet(ByRef output As StringBuilder, _
     ByVal id As Integer) As Integer
    End Function
End Class
