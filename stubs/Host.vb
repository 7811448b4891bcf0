' Stand-in for AutoCAD Civil 3D: the host program. It opens the drawing file named on its command
' line, loads plug-ins with NETLOAD <path> and runs the commands typed on standard input.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime

Namespace AcadHost

    Public Module Host
        Friend Input As TextReader = Console.In
        Friend Output As TextWriter = Console.Out
        ''' <summary>Text that SendStringToExecute puts on the command line; a space or a new line is Enter.</summary>
        Friend ReadOnly Queue As New Text.StringBuilder()
        Friend ReadOnly Modules As New List(Of IntPtr)
        ''' <summary>The registered commands by global name, and the loaded plug-ins' entry points.</summary>
        Public ReadOnly Commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Applications As New List(Of IExtensionApplication)
        Private ReadOnly Instances As New Dictionary(Of Type, Object)

        <STAThread>
        Public Sub Main(args As String())
            Run(If(args.Length > 0, args(0), Nothing), Console.In, Console.Out)
        End Sub

        ''' <summary>Opens the drawing (none: no document is active) and reads and writes the command line through these.</summary>
        Public Sub Start(drawing As String, input As TextReader, output As TextWriter)
            Host.Input = input
            Host.Output = output
            Queue.Clear()
            Commands.Clear()
            Instances.Clear()
            Applications.Clear()
            Modules.Clear()
            Application.DocumentManager.MdiActiveDocument = If(drawing Is Nothing, Nothing, New Document(drawing))
        End Sub

        ''' <summary>Runs the commands until the input ends, then terminates the loaded plug-ins.</summary>
        Public Sub Run(drawing As String, input As TextReader, output As TextWriter)
            Start(drawing, input, output)
            Do
                Dim line As String = NextCommand()
                If line Is Nothing Then Exit Do
                Dim parts As String() = line.Trim().Split(New Char() {" "c}, 2)
                Dim name As String = parts(0).ToUpperInvariant()
                Try
                    If name = "" Then
                        Continue Do
                    ElseIf name = "NETLOAD" Then
                        NetLoad(If(parts.Length > 1, parts(1).Trim().Trim(""""c), ""))
                    ElseIf Commands.ContainsKey(name) Then
                        Dim method As MethodInfo = Commands(name)
                        If Not method.IsStatic AndAlso Not Instances.ContainsKey(method.DeclaringType) Then
                            Instances(method.DeclaringType) = Activator.CreateInstance(method.DeclaringType)
                        End If
                        method.Invoke(If(method.IsStatic, Nothing, Instances(method.DeclaringType)), Nothing)
                    ElseIf Not RunNative(name) Then
                        Output.WriteLine("Unknown command """ & name & """.")
                    End If
                Catch ex As System.Exception
                    If TypeOf ex Is TargetInvocationException Then ex = ex.InnerException
                    Output.WriteLine(vbLf & ex.GetType().Name & " in " & name & ": " & ex.Message)
                End Try
            Loop
            For Each app As IExtensionApplication In Applications
                app.Terminate()
            Next
        End Sub

        Friend Function ReadLine(prompt As String) As String
            Output.Write(prompt)
            Return Input.ReadLine()
        End Function

        Private Function NextCommand() As String
            If Queue.Length = 0 Then Return ReadLine(vbLf & "Command: ")
            Dim text As String = Queue.ToString()
            Dim enter As Integer = text.IndexOfAny(New Char() {" "c, ControlChars.Lf})
            If enter < 0 Then enter = text.Length
            Queue.Remove(0, Math.Min(enter + 1, text.Length))
            Return text.Substring(0, enter)
        End Function

        ''' <summary>Creates the plug-in's ExtensionApplication type, calls Initialize and registers its commands.</summary>
        Private Sub NetLoad(path As String)
            Dim plugin As Assembly = Assembly.LoadFrom(path)
            For Each entry As ExtensionApplicationAttribute In plugin.GetCustomAttributes(GetType(ExtensionApplicationAttribute), False)
                Dim app As IExtensionApplication = CType(Activator.CreateInstance(entry.Type), IExtensionApplication)
                Applications.Add(app)
                app.Initialize()
            Next
            For Each type As Type In plugin.GetTypes()
                For Each method As MethodInfo In type.GetMethods()
                    For Each command As CommandMethodAttribute In method.GetCustomAttributes(GetType(CommandMethodAttribute), False)
                        Commands(command.GlobalName) = method
                    Next
                Next
            Next
        End Sub

        ''' <summary>Runs the function that a loaded native module exports under the command's name.</summary>
        Private Function RunNative(name As String) As Boolean
            For Each handle As IntPtr In Modules
                Dim entry As IntPtr = dlsym(handle, name)
                If entry <> IntPtr.Zero Then
                    Output.Flush()
                    Marshal.GetDelegateForFunctionPointer(Of NativeCommand)(entry)()
                    Return True
                End If
            Next
            Return False
        End Function

        Private Delegate Sub NativeCommand()

        <DllImport("libdl.so.2")>
        Private Function dlsym(handle As IntPtr, name As String) As IntPtr
        End Function
    End Module

End Namespace
