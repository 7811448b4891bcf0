' Stand-in for AutoCAD Civil 3D: the members of Autodesk.AutoCAD.ApplicationServices (and .Core)
' and Autodesk.AutoCAD.Interop that MDLink calls.
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Namespace Autodesk.AutoCAD.ApplicationServices

    Public NotInheritable Class Application
        Public Shared ReadOnly Property DocumentManager As DocumentCollection
            Get
                Return Core.Application.DocumentManager
            End Get
        End Property

        Public Shared ReadOnly Property AcadApplication As Object = New Interop.AcadApplication()

        ''' <summary>Shows the form as a real modal dialog.</summary>
        Public Shared Function ShowModalDialog(formToShow As Form) As DialogResult
            Return formToShow.ShowDialog()
        End Function
    End Class

    Public Class DocumentCollection
        ''' <summary>Nothing when no drawing is open.</summary>
        Public Property MdiActiveDocument As Document
    End Class

    Public Class Document
        Public ReadOnly Property Database As Database
        Public ReadOnly Property Editor As New Editor(Me)
        Public ReadOnly Property TransactionManager As New TransactionManager()

        Friend Sub New(drawing As String)
            Database = New Database(drawing)
        End Sub

        ''' <summary>Puts the text on the command line, to run after the running command ends.</summary>
        Public Sub SendStringToExecute(command As String, activate As Boolean, wrapUpInactiveDoc As Boolean, echoCommand As Boolean)
            AcadHost.Host.Queue.Append(command)
        End Sub
    End Class

    Namespace Core
        Public NotInheritable Class Application
            Public Shared ReadOnly Property DocumentManager As New DocumentCollection()
        End Class
    End Namespace

End Namespace

Namespace Autodesk.AutoCAD.Interop

    Public Class AcadApplication
        ''' <summary>There is no COM here: makes the loaded class whose ProgId or full name is progId.</summary>
        Public Function GetInterfaceObject(progId As String) As Object
            For Each loaded As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
                Dim types As Type() = {}
                Try
                    types = loaded.GetTypes()
                Catch ex As Reflection.ReflectionTypeLoadException
                End Try
                For Each type As Type In types
                    Dim id = CType(Attribute.GetCustomAttribute(type, GetType(ProgIdAttribute)), ProgIdAttribute)
                    If type.FullName = progId OrElse (id IsNot Nothing AndAlso id.Value = progId) Then Return Activator.CreateInstance(type)
                Next
            Next
            Throw New ArgumentException("Problem in loading application: no class " & progId)
        End Function
    End Class

End Namespace
