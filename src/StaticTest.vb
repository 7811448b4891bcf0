' Two shared test subs each show a message box, then write the same text to the active drawing's
' command line, catching any error and showing it in a message box.
Imports System
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AECC.Interop.Pipe


Public Class StaticTest

    ''' <summary>
    ''' DO NOT MOVE - entry point for RPT function
    ''' </summary>
    Public Shared Sub RunReport()
        MsgBox("Test Shared Sub RunReport")
        Try
            Dim ed As Editor
            ' If no drawing is active, this lookup fails and the Catch shows the error text.
            ed = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
            ed.WriteMessage("Test Shared Sub RunReport")
        Catch ex As System.Exception
            MsgBox(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Same steps as RunReport with its own text.
    ''' </summary>
    Public Shared Sub AnyName()
        MsgBox("Test Shared Sub AnyName")
        Try
            Dim ed As Editor
            ed = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
            ed.WriteMessage("Test Shared Sub AnyName")
        Catch ex As System.Exception
            MsgBox(ex.Message)
        End Try
    End Sub


End Class
