' Defines an AutoCAD command that reports, in message boxes, the properties of a Civil 3D pipe the
' user picks and of the structures at its two ends. TestAPI gets the COM pipe application and
' active document, then prompts until a pick resolves to a pipe. It builds a text report one
' property and one parameter collection at a time and shows it in up to three message boxes.
' StructureProps appends a structure's properties, parameters and per-connected-pipe values to a
' string passed by reference, and TestAPI calls it once for the start structure and once for the
' end structure.
Imports Autodesk.AECC.Interop
Imports Autodesk.AECC.Interop.Pipe
Imports Autodesk.AECC.Interop.UiPipe
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Interop
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.DatabaseServices

Public Class CmdTestPipeAndStructureAPI
    ''' <summary>
    ''' Registered in command group MDLink as TestAPI; UsePickSet allows a pick-first selection, but
    ''' the body never reads it and always prompts for a pipe.
    ''' </summary>
    <CommandMethod("MDLink", "TestAPI", CommandFlags.UsePickSet)> _
    Public Sub TestAPI()
        Dim acadApp As AcadApplication
        Dim civilApp As AeccPipeApplication
        Dim adoc As Autodesk.AECC.Interop.UiPipe.AeccPipeDocument

        ' Any failure while getting the application or document shows the message and ends the
        ' command before anything is prompted.
        Try
            'Get Civil3D Application object
            acadApp = CType(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication, AcadApplication)
            ' The pipe application is requested by ProgID through GetInterfaceObject; if that
            ' ProgID cannot be created, the call throws and lands in the Catch below.
            civilApp = CType(acadApp.GetInterfaceObject("AeccXUiPipe.AeccPipeApplication.9.0"), AeccPipeApplication)

            'Get active document
            adoc = CType(civilApp.ActiveDocument, AeccPipeDocument)
        Catch ex As System.Exception
            MsgBox("Error in getting Application and Document objects - probably not Civil3D or zero-doc state!" & vbCrLf & ex.Message)
            Exit Sub
        End Try

        'Serve only one document for now in the case of multiple drawings open
        Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument()
        ' Prompts go through the .NET editor of the active drawing, while object lookup goes
        ' through the COM document obtained above.
        Dim ed As Editor = acDoc.Editor

        Dim aPipe As AeccPipe = Nothing
        Dim done As Boolean = False

        ' Repeats until a pick converts to a pipe; a cancel or any other non-OK prompt status
        ' leaves the command with no report.
        While Not done
            ' prompt user to pick a Pipe
            Dim objPromptEntityOptions1 As PromptEntityOptions = New PromptEntityOptions("" & vbLf & "Select Pipe to test API functionality on")
            Dim objPromptEntityResult1 As PromptEntityResult = ed.GetEntity(objPromptEntityOptions1)
            If objPromptEntityResult1.Status = PromptStatus.OK Then
                'Select the first object
                Try
                    ' The COM document looks objects up by the entity's OldIdPtr value passed as
                    ' Long; a pick of any other entity type makes the cast to AeccPipe throw,
                    ' which triggers the retry message.
                    aPipe = CType(adoc.ObjectIdToObject(CType(objPromptEntityResult1.ObjectId.OldIdPtr, Long)), AeccPipe)
                    done = True
                Catch
                    MsgBox("Seleced entity is NOT a Civil3D Pipe - try again!")
                End Try
            Else
                Exit Sub
            End If
        End While

        Dim msg1 As String = "Selected Pipe " & aPipe.Name & ":" & vbCrLf
        msg1 &= vbCrLf & "  SubEntityType = "
        ' Each line appends its label first and the value only if the read succeeds, so a property
        ' that throws shows a blank value and the report continues.
        Try : msg1 &= aPipe.SubEntityType.ToString : Catch : End Try
        msg1 &= vbCrLf & "  SweptShape = "
        Try : msg1 &= CInt(aPipe.SweptShape).ToString : Catch : End Try
        msg1 &= vbCrLf & "  Alignment = "
        ' A pipe with no alignment or surface, or a failing cast, makes the Name read throw and
        ' leaves the value blank.
        Try : msg1 &= CType(aPipe.Alignment, AeccAlignment).Name : Catch : End Try
        msg1 &= vbCrLf & "  Surface = "
        Try : msg1 &= CType(aPipe.Surface, AeccSurface).Name : Catch : End Try
        msg1 &= vbCrLf & "  Start Pt = "
        ' StartPoint is read once inside the With, and each coordinate is written to three
        ' decimals, for example X = 1234.5 appears as 1234.500.
        Try : With aPipe.StartPoint : msg1 &= String.Format(" {0:F3}, {1:F3}, {2:F3}", .X, .Y, .Z) : End With : Catch : End Try
        msg1 &= vbCrLf & "  End Pt = "
        Try : With aPipe.EndPoint : msg1 &= String.Format(" {0:F3}, {1:F3}, {2:F3}", .X, .Y, .Z) : End With : Catch : End Try
        msg1 &= vbCrLf & "  FlowDirection = "
        ' The enum's name is shown followed by its numeric value in parentheses.
        Try : Dim flowDir As AeccPipeFlowDirection = aPipe.FlowDirection : msg1 &= flowDir.ToString & " (" & CInt(flowDir).ToString & ")" : Catch : End Try
        msg1 &= vbCrLf & "  FlowDirectionMethod = "
        Try : Dim flowDirMethod As AeccPipeFlowDirectionMethod = aPipe.FlowDirectionMethod : msg1 &= flowDirMethod.ToString & " (" & CInt(flowDirMethod).ToString & ")" : Catch : End Try
        msg1 &= vbCrLf & "  Slope = "
        ' F5 gives five decimals, so a slope of 0.02 appears as 0.02000.
        Try : msg1 &= aPipe.Slope.ToString("F5") : Catch : End Try
        msg1 &= vbCrLf & "  InnerDiameterOrWidth = "
        Try : msg1 &= aPipe.InnerDiameterOrWidth.ToString : Catch : End Try
        msg1 &= vbCrLf & "  InnerHeight = "
        Try : msg1 &= aPipe.InnerHeight.ToString : Catch : End Try
        msg1 &= vbCrLf & "  Length2D = "
        Try : msg1 &= aPipe.Length2D.ToString : Catch : End Try
        msg1 &= vbCrLf & "  Length3D = "
        Try : msg1 &= aPipe.Length3D.ToString : Catch : End Try
        msg1 &= vbCrLf & "  MaximumCover = "
        Try : msg1 &= aPipe.MaximumCover.ToString : Catch : End Try
        msg1 &= vbCrLf & "  MinimumCover = "
        Try : msg1 &= aPipe.MinimumCover.ToString : Catch : End Try
        msg1 &= vbCrLf & "  OuterDiameterOrWidth = "
        Try : msg1 &= aPipe.OuterDiameterOrWidth.ToString : Catch : End Try
        msg1 &= vbCrLf & "  OuterHeight = "
        Try : msg1 &= aPipe.OuterHeight.ToString : Catch : End Try
        msg1 &= vbCrLf & "  Radius = "
        Try : msg1 &= aPipe.Radius.ToString : Catch : End Try
        msg1 &= vbCrLf & "  WallThickness = "
        Try : msg1 &= aPipe.WallThickness.ToString : Catch : End Try

        ' Unlike the property reads above, the four parameter loops have no Try, so an exception
        ' here ends the command before any message box appears.
        Dim dbls As IAeccParamsDouble = aPipe.ParamsDouble
        msg1 &= vbCrLf & vbCrLf & "DOUBLE Params: " & dbls.Count.ToString
        For Each dbl As IAeccParamDouble In dbls
            msg1 &= vbCrLf & "  KEY=" & dbl.Key & ", NAME=" & dbl.DisplayName & ", VAL=" & dbl.Value.ToString
        Next

        Dim bools As IAeccParamsBool = aPipe.ParamsBool
        msg1 &= vbCrLf & vbCrLf & "BOOL Params: " & bools.Count.ToString
        For Each bool As IAeccParamBool In bools
            msg1 &= vbCrLf & "  KEY=" & bool.Key & ", NAME=" & bool.DisplayName & ", VAL=" & bool.Value.ToString
        Next

        Dim longs As IAeccParamsLong = aPipe.ParamsLong
        msg1 &= vbCrLf & vbCrLf & "LONG Params: " & longs.Count.ToString
        For Each [long] As IAeccParamLong In longs
            msg1 &= vbCrLf & "  KEY=" & [long].Key & ", NAME=" & [long].DisplayName & ", VAL=" & [long].Value.ToString
        Next

        Dim strs As IAeccParamsString = aPipe.ParamsString
        msg1 &= vbCrLf & vbCrLf & "STRING Params: " & strs.Count.ToString
        For Each str As IAeccParamString In strs
            msg1 &= vbCrLf & "  KEY=" & str.Key & ", NAME=" & str.DisplayName & ", VAL=" & str.Value.ToString
        Next

        ' Builds a three-element Double array holding the start point and passes it to
        ' Project2dPointVertically. The report records only "OK" or the exception message, not the
        ' array contents.
        msg1 &= vbCrLf & "  Start Cover level = "
        Try
            ' CreateInstance yields a typed System.Array of Double to hand to the COM method.
            Dim arrIn As Array = Array.CreateInstance(GetType(System.Double), 3)
            arrIn(0) = aPipe.StartPoint.X
            arrIn(1) = aPipe.StartPoint.Y
            arrIn(2) = aPipe.StartPoint.Z

            aPipe.Project2dPointVertically(arrIn)
            msg1 &= "OK"
        Catch ex As System.Exception
            msg1 &= ex.Message
        End Try

        ' The pipe report is shown first; the start and end structure reports follow in separate
        ' boxes.
        MsgBox(msg1)

        Dim msg2 As String = "START Structure = "
        Dim nwStruc1 As AeccStructure = Nothing
        ' The read is guarded, so a missing start structure or a failing read leaves Nothing and
        ' reports [NOTHING].
        Try : nwStruc1 = aPipe.StartStructure : Catch : End Try
        If nwStruc1 Is Nothing Then
            msg2 &= "[NOTHING]"
        Else
            msg2 &= nwStruc1.Name & ":" & vbCrLf
            ' StructureProps appends directly into msg2 through its ByRef parameter.
            StructureProps(msg2, nwStruc1)

        End If
        MsgBox(msg2)

        Dim msg3 As String = "END Structure = "
        Dim nwStruc2 As AeccStructure = Nothing
        ' Same pattern as the start structure, for the pipe's other end.
        Try : nwStruc2 = aPipe.EndStructure : Catch : End Try
        If nwStruc2 Is Nothing Then
            msg3 &= "[NOTHING]"
        Else
            msg3 &= nwStruc2.Name & ":" & vbCrLf
            StructureProps(msg3, nwStruc2)
        End If
        MsgBox(msg3)

    End Sub

    ''' <summary>
    ''' Appends a structure's report to msg, which is ByRef so the caller sees the additions; stru
    ''' is never reassigned. Each scalar read is individually guarded, while the parameter loops are
    ''' not, so an exception there propagates to TestAPI and skips that message box.
    ''' </summary>
    Private Sub StructureProps(ByRef msg As String, ByRef stru As AeccStructure)
        msg &= vbCrLf & "  BoundingShape = "
        ' BoundingShape is cast to its enum so its name rather than a number is shown.
        Try : msg &= CType(stru.BoundingShape, AeccStructureBoundingShapeType).ToString : Catch : End Try
        msg &= vbCrLf & "  StructureDiameterOrWidth = "
        ' Each dimension is converted with CDbl before formatting.
        Try : msg &= CDbl(stru.StructureDiameterOrWidth).ToString : Catch : End Try
        msg &= vbCrLf & "  StructureInnerDiameterOrWidth = "
        Try : msg &= CDbl(stru.StructureInnerDiameterOrWidth).ToString : Catch : End Try
        msg &= vbCrLf & "  StructureHeight = "
        Try : msg &= CDbl(stru.StructureHeight).ToString : Catch : End Try
        msg &= vbCrLf & "  StructureInnerLength = "
        Try : msg &= CDbl(stru.StructureInnerLength).ToString : Catch : End Try
        msg &= vbCrLf & "  StructureLength = "
        Try : msg &= CDbl(stru.StructureLength).ToString : Catch : End Try
        msg &= vbCrLf & "  SumpDepth = "
        Try : msg &= CDbl(stru.SumpDepth).ToString : Catch : End Try
        msg &= vbCrLf & "  SumpElevation = "
        Try : msg &= CDbl(stru.SumpElevation).ToString : Catch : End Try

        ' Parameter values are converted explicitly (CDbl, CBool, CInt) before ToString, unlike
        ' the pipe loops in TestAPI.
        Dim dbls As IAeccParamsDouble = stru.ParamsDouble
        msg &= vbCrLf & vbCrLf & "DOUBLE Params: " & dbls.Count.ToString
        For Each dbl As IAeccParamDouble In dbls
            msg &= vbCrLf & "  KEY=" & dbl.Key & ", NAME=" & dbl.DisplayName & ", VAL=" & CDbl(dbl.Value).ToString
        Next

        Dim bools As IAeccParamsBool = stru.ParamsBool
        msg &= vbCrLf & vbCrLf & "BOOL Params: " & bools.Count.ToString
        For Each bool As IAeccParamBool In bools
            msg &= vbCrLf & "  KEY=" & bool.Key & ", NAME=" & bool.DisplayName & ", VAL=" & CBool(bool.Value).ToString
        Next

        Dim longs As IAeccParamsLong = stru.ParamsLong
        msg &= vbCrLf & vbCrLf & "LONG Params: " & longs.Count.ToString
        For Each [long] As IAeccParamLong In longs
            msg &= vbCrLf & "  KEY=" & [long].Key & ", NAME=" & [long].DisplayName & ", VAL=" & CInt([long].Value).ToString
        Next

        Dim strs As IAeccParamsString = stru.ParamsString
        msg &= vbCrLf & vbCrLf & "STRING Params: " & strs.Count.ToString
        For Each str As IAeccParamString In strs
            msg &= vbCrLf & "  KEY=" & str.Key & ", NAME=" & str.DisplayName & ", VAL=" & str.Value.ToString
        Next

        Dim i As Integer
        ' Pipes are labelled from 1 but queried with i - 1, so for a count of 3 the labels 1 to 3
        ' read indexes 0 to 2; a count of 0 skips the loop.
        For i = 1 To stru.ConnectedPipesCount
            msg &= vbCrLf & vbCrLf & "Pipe " & i.ToString & " is: "
            Dim pipe As AeccPipe = Nothing
            Try
                ' If the cast or name read fails, "??? [ERROR]" is shown but the per-pipe values
                ' below are still read by index.
                pipe = CType(stru.ConnectedPipe(i - 1), AeccPipe)
                msg &= pipe.Name
            Catch
                msg &= "??? [ERROR]"
            End Try
            msg &= vbCrLf & "  IsConnectedPipeFlowingIn = "
            ' Each per-pipe value is read by the same index with its own guard, so one failure
            ' blanks only that value.
            Try : msg &= CBool(stru.IsConnectedPipeFlowingIn(i - 1)).ToString : Catch : End Try
            msg &= vbCrLf & "  IsConnectedPipeFlowingOut = "
            Try : msg &= CBool(stru.IsConnectedPipeFlowingOut(i - 1)).ToString : Catch : End Try
            msg &= vbCrLf & "  PipeInvertDepth = "
            Try : msg &= CDbl(stru.PipeInvertDepth(i - 1)).ToString : Catch : End Try
            msg &= vbCrLf & "  PipeCenterDepth = "
            Try : msg &= CDbl(stru.PipeCenterDepth(i - 1)).ToString : Catch : End Try
            msg &= vbCrLf & "  PipeInnerDiaOrWidth = "
            Try : msg &= CDbl(stru.PipeInnerDiaOrWidth(i - 1)).ToString : Catch : End Try
            msg &= vbCrLf & "  PipeOuterBottomDepth = "
            Try : msg &= CDbl(stru.PipeOuterBottomDepth(i - 1)).ToString : Catch : End Try
            msg &= vbCrLf & "  PipeOuterTopDepth = "
            Try : msg &= CDbl(stru.PipeOuterTopDepth(i - 1)).ToString : Catch : End Try
            msg &= vbCrLf & "  PipeWallThickness = "
            Try : msg &= CDbl(stru.PipeWallThickness(i - 1)).ToString : Catch : End Try
        Next

    End Sub
End Class
