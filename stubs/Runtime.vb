' Stand-in for AutoCAD Civil 3D: the members of Autodesk.AutoCAD.Runtime that MDLink calls.
Imports System.Runtime.InteropServices

Namespace Autodesk.AutoCAD.Runtime

    <Flags>
    Public Enum CommandFlags
        UsePickSet = 1
        Session = 2
    End Enum

    ''' <summary>Marks a method as a command; the host registers it under its global name.</summary>
    <AttributeUsage(AttributeTargets.Method)>
    Public Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String

        Public Sub New(groupName As String, globalName As String, flags As CommandFlags)
            Me.GlobalName = globalName
        End Sub
    End Class

    ''' <summary>Names the plug-in's entry-point type, which the host creates when it loads the plug-in.</summary>
    <AttributeUsage(AttributeTargets.Assembly)>
    Public Class ExtensionApplicationAttribute
        Inherits Attribute
        Public ReadOnly Property Type As Type

        Public Sub New(type As Type)
            Me.Type = type
        End Sub
    End Class

    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface

    Public NotInheritable Class SystemObjects
        Public Shared ReadOnly Property DynamicLinker As New DynamicLinker()
    End Class

    ''' <summary>Loads native modules, whose exported functions the host then runs as commands.</summary>
    Public Class DynamicLinker
        Friend Sub New()
        End Sub

        Public Sub LoadModule(fileName As String, printIt As Boolean, asCmd As Boolean)
            Dim handle As IntPtr = dlopen(fileName, 2)
            If handle = IntPtr.Zero Then Throw New System.Exception("Unable to load " & fileName & ": " & Marshal.PtrToStringAnsi(dlerror()))
            AcadHost.Host.Modules.Add(handle)
            If printIt Then AcadHost.Host.Output.WriteLine(fileName & " loaded.")
        End Sub

        <DllImport("libdl.so.2")>
        Private Shared Function dlopen(fileName As String, flags As Integer) As IntPtr
        End Function

        <DllImport("libdl.so.2")>
        Private Shared Function dlerror() As IntPtr
        End Function
    End Class

End Namespace
