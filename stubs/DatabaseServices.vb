' Stand-in for AutoCAD Civil 3D: the members of Autodesk.AutoCAD.DatabaseServices and
' Autodesk.Civil.DatabaseServices that MDLink calls. A Database is a drawing read from a plain
' XML drawing file (README.md gives its format).
Imports System.IO
Imports Autodesk.AECC.Interop.Pipe
Imports Autodesk.AutoCAD.ApplicationServices

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Class Database
        Public ReadOnly Property Filename As String
        Friend ReadOnly Networks As New List(Of AeccPipeNetwork)
        ''' <summary>Every pipe and structure of the drawing by its handle.</summary>
        Friend ReadOnly Parts As New Dictionary(Of Long, AeccNetworkPart)

        Friend Sub New(drawing As String)
            Filename = Path.GetFullPath(drawing)
            For Each network As XElement In XDocument.Load(Filename).Root.Elements("Network")
                Networks.Add(New AeccPipeNetwork(network, Me))
            Next
        End Sub

        ''' <summary>The drawing as the COM API sees it.</summary>
        Public ReadOnly Property AcadDatabase As Object
            Get
                Return Me
            End Get
        End Property

        Public Function GetObjectId(createIfNotFound As Boolean, objHandle As Handle, reserved As Integer) As ObjectId
            If Not Parts.ContainsKey(objHandle.Value) Then Throw New ArgumentException("No object has the handle " & Hex(objHandle.Value))
            Return New ObjectId(Parts(objHandle.Value))
        End Function
    End Class

    Public NotInheritable Class HostApplicationServices
        ''' <summary>The active document's drawing; Nothing when no drawing is open.</summary>
        Public Shared ReadOnly Property WorkingDatabase As Database
            Get
                Dim doc As Document = Application.DocumentManager.MdiActiveDocument
                Return If(doc Is Nothing, Nothing, doc.Database)
            End Get
        End Property
    End Class

    Public Structure Handle
        Public ReadOnly Property Value As Long

        Public Sub New(value As Long)
            Me.Value = value
        End Sub
    End Structure

    Public Structure ObjectId
        ''' <summary>The AeccPipe or AeccStructure that this id stands for.</summary>
        Friend ReadOnly Part As AeccNetworkPart

        Friend Sub New(part As AeccNetworkPart)
            Me.Part = part
        End Sub

        ''' <summary>The number that the COM API's ObjectIdToObject takes: here the handle's value.</summary>
        Public ReadOnly Property OldIdPtr As IntPtr
            Get
                Return New IntPtr(AeccNetworkPart.HandleValue(Part.Handle))
            End Get
        End Property
    End Structure

    Public Enum OpenMode
        ForRead
    End Enum

    Public Class DBObject
    End Class

    Public Class TransactionManager
        Public Function StartTransaction() As Transaction
            Return New Transaction()
        End Function
    End Class

    Public Class Transaction
        Implements IDisposable

        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            If TypeOf id.Part Is AeccPipe Then Return New Civil.DatabaseServices.Pipe(CType(id.Part, AeccPipe))
            Return New Civil.DatabaseServices.Structure(CType(id.Part, AeccStructure))
        End Function

        Public Sub Commit()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace

Namespace Autodesk.Civil.DatabaseServices

    ''' <summary>What a pipe and a structure share: the network part that they open.</summary>
    Public MustInherit Class Part
        Inherits AutoCAD.DatabaseServices.DBObject
        Friend ReadOnly NetworkPart As AeccNetworkPart

        Friend Sub New(part As AeccNetworkPart)
            NetworkPart = part
        End Sub

        Public ReadOnly Property NetworkName As String
            Get
                Return NetworkPart.Network.Name
            End Get
        End Property
    End Class

    Public Class Pipe
        Inherits Part

        Friend Sub New(part As AeccPipe)
            MyBase.New(part)
        End Sub

        ''' <summary>The inner cross-section's area.</summary>
        Public ReadOnly Property Area As Double
            Get
                Return CType(NetworkPart, AeccPipe).InnerArea
            End Get
        End Property
    End Class

    Public Class [Structure]
        Inherits Part

        Friend Sub New(part As AeccStructure)
            MyBase.New(part)
        End Sub
    End Class

End Namespace
