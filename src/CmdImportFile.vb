Option Explicit On

Imports Autodesk.AutoCAD
Imports System.Reflection
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports acadApp = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>
''' Loads MDLink.arx from this assembly's folder and then queues the MDIMPORT command. The trailing
''' space acts as Enter.
''' </summary>
Public Class CmdImportFile

        ''' <summary>
        ''' UsePickSet lets the command see objects the user selected before running it.
        ''' </summary>
        <CommandMethod("MDLink", "MDImportFile", CommandFlags.UsePickSet)>
        Public Sub ImportFile()

            ' Read resources to load DLL
            Dim FileName As String = "MDLink.arx"

            ' Get the folder from where ObjectARX is running
            Dim location As String = Assembly.GetExecutingAssembly().Location
            ' Get the path from the assembly.location
            location = System.IO.Path.GetDirectoryName(location)
            ' Append the ObjectARX name to the path
            FileName = System.IO.Path.Combine(location, FileName)

            ' Load the module
            Autodesk.AutoCAD.Runtime.SystemObjects.DynamicLinker.LoadModule(FileName, False, False)

            ' Start ObjectARX Command
            acadApp.DocumentManager.MdiActiveDocument.SendStringToExecute("MDIMPORT ", True, False, False)
        End Sub

    End Class
