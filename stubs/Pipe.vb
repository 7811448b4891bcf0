' Stand-in for AutoCAD Civil 3D: the members of Autodesk.AECC.Interop.Pipe, .Land and .UiPipe that
' MDLink calls. Networks, pipes and structures, with their names, positions, elevations, sizes,
' shapes, flow and parameters, come from the drawing file; lengths, slopes, connections, covers
' and depths are computed from them.
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.DatabaseServices

Namespace Autodesk.AECC.Interop.Pipe

    Public Enum AeccPipeFlowDirection
        aeccFlowPipeBidirectional
        aeccFlowPipeStartToEnd
        aeccFlowPipeEndToStart
    End Enum

    ''' <summary>How the flow direction is set: BySlope takes it from the pipe's fall.</summary>
    Public Enum AeccPipeFlowDirectionMethod
        aeccFlowDirectionMethodBySlope
        aeccFlowDirectionMethodStartToEnd
        aeccFlowDirectionMethodEndToStart
        aeccFlowDirectionMethodBidirectional
    End Enum

    Public Enum AeccSweptShape
        aeccSweptShapeCircular
        aeccSweptShapeEgg
        aeccSweptShapeElliptical
        aeccSweptShapeRectangular
    End Enum

    Public Enum AeccStructureBoundingShape
        aeccStructureBoundingShapeCylinder
        aeccStructureBoundingShapeBox
    End Enum

    Public Enum AeccStructureBoundingShapeType
        aeccBoundingShapeCylinder
        aeccBoundingShapeBox
    End Enum

    Public Interface IAeccPoint3d
        ReadOnly Property X As Double
        ReadOnly Property Y As Double
        ReadOnly Property Z As Double
    End Interface

    Public Interface IAeccPipeNetworkPart
        ReadOnly Property Name As String
        ''' <summary>The entity's handle in hexadecimal.</summary>
        ReadOnly Property Handle As String
    End Interface

    Public Interface IAeccParam
        ReadOnly Property Key As String
        ReadOnly Property DisplayName As String
        ReadOnly Property Value As Object
    End Interface

    Public Interface IAeccParamDouble
        Inherits IAeccParam
    End Interface

    Public Interface IAeccParamBool
        Inherits IAeccParam
    End Interface

    Public Interface IAeccParamLong
        Inherits IAeccParam
    End Interface

    Public Interface IAeccParamString
        Inherits IAeccParam
    End Interface

    Public Interface IAeccParams
        Inherits IEnumerable
        ReadOnly Property Count As Integer
    End Interface

    Public Interface IAeccParamsDouble
        Inherits IAeccParams
    End Interface

    Public Interface IAeccParamsBool
        Inherits IAeccParams
    End Interface

    Public Interface IAeccParamsLong
        Inherits IAeccParams
    End Interface

    Public Interface IAeccParamsString
        Inherits IAeccParams
    End Interface

    Friend Class Point
        Implements IAeccPoint3d
        Public ReadOnly Property X As Double Implements IAeccPoint3d.X
        Public ReadOnly Property Y As Double Implements IAeccPoint3d.Y
        Public ReadOnly Property Z As Double Implements IAeccPoint3d.Z

        Friend Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub
    End Class

    ''' <summary>One Param element of a pipe or structure: Type is Double, Bool, Long or String.</summary>
    Friend Class Param
        Implements IAeccParamDouble, IAeccParamBool, IAeccParamLong, IAeccParamString
        Public ReadOnly Property Key As String Implements IAeccParam.Key
        Public ReadOnly Property DisplayName As String Implements IAeccParam.DisplayName
        Public ReadOnly Property Value As Object Implements IAeccParam.Value

        Friend Sub New(element As XElement)
            Key = element.@Key
            DisplayName = element.@Name
            Select Case element.@Type
                Case "Double" : Value = Double.Parse(element.@Value, CultureInfo.InvariantCulture)
                Case "Bool" : Value = Boolean.Parse(element.@Value)
                Case "Long" : Value = Integer.Parse(element.@Value, CultureInfo.InvariantCulture)
                Case Else : Value = element.@Value
            End Select
        End Sub
    End Class

    Friend Class Params
        Implements IAeccParamsDouble, IAeccParamsBool, IAeccParamsLong, IAeccParamsString
        Private ReadOnly items As New List(Of Param)

        Friend Sub New(element As XElement, type As String)
            For Each param As XElement In element.Elements("Param")
                If param.@Type = type Then items.Add(New Param(param))
            Next
        End Sub

        Public ReadOnly Property Count As Integer Implements IAeccParams.Count
            Get
                Return items.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return items.GetEnumerator()
        End Function
    End Class

    ''' <summary>What a pipe and a structure share: the drawing element that holds its data.</summary>
    Public MustInherit Class AeccNetworkPart
        Implements IAeccPipeNetworkPart
        Friend ReadOnly Element As XElement
        Friend ReadOnly Network As AeccPipeNetwork

        ''' <summary>The part registers itself in the drawing under its handle.</summary>
        Friend Sub New(element As XElement, network As AeccPipeNetwork)
            Me.Element = element
            Me.Network = network
            network.Database.Parts.Add(HandleValue(Handle), Me)
        End Sub

        Public ReadOnly Property Name As String Implements IAeccPipeNetworkPart.Name
            Get
                Return Text("Name")
            End Get
        End Property

        Public ReadOnly Property Handle As String Implements IAeccPipeNetworkPart.Handle
            Get
                Return Text("Handle")
            End Get
        End Property

        Public ReadOnly Property ParamsDouble As IAeccParamsDouble
            Get
                Return New Params(Element, "Double")
            End Get
        End Property

        Public ReadOnly Property ParamsBool As IAeccParamsBool
            Get
                Return New Params(Element, "Bool")
            End Get
        End Property

        Public ReadOnly Property ParamsLong As IAeccParamsLong
            Get
                Return New Params(Element, "Long")
            End Get
        End Property

        Public ReadOnly Property ParamsString As IAeccParamsString
            Get
                Return New Params(Element, "String")
            End Get
        End Property

        ''' <summary>The attribute's text; throws where the drawing does not give it.</summary>
        Friend Function Text(attributeName As String) As String
            Dim attribute As XAttribute = Element.Attribute(attributeName)
            If attribute Is Nothing Then Throw New InvalidOperationException(Element.@Name & " has no " & attributeName & " in the drawing.")
            Return attribute.Value
        End Function

        Friend Function Number(attributeName As String) As Double
            Return Double.Parse(Text(attributeName), CultureInfo.InvariantCulture)
        End Function

        ''' <summary>A point written as x,y,z.</summary>
        Friend Function Coordinates(attributeName As String) As IAeccPoint3d
            Dim values As Double() = Array.ConvertAll(Text(attributeName).Split(","c), Function(value) Double.Parse(value, CultureInfo.InvariantCulture))
            Return New Point(values(0), values(1), values(2))
        End Function

        Friend Function Choice(Of T)(attributeName As String, prefix As String) As T
            Return CType([Enum].Parse(GetType(T), prefix & Text(attributeName)), T)
        End Function

        Friend Shared Function HandleValue(handle As String) As Long
            Return Long.Parse(handle, NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture)
        End Function
    End Class

    Public Class AeccPipeDatabase
        Private database As Database

        Public Sub Init(acadDatabase As Object)
            database = CType(acadDatabase, Database)
        End Sub

        Public ReadOnly Property PipeNetworks As AeccPipeNetworks
            Get
                Dim networks As New AeccPipeNetworks()
                networks.AddRange(database.Networks)
                Return networks
            End Get
        End Property
    End Class

    Public Class AeccPipeDatabaseClass
        Inherits AeccPipeDatabase
    End Class

    Public Class AeccPipeNetworks
        Inherits List(Of AeccPipeNetwork)
    End Class

    ''' <summary>Item(name) throws where the network has no part of that name.</summary>
    Public Class AeccPipes
        Inherits KeyedCollection(Of String, AeccPipe)

        Protected Overrides Function GetKeyForItem(item As AeccPipe) As String
            Return item.Name
        End Function
    End Class

    Public Class AeccStructures
        Inherits KeyedCollection(Of String, AeccStructure)

        Protected Overrides Function GetKeyForItem(item As AeccStructure) As String
            Return item.Name
        End Function
    End Class

    Public Class AeccPipeNetwork
        Friend ReadOnly Database As Database
        Public ReadOnly Property Name As String
        Public ReadOnly Property Pipes As New AeccPipes()
        Public ReadOnly Property Structures As New AeccStructures()

        Friend Sub New(element As XElement, database As Database)
            Me.Database = database
            Name = element.@Name
            For Each item As XElement In element.Elements("Structure")
                Structures.Add(New AeccStructure(item, Me))
            Next
            For Each item As XElement In element.Elements("Pipe")
                Pipes.Add(New AeccPipe(item, Me))
            Next
        End Sub

        Friend Function StructureAt(handle As String) As AeccStructure
            If handle Is Nothing Then Return Nothing
            Return CType(Database.Parts(AeccNetworkPart.HandleValue(handle)), AeccStructure)
        End Function

        ''' <summary>
        ''' The shortest path by length from startPart to endPart, pipes joined through their
        ''' structures: the start pipe, then structure and pipe in turn, ending with the structure
        ''' that the end pipe joins. Throws where no path exists.
        ''' </summary>
        Public Sub FindShortestNetworkPath(startPart As IAeccPipeNetworkPart, endPart As IAeccPipeNetworkPart, ByRef parts As IAeccPipeNetworkPart(), ByRef length As Double)
            Dim first As AeccPipe = CType(startPart, AeccPipe)
            Dim last As AeccPipe = CType(endPart, AeccPipe)
            Dim distance As New Dictionary(Of AeccStructure, Double)
            Dim reachedBy As New Dictionary(Of AeccStructure, AeccPipe)
            Dim open As New List(Of AeccStructure)
            Dim settled As New HashSet(Of AeccStructure)
            For Each start As AeccStructure In {first.StartStructure, first.EndStructure}
                If start IsNot Nothing AndAlso Not distance.ContainsKey(start) Then
                    distance(start) = 0
                    open.Add(start)
                End If
            Next
            Dim reached As AeccStructure = Nothing
            While open.Count > 0
                Dim current As AeccStructure = open.OrderBy(Function(item) distance(item)).First()
                If current Is last.StartStructure OrElse current Is last.EndStructure Then
                    reached = current
                    Exit While
                End If
                open.Remove(current)
                settled.Add(current)
                For Each pipe As AeccPipe In Pipes
                    Dim other As AeccStructure = pipe.OtherEnd(current)
                    If pipe Is first OrElse pipe Is last OrElse other Is Nothing OrElse settled.Contains(other) Then Continue For
                    If Not distance.ContainsKey(other) OrElse distance(current) + pipe.Length2D < distance(other) Then
                        distance(other) = distance(current) + pipe.Length2D
                        reachedBy(other) = pipe
                        If Not open.Contains(other) Then open.Add(other)
                    End If
                Next
            End While
            If reached Is Nothing Then Throw New ArgumentException("No path joins " & first.Name & " and " & last.Name & ".")
            Dim path As New List(Of IAeccPipeNetworkPart)
            Dim at As AeccStructure = reached
            path.Add(at)
            While reachedBy.ContainsKey(at)
                path.Insert(0, reachedBy(at))
                at = reachedBy(at).OtherEnd(at)
                path.Insert(0, at)
            End While
            path.Insert(0, first)
            parts = path.ToArray()
            length = first.Length2D + distance(reached) + last.Length2D
        End Sub
    End Class

    Public Class AeccPipe
        Inherits AeccNetworkPart

        Friend Sub New(element As XElement, network As AeccPipeNetwork)
            MyBase.New(element, network)
        End Sub

        ''' <summary>Nothing where the pipe's start joins no structure.</summary>
        Public ReadOnly Property StartStructure As AeccStructure
            Get
                Return Network.StructureAt(Element.@Start)
            End Get
        End Property

        Public ReadOnly Property EndStructure As AeccStructure
            Get
                Return Network.StructureAt(Element.@End)
            End Get
        End Property

        ''' <summary>The structure at the pipe's other end from this one; Nothing where the pipe does not join it.</summary>
        Friend Function OtherEnd(joined As AeccStructure) As AeccStructure
            If StartStructure Is joined Then Return EndStructure
            If EndStructure Is joined Then Return StartStructure
            Return Nothing
        End Function

        ''' <summary>The pipe's centre line at its start, x,y,z.</summary>
        Public ReadOnly Property StartPoint As IAeccPoint3d
            Get
                Return Coordinates("StartPoint")
            End Get
        End Property

        Public ReadOnly Property EndPoint As IAeccPoint3d
            Get
                Return Coordinates("EndPoint")
            End Get
        End Property

        Friend Function CentreElevationAt(joined As AeccStructure) As Double
            If StartStructure Is joined Then Return StartPoint.Z
            If EndStructure Is joined Then Return EndPoint.Z
            Throw New ArgumentException(Name & " does not join " & joined.Name & ".")
        End Function

        Public ReadOnly Property FlowDirectionMethod As AeccPipeFlowDirectionMethod
            Get
                Return Choice(Of AeccPipeFlowDirectionMethod)("Flow", "aeccFlowDirectionMethod")
            End Get
        End Property

        Public ReadOnly Property FlowDirection As AeccPipeFlowDirection
            Get
                Select Case FlowDirectionMethod
                    Case AeccPipeFlowDirectionMethod.aeccFlowDirectionMethodStartToEnd : Return AeccPipeFlowDirection.aeccFlowPipeStartToEnd
                    Case AeccPipeFlowDirectionMethod.aeccFlowDirectionMethodEndToStart : Return AeccPipeFlowDirection.aeccFlowPipeEndToStart
                    Case AeccPipeFlowDirectionMethod.aeccFlowDirectionMethodBidirectional : Return AeccPipeFlowDirection.aeccFlowPipeBidirectional
                End Select
                If StartPoint.Z > EndPoint.Z Then Return AeccPipeFlowDirection.aeccFlowPipeStartToEnd
                If StartPoint.Z < EndPoint.Z Then Return AeccPipeFlowDirection.aeccFlowPipeEndToStart
                Return AeccPipeFlowDirection.aeccFlowPipeBidirectional
            End Get
        End Property

        Public ReadOnly Property Length2D As Double
            Get
                Return Math.Sqrt((EndPoint.X - StartPoint.X) ^ 2 + (EndPoint.Y - StartPoint.Y) ^ 2)
            End Get
        End Property

        Public ReadOnly Property Length3D As Double
            Get
                Return Math.Sqrt(Length2D ^ 2 + (EndPoint.Z - StartPoint.Z) ^ 2)
            End Get
        End Property

        ''' <summary>Rise from start to end over the 2D length.</summary>
        Public ReadOnly Property Slope As Double
            Get
                Return (EndPoint.Z - StartPoint.Z) / Length2D
            End Get
        End Property

        ''' <summary>Pipes of this drawing are straight.</summary>
        Public ReadOnly Property Radius As Double
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property SweptShape As AeccSweptShape
            Get
                Return Choice(Of AeccSweptShape)("Shape", "aeccSweptShape")
            End Get
        End Property

        Public ReadOnly Property InnerDiameterOrWidth As Double
            Get
                Return Number("Diameter")
            End Get
        End Property

        ''' <summary>The Height that the drawing gives, else the diameter.</summary>
        Public ReadOnly Property InnerHeight As Double
            Get
                Return If(Element.@Height Is Nothing, InnerDiameterOrWidth, Number("Height"))
            End Get
        End Property

        Public ReadOnly Property WallThickness As Double
            Get
                Return Number("Wall")
            End Get
        End Property

        Public ReadOnly Property OuterDiameterOrWidth As Double
            Get
                Return InnerDiameterOrWidth + 2 * WallThickness
            End Get
        End Property

        Public ReadOnly Property OuterHeight As Double
            Get
                Return InnerHeight + 2 * WallThickness
            End Get
        End Property

        Friend ReadOnly Property InnerArea As Double
            Get
                If SweptShape = AeccSweptShape.aeccSweptShapeRectangular Then Return InnerDiameterOrWidth * InnerHeight
                Return Math.PI / 4 * InnerDiameterOrWidth * InnerHeight
            End Get
        End Property

        ''' <summary>The cover over the pipe's outside at each end, under the rim of the structure there.</summary>
        Public ReadOnly Property MaximumCover As Double
            Get
                Return Math.Max(CoverAt(StartStructure), CoverAt(EndStructure))
            End Get
        End Property

        Public ReadOnly Property MinimumCover As Double
            Get
                Return Math.Min(CoverAt(StartStructure), CoverAt(EndStructure))
            End Get
        End Property

        Private Function CoverAt(joined As AeccStructure) As Double
            Return joined.RimElevation - CentreElevationAt(joined) - OuterHeight / 2
        End Function

        Public ReadOnly Property SubEntityType As Object
            Get
                Throw New InvalidOperationException("The drawing holds no sub-entities.")
            End Get
        End Property

        Public ReadOnly Property Alignment As AeccAlignment
            Get
                ' This stub always throws, whereas Civil 3D returns the part's reference
                ' alignment.
                Throw New InvalidOperationException("The drawing holds no alignments.")
            End Get
        End Property

        Public ReadOnly Property Surface As AeccSurface
            Get
                ' This stub always throws, whereas Civil 3D returns the part's reference surface.
                Throw New InvalidOperationException("The drawing holds no surfaces.")
            End Get
        End Property

        Public Function Project2dPointVertically(point As Object) As Object
            Throw New InvalidOperationException("The drawing holds no surface to project on.")
        End Function

    End Class

    Public Class AeccStructure
        Inherits AeccNetworkPart

        Friend Sub New(element As XElement, network As AeccPipeNetwork)
            MyBase.New(element, network)
        End Sub

        ''' <summary>X and Y from the drawing, at the rim's elevation.</summary>
        Public ReadOnly Property Position As IAeccPoint3d
            Get
                Return New Point(Number("X"), Number("Y"), RimElevation)
            End Get
        End Property

        Public ReadOnly Property RimElevation As Double
            Get
                Return Number("Rim")
            End Get
        End Property

        Public ReadOnly Property SumpElevation As Double
            Get
                Return Number("Sump")
            End Get
        End Property

        ''' <summary>How far the sump lies under the lowest invert of the pipes that join the structure.</summary>
        Public ReadOnly Property SumpDepth As Double
            Get
                Return ConnectedPipes.Min(Function(pipe) pipe.CentreElevationAt(Me) - pipe.InnerHeight / 2) - SumpElevation
            End Get
        End Property

        Public ReadOnly Property StructureHeight As Double
            Get
                Return RimElevation - SumpElevation
            End Get
        End Property

        Public ReadOnly Property BoundingShape As AeccStructureBoundingShape
            Get
                Return Choice(Of AeccStructureBoundingShape)("Shape", "aeccStructureBoundingShape")
            End Get
        End Property

        Public ReadOnly Property StructureInnerDiameterOrWidth As Double
            Get
                Return Number("Diameter")
            End Get
        End Property

        ''' <summary>A box's Length from the drawing; a cylinder's diameter.</summary>
        Public ReadOnly Property StructureInnerLength As Double
            Get
                If BoundingShape = AeccStructureBoundingShape.aeccStructureBoundingShapeBox Then Return Number("Length")
                Return StructureInnerDiameterOrWidth
            End Get
        End Property

        Public ReadOnly Property StructureDiameterOrWidth As Double
            Get
                Return StructureInnerDiameterOrWidth + 2 * Number("Wall")
            End Get
        End Property

        Public ReadOnly Property StructureLength As Double
            Get
                Return StructureInnerLength + 2 * Number("Wall")
            End Get
        End Property

        ''' <summary>The network's pipes that start or end at this structure, in drawing order.</summary>
        Private ReadOnly Property ConnectedPipes As List(Of AeccPipe)
            Get
                Return Network.Pipes.Where(Function(pipe) pipe.OtherEnd(Me) IsNot Nothing).ToList()
            End Get
        End Property

        Public ReadOnly Property ConnectedPipesCount As Integer
            Get
                Return ConnectedPipes.Count
            End Get
        End Property

        ''' <summary>Zero-based, as are the members below that take an index.</summary>
        Public Function ConnectedPipe(index As Integer) As AeccPipe
            Return ConnectedPipes(index)
        End Function

        Public Function IsConnectedPipeFlowingIn(index As Integer) As Boolean
            Dim pipe As AeccPipe = ConnectedPipes(index)
            Return pipe.FlowDirection = AeccPipeFlowDirection.aeccFlowPipeBidirectional OrElse
                (pipe.FlowDirection = AeccPipeFlowDirection.aeccFlowPipeStartToEnd) = (pipe.EndStructure Is Me)
        End Function

        Public Function IsConnectedPipeFlowingOut(index As Integer) As Boolean
            Dim pipe As AeccPipe = ConnectedPipes(index)
            Return pipe.FlowDirection = AeccPipeFlowDirection.aeccFlowPipeBidirectional OrElse
                (pipe.FlowDirection = AeccPipeFlowDirection.aeccFlowPipeStartToEnd) = (pipe.StartStructure Is Me)
        End Function

        Public Function PipeCenterDepth(index As Integer) As Double
            Return RimElevation - ConnectedPipes(index).CentreElevationAt(Me)
        End Function

        Public Function PipeInvertDepth(index As Integer) As Double
            Return PipeCenterDepth(index) + ConnectedPipes(index).InnerHeight / 2
        End Function

        Public Function PipeOuterBottomDepth(index As Integer) As Double
            Return PipeCenterDepth(index) + ConnectedPipes(index).OuterHeight / 2
        End Function

        Public Function PipeOuterTopDepth(index As Integer) As Double
            Return PipeCenterDepth(index) - ConnectedPipes(index).OuterHeight / 2
        End Function

        Public Function PipeInnerDiaOrWidth(index As Integer) As Double
            Return ConnectedPipes(index).InnerDiameterOrWidth
        End Function

        Public Function PipeWallThickness(index As Integer) As Double
            Return ConnectedPipes(index).WallThickness
        End Function
    End Class

End Namespace

Namespace Autodesk.AECC.Interop.Land

    ''' <summary>The drawing format holds no alignments or surfaces, so nothing makes these.</summary>
    Public Class AeccAlignment
        Public ReadOnly Property Name As String

        Private Sub New()
        End Sub
    End Class

    Public Class AeccSurface
        Public ReadOnly Property Name As String

        Private Sub New()
        End Sub
    End Class

End Namespace

Namespace Autodesk.AECC.Interop.UiPipe

    <ProgId("AeccXUiPipe.AeccPipeApplication.9.0")>
    Public Class AeccPipeApplication
        Public ReadOnly Property ActiveDocument As AeccPipeDocument
            Get
                Dim database As Database = HostApplicationServices.WorkingDatabase
                If database Is Nothing Then Throw New InvalidOperationException("No drawing is open.")
                Return New AeccPipeDocument(database)
            End Get
        End Property
    End Class

    Public Class AeccPipeDocument
        Private ReadOnly database As Database

        Friend Sub New(database As Database)
            Me.database = database
        End Sub

        ''' <summary>The pipe or structure whose ObjectId.OldIdPtr is objectId.</summary>
        Public Function ObjectIdToObject(objectId As Long) As Object
            ' The part is looked up by its handle's value, because that is what this stub's
            ' ObjectId.OldIdPtr returns. In AutoCAD, OldIdPtr is the object's internal id and not
            ' its handle.
            Return database.Parts(objectId)
        End Function
    End Class

End Namespace
