' Stand-in for AutoCAD Civil 3D: the members of Autodesk.AutoCAD.EditorInput and
' Autodesk.AutoCAD.Geometry that MDLink calls. The editor prompts on the host's command line:
' an entity is picked by its handle, a point typed as x,y[,z]; an empty line cancels.
Imports System.Globalization
Imports Autodesk.AECC.Interop.Pipe
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.EditorInput

    ''' <summary>
    ''' Only OK and Cancel exist here. AutoCAD's PromptStatus also has values such as None, Error
    ''' and Keyword, so code that tests for those never meets them in this stub.
    ''' </summary>
    Public Enum PromptStatus
        OK
        Cancel
    End Enum

    Public Class Editor
        Private ReadOnly document As Document

        Friend Sub New(document As Document)
            Me.document = document
        End Sub

        Public Sub WriteMessage(message As String)
            AcadHost.Host.Output.Write(message)
        End Sub

        Public Function GetEntity(options As PromptEntityOptions) As PromptEntityResult
            Do
                Dim answer As String = AcadHost.Host.ReadLine(options.Message & " ")
                If String.IsNullOrWhiteSpace(answer) Then Return New PromptEntityResult(PromptStatus.Cancel, Nothing)
                Dim handle As Long
                Dim part As AeccNetworkPart = Nothing
                If Not Long.TryParse(answer.Trim(), NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture, handle) OrElse
                   Not document.Database.Parts.TryGetValue(handle, part) Then
                    WriteMessage(vbLf & "No object has the handle " & answer.Trim() & ".")
                    Continue Do
                End If
                Dim type As Type = If(TypeOf part Is AeccPipe, GetType(Civil.DatabaseServices.Pipe), GetType(Civil.DatabaseServices.Structure))
                If options.AllowedClasses.Count = 0 OrElse options.AllowedClasses.Exists(Function(allowed) allowed.IsAssignableFrom(type)) Then
                    Return New PromptEntityResult(PromptStatus.OK, New ObjectId(part))
                End If
                WriteMessage(vbLf & options.RejectMessage)
            Loop
        End Function

        Public Function GetPoint(options As PromptPointOptions) As PromptPointResult
            Do
                Dim answer As String = AcadHost.Host.ReadLine(options.Message & " ")
                If String.IsNullOrWhiteSpace(answer) Then Return New PromptPointResult(PromptStatus.Cancel, Nothing)
                Dim items As String() = answer.Split(","c)
                Dim values(2) As Double
                Dim valid As Boolean = items.Length = 2 OrElse items.Length = 3
                For i As Integer = 0 To items.Length - 1
                    valid = valid AndAlso Double.TryParse(items(i), NumberStyles.Float, CultureInfo.InvariantCulture, values(i))
                Next
                If valid Then Return New PromptPointResult(PromptStatus.OK, New Point3d(values(0), values(1), values(2)))
                WriteMessage(vbLf & "Invalid point.")
            Loop
        End Function
    End Class

    Public Class PromptEntityOptions
        Friend ReadOnly Property Message As String
        Friend Property RejectMessage As String = ""
        Friend ReadOnly AllowedClasses As New List(Of Type)

        Public Sub New(message As String)
            Me.Message = message
        End Sub

        Public Sub SetRejectMessage(message As String)
            RejectMessage = message
        End Sub

        ''' <summary>
        ''' The exactMatch argument is ignored here, so any class that derives from an allowed type
        ''' is accepted, whereas AutoCAD with exactMatch True accepts only that exact class. AutoCAD
        ''' also throws unless SetRejectMessage was called before this, which this stub does not
        ''' check.
        ''' </summary>
        Public Sub AddAllowedClass(type As Type, exactMatch As Boolean)
            AllowedClasses.Add(type)
        End Sub
    End Class

    Public Class PromptEntityResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property ObjectId As ObjectId

        Friend Sub New(status As PromptStatus, id As ObjectId)
            Me.Status = status
            ObjectId = id
        End Sub
    End Class

    Public Class PromptPointOptions
        Friend ReadOnly Property Message As String

        Public Sub New(message As String)
            Me.Message = message
        End Sub
    End Class

    Public Class PromptPointResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property Value As Point3d

        Friend Sub New(status As PromptStatus, value As Point3d)
            Me.Status = status
            Me.Value = value
        End Sub
    End Class

End Namespace

Namespace Autodesk.AutoCAD.Geometry

    Public Structure Point3d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Function DistanceTo(point As Point3d) As Double
            Return Math.Sqrt((X - point.X) ^ 2 + (Y - point.Y) ^ 2 + (Z - point.Z) ^ 2)
        End Function
    End Structure

End Namespace
