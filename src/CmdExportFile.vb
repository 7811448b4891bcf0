Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Xml
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.Pipe
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Windows.Forms

''' <summary>
''' Implements a Civil 3D command that exports one pipe network, chosen by the user, to a file: an
''' XML file when the chosen path ends in .mdx, otherwise a text file with one value per line.
''' ExportFile works out a common name prefix and the branch.pipe numbering from pipe names. It
''' builds one MDBranch per branch by walking the network between that branch's first and last pipe,
''' sorts the branches by number and links each one to a lower branch at the structure where it
''' ends. A report of linked, leftover pipes and structures is shown before anything is written.
''' Both writers use the same recursive walk that visits upstream pipes first; for XML, SetIndices
''' must run before SetDSIndices, and SetDSIndices before WriteMDXBranchPipes.
''' </summary>
Public Class CmdExportFile
   <CommandMethod("MDLink", "MDExportFile", CommandFlags.Session)> Public Sub ExportFile()
      ' The late-bound pipe database is bound to the active drawing's database so that
      ' PipeNetworks can be read from it below.
      Dim pipeDB As Object = New AeccPipeDatabaseClass()
      pipeDB.Init(HostApplicationServices.WorkingDatabase.AcadDatabase)
      ' Only the bare file name of the drawing is kept; it is reused as the Product attribute, in
      ' the text-file header and, without its extension, as the suggested export title.
      Dim fileName = System.IO.Path.GetFileName(HostApplicationServices.WorkingDatabase.Filename)
      Dim db As Database = HostApplicationServices.WorkingDatabase
      Dim ed As Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
      Dim myNet As AeccPipeNetwork = Nothing
      Dim myNets As AeccPipeNetworks = pipeDB.PipeNetworks
      Dim frm As New FormSelectNetwork
      frm.m_isRename = False
      ' The selection form is shown modally and the chosen network name is read back from
      ' m_sSelItem; an empty selection ends the command before anything is scanned.
      Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(frm)

      If frm.m_sSelItem.Count = 0 Then Exit Sub

      ' Leaves myNet on the network whose name equals the selected text.
      For Each myNet In myNets
         If myNet.Name = frm.m_sSelItem Then Exit For
      Next

      ' A clone of the current-culture format with '.' as decimal separator and three decimal
      ' digits is handed to MDBranch.PipeName and to the text writer, so numbers there do not
      ' follow a comma-decimal culture.
      Dim nfiDefault As System.Globalization.NumberFormatInfo = CType(System.Globalization.NumberFormatInfo.CurrentInfo.Clone(), System.Globalization.NumberFormatInfo)
      nfiDefault.NumberDecimalSeparator = "."
      nfiDefault.NumberDecimalDigits = 3

      'Ισαποστασιακός αλγόριθμος
      Dim myPipes As AeccPipes = myNet.Pipes()
      Dim I As Integer
      ' Leading text shared by the branch pipe names; it is taken from the pipe that carries the
      ' lowest numeric suffix and stays empty if no name ends with that suffix text.
      Dim DSprefix As String = ""

      Dim v1 As Object = Nothing
      Dim v2 As Object = Nothing
      Dim p As String
      ' Running bounds of the numeric name suffixes; dmin starts very large so that the first
      ' suffix found replaces it.
      Dim dmin As Double = 1000000000000000.0
      Dim dmax As Double = 0.0
      Dim nPipes As Long = 0
      For Each APipe As AeccPipe In myPipes
      ' Only names whose last five characters are a digit, a dot and three digits are counted,
      ' e.g. S1.001 or SW12.004; in Like, # stands for one digit.
      If Right(APipe.Name, 5) Like "#.###" Then
         nPipes += 1

         p = Trim(APipe.Name)
         ' Widens the suffix one character at a time while it stays numeric and keeps the longest
         ' one. For SW12.004, 2.004 and 12.004 pass and W12.004 fails, so v2 ends as 12.004.
         For iLen As Integer = 5 To 30
            v1 = Microsoft.VisualBasic.Right(p, iLen)
            If IsNumeric(v1) Then
                  v2 = v1
               Else
                  Exit For
               End If
         Next
         ' v2 is compared with the bounds through late binding and stored through GetDouble, which
         ' accepts either '.' or ',' as the decimal mark.
         Dim dv As Object = GetDouble(CStr(v2))
         If InStr(dv.ToString, ",") Or InStr(dv.ToString, ".") Then
            If v2 < dmin Then dmin = GetDouble(v2)
            If v2 > dmax Then dmax = GetDouble(v2)
         Else

            If v2 < dmin Then dmin = GetDouble(v2)
            If v2 > dmax Then dmax = GetDouble(v2)
         End If
      End If

      Next
      ' No pipe follows the branch.pipe naming, so there is nothing to export; an error message is
      ' shown and the command ends.
      If nPipes = 0 Then
         MessageBox.Show(MDMessages.GetMsg(2017), "MDLink", MessageBoxButtons.OK, MessageBoxIcon.Error)
         Exit Sub
      End If
      ' Str writes a '.' decimal mark regardless of culture; the Replace only converts a comma if
      ' one appears.
      Dim start As String = Trim(Replace(Str(dmin), ",", ".", 1, -1, vbBinaryCompare))
      ' Pads the lowest suffix to three decimals so it can match the end of a pipe name: 1 becomes
      ' 1.000, 1.1 becomes 1.100 and 1.01 becomes 1.010.
      If start.Length = 1 Then start += ".000" Else If start.Length = 3 Then start += "00" Else If start.Length = 4 Then start += "0"
      Dim finish As String = Trim(Replace(Str(dmax), ",", ".", 1, -1, vbBinaryCompare))
      ' The prefix is whatever comes before the padded lowest suffix in the first pipe name that
      ' ends with it; e.g. the name S1.000 with start 1.000 gives the prefix S.
      For Each APipe As AeccPipe In myPipes
         If APipe.Name.EndsWith(start) Then
            DSprefix = APipe.Name.Substring(0, APipe.Name.Length - start.Length)
            Exit For
         End If
      Next

      ' Three parallel arrays with one slot per branch: the branch text before the first dot, and
      ' the smallest and the largest pipe-number text seen after it. They stay Nothing until the
      ' first branch is found.
      Dim BrchArr() As String = Nothing
      Dim BrchMin() As String = Nothing
      Dim BrchMax() As String = Nothing
      Dim varr() As String = Nothing
      Dim br As Integer
      Dim v As String
      For Each APipe As AeccPipe In myPipes
         v = APipe.Name
         If v.StartsWith(DSprefix) Then
            ' Splits at the first dot only, so S2.014 gives S2 and 014; a name without a dot is
            ' treated as pipe 000 of its branch.
            varr = Split(v, ".", 2)
            If varr.Length = 1 Then
               ReDim Preserve varr(1)
               varr(1) = "000"
            End If
            ' Names whose branch part (with the prefix removed) or pipe part is not numeric are
            ' left out of every branch.
            If Not IsNumeric(Replace(varr(0), DSprefix, "")) OrElse Not IsNumeric(varr(1)) Then Continue For
            Try
               Dim bFound As Boolean = False
               ' While BrchArr is still Nothing, UBound throws and the Catch below seeds the
               ' arrays with this first branch. Otherwise a known branch has its min and max
               ' widened by numeric comparison while the original text is kept; e.g. S1.000,
               ' S1.002 and S1.001 give min 000 and max 002.
               For br = 0 To UBound(BrchArr)
                  If BrchArr(br) = varr(0) Then
                     If CInt(varr(1)) > CInt(BrchMax(br)) Then BrchMax(br) = varr(1)
                     If CInt(varr(1)) < CInt(BrchMin(br)) Then BrchMin(br) = varr(1)
                     bFound = True
                  End If
               Next
               ' A branch not seen before grows all three arrays by one slot, and both its min and
               ' its max start at this pipe number.
               If Not bFound Then
                  ReDim Preserve BrchArr(UBound(BrchArr) + 1)
                  ReDim Preserve BrchMin(UBound(BrchArr))
                  ReDim Preserve BrchMax(UBound(BrchArr))
                  BrchArr(UBound(BrchArr)) = varr(0)
                  BrchMin(UBound(BrchArr)) = varr(1)
                  BrchMax(UBound(BrchArr)) = varr(1)
               End If
               Catch
               ' Any exception in the block above, including the UBound failure on Nothing, resets
               ' the three arrays to a single slot that holds this name.
               ReDim Preserve BrchArr(0)
               ReDim Preserve BrchMin(0)
               ReDim Preserve BrchMax(0)
               BrchArr(0) = varr(0)
               BrchMin(0) = varr(1)
               BrchMax(0) = varr(1)
            End Try
         End If
      Next
      'Upstream to downstream Algorithm
      Dim MDBranches As New List(Of MDBranch)
      Dim structIndex As Integer
      ' BrCount is the index of the last branch slot; each slot becomes one MDBranch in this loop.
      Dim BrCount As Integer = UBound(BrchArr)
      Dim pathLength As Double
      For I = 0 To BrCount
      Dim pathParts As IAeccPipeNetworkPart()
      pathParts = Nothing
      ' The prefix is stripped in place, so from here on BrchArr holds the bare branch-number text
      ' that CInt reads in the rest of the export and in the writers.
      BrchArr(I) = Replace(BrchArr(I), DSprefix, "")
      Dim PName1, PName2 As String
      ' The first and last pipe names of the branch are rebuilt from its number and its min and
      ' max; a branch whose text does not convert with CInt is skipped.
      Try
         PName1 = DSprefix & MDBranch.PipeName((CInt(BrchArr(I))), CInt(BrchMin(I)), nfiDefault)
         PName2 = DSprefix & MDBranch.PipeName(CInt(BrchArr(I)), CInt(BrchMax(I)), nfiDefault)
      Catch
         Continue For
      End Try
      Try
         ' A branch with a single pipe needs no path search. Its two structures are stored
         ' upstream first according to the pipe's flow direction, and a structure that cannot be
         ' read stays Nothing.
         If PName1.Equals(PName2) Then
               Dim pipe = myPipes.Item(PName1)
               Dim st1 As AeccStructure = Nothing
               Dim st2 As AeccStructure = Nothing
               Try
                  st1 = pipe.StartStructure
                  Catch
                  End Try
               Try
                  st2 = pipe.EndStructure
                  Catch
                  End Try
               MDBranches.Add(New MDBranch(CInt(BrchArr(I)), 1))
               If pipe.FlowDirection = AeccPipeFlowDirection.aeccFlowPipeEndToStart Then
                  MDBranches.Last()._Structures.Add(st2)
                  MDBranches.Last()._Structures.Add(st1)
               Else
                  MDBranches.Last()._Structures.Add(st1)
                  MDBranches.Last()._Structures.Add(st2)
               End If

               ' _SubBranchesEndingAtThisStructure is kept parallel to _Structures, with one slot
               ' per structure that stays Nothing until a sub-branch is linked there.
               MDBranches.Last()._SubBranchesEndingAtThisStructure.Add(Nothing)
               MDBranches.Last()._SubBranchesEndingAtThisStructure.Add(Nothing)
         Else
            Dim startPipe = myPipes.Item(PName1)
            Dim endPipe = myPipes.Item(PName2)
         ' pathParts receives the parts between the first and the last pipe. The code below reads
         ' its odd positions as structures, so pathParts(1) is taken as the first structure after
         ' startPipe.
         myNet.FindShortestNetworkPath(startPipe, endPipe, pathParts, pathLength)

         ' The pipe count assumes consecutive numbers: min 000 and max 004 give 5 pipes.
         MDBranches.Add(New MDBranch(CInt(BrchArr(I)), (CInt(BrchMax(I)) - CInt(BrchMin(I)) + 1)))
         Dim struFirst, struOnPath As AeccStructure
         struFirst = pathParts(1)

         Dim st As AeccStructure = Nothing
         Dim edStr As AeccStructure = Nothing
         Try
            st = startPipe.StartStructure
         Catch

         End Try
         Try
            edStr = startPipe.EndStructure
         Catch

         End Try
         ' The upstream structure of the branch is the end of startPipe that is not on the path.
         ' If its end structure is the first path structure, the start structure is taken,
         ' otherwise the end structure; a missing end structure stores Nothing.
         If edStr Is Nothing Then
            MDBranches.Last()._Structures.Add(Nothing)
         Else
            If edStr.Handle.Equals(struFirst.Handle) Then
               MDBranches.Last()._Structures.Add(st)
            Else
               MDBranches.Last()._Structures.Add(edStr)
            End If
         End If
            MDBranches.Last()._SubBranchesEndingAtThisStructure.Add(Nothing)
            ' Adds each odd-index path part as a structure with an empty sub-branch slot; e.g. a
            ' path of length 5 adds parts 1 and 3.
            For structIndex = 1 To pathParts.Length - 1 Step 2
            struOnPath = pathParts(structIndex)
            MDBranches.Last()._Structures.Add(struOnPath)
            MDBranches.Last()._SubBranchesEndingAtThisStructure.Add(Nothing)
         Next
            Dim st3 As AeccStructure = Nothing
            Dim ed3 As AeccStructure = Nothing
         ' The downstream end is picked the same way: whichever end of endPipe differs from the
         ' last path part.
         Dim struLast As AeccStructure = pathParts(pathParts.Length - 1)
         Try
            st3 = endPipe.StartStructure
         Catch

         End Try
         Try
            ed3 = endPipe.EndStructure
         Catch

         End Try
         If ed3 Is Nothing Then
            MDBranches.Last()._Structures.Add(Nothing)
         Else
            If ed3.Handle.Equals(struLast.Handle) Then
               MDBranches.Last()._Structures.Add(st3)
            Else
               MDBranches.Last()._Structures.Add(ed3)
            End If
         End If
            MDBranches.Last()._SubBranchesEndingAtThisStructure.Add(Nothing)
         End If
         Catch
            ' A failure while building this branch is reported with both pipe names, and the loop
            ' goes on with the next branch; a branch already added to MDBranches stays in the
            ' list.
            MsgBox(MDMessages.GetMsg(2100) + " " + PName1 + " " + MDMessages.GetMsg(2101) + " " + PName2 + vbCrLf + MDMessages.GetMsg(2102))
      End Try
      Next
      'end branches
      Dim arrayTemp As MDBranch() = MDBranches.ToArray
      Dim x As Integer
      ' Puts the branches in ascending branch-number order; insertion_sort takes the last index,
      ' not the count. The list is then refilled so that list position follows the sorted order,
      ' which the 1-based list positions used below depend on.
      insertion_sort(arrayTemp, MDBranches.Count - 1)
      MDBranches.Clear()
      For x = 0 To UBound(arrayTemp)
         MDBranches.Add(arrayTemp(x))
      Next
      Dim iNb = MDBranches.Count
      Dim Obr As MDBranch
      ' Links each branch, from the last down to the second, to a parent: the lowest-positioned
      ' earlier branch that holds a structure with the same handle as this branch's downstream
      ' end. Position 0 is never linked here.
      For x = iNb - 1 To 1 Step -1
         Obr = MDBranches(x)

         If Obr._Structures.Count() > 0 Then
            ' _Structures(_NumPipes) is the downstream end of the branch; a branch whose end is
            ' Nothing gets no parent.
            If Obr._Structures(Obr._NumPipes) IsNot Nothing Then
               Dim strucTo As AeccStructure = Obr._Structures(Obr._NumPipes)
               Dim iBr, jS As Integer
               For iBr = 0 To x - 1
                  Dim parBranch As MDBranch = MDBranches(iBr)
                  Dim iNum = parBranch._NumPipes
                  For jS = 0 To iNum
                     If parBranch._Structures(jS) IsNot Nothing Then
               Dim struFrom As AeccStructure = parBranch._Structures(jS)

               ' Structures are matched by drawing handle here, not by name.
               If struFrom.Handle = strucTo.Handle Then

                  If parBranch._SubBranchesEndingAtThisStructure(jS) Is Nothing Then
                     parBranch._SubBranchesEndingAtThisStructure(jS) = New List(Of Integer)
                  End If
                  Dim sub_br_list As List(Of Integer) = parBranch._SubBranchesEndingAtThisStructure(jS)
                  ' The sub-branch is recorded by its 0-based list position, and the list is kept
                  ' sorted, so the writers visit sub-branches that join at one structure in
                  ' ascending position.
                  sub_br_list.Add(x)
                  If sub_br_list.Count > 0 Then
                     sub_br_list.Sort()
                  End If
                  'Set parent branch
                  Obr._ParentBranch = iBr + 1
                  ' _ParentBranch is stored as a 1-based list position; the GoTo ends the search
                  ' at the first match and moves on to the next branch.
                  GoTo NextBranch
               End If
               End If
            Next
         Next
      End If
      End If
NextBranch:
      Next
      ' IsUltimateParentBranchMainOne decides from the whole list whether the branch counts as
      ' connected to the main branch; only branches flagged here go into the report below.
      For Each vbr As MDBranch In MDBranches
         If vbr.IsUltimateParentBranchMainOne(MDBranches) Then
            vbr._IsUltimatelyConnectedToMain = True
         Else
            vbr._IsUltimatelyConnectedToMain = False
         End If
      Next
      Dim SBuilder1 As New StringBuilder()
      Dim SBuilder2 As New StringBuilder()
      Dim SBuilder3 As New StringBuilder()
      ' PipesList and structList start with every pipe and structure of the network; names
      ' reported below are removed, so what remains is listed as left over.
      Dim PipesList As New List(Of String)

      For Each bPipe As AeccPipe In myNet.Pipes()
         PipesList.Add(bPipe.Name)
      Next
      Dim structList As New List(Of String)

      For Each bStruct As AeccStructure In myNet.Structures
         structList.Add(bStruct.Name)
      Next


      For Each vbr As MDBranch In MDBranches
         If vbr._IsUltimatelyConnectedToMain = True Then
            ' A blank line separates branches, except before branch number 1.
            If vbr._BranchNumber <> 1 Then SBuilder1.Append(vbCrLf)
            SBuilder1.Append(vbCrLf & MDMessages.GetMsg(2032) & " " & vbr._BranchNumber)
            Dim brIndex As Integer = 0
            Dim iPipe As Integer = 0
            ' Pipe numbers are regenerated upward from the branch's lowest number, with one pipe
            ' per consecutive number.
            For brIndex = 0 To UBound(BrchArr)
               If CInt(BrchArr(brIndex)) = vbr._BranchNumber Then
                  iPipe = CInt(BrchMin(brIndex))
                  Exit For
               End If
            Next
            For pipes As Integer = 0 To (vbr._NumPipes - 1)
               Dim strStart As String = MDMessages.GetMsg(2018) 'Structure
               ' A structure slot that is Nothing throws on .Name, so the placeholder text stays
               ' in the report.
               Try
                  strStart = vbr._Structures(pipes).Name
                  structList.Remove(strStart)
               Catch

               End Try

               SBuilder1.Append(vbCrLf & " " & MDMessages.GetMsg(2019) & " " & strStart)
               Dim strPipe As String = DSprefix & MDBranch.PipeName(vbr._BranchNumber, iPipe, nfiDefault)
               PipesList.Remove(strPipe)
               SBuilder1.Append(vbCrLf & "  " & MDMessages.GetMsg(2033) & " " & strPipe)

               iPipe = iPipe + 1
            Next
            ' The downstream end structure of the branch, at position _NumPipes, closes its
            ' listing.
            Dim strEnd As String = MDMessages.GetMsg(2018)
            Try
               strEnd = vbr._Structures(vbr._NumPipes).Name
               structList.Remove(strEnd)
            Catch

            End Try
            SBuilder1.Append(vbCrLf & " " & MDMessages.GetMsg(2019) & " " & strEnd)
         End If
      Next
      ' The counts and names of the leftover pipes and structures form the second and third report
      ' blocks.
      SBuilder2.Append(PipesList.Count.ToString & " " & MDMessages.GetMsg(2020))
      For Each p1 As String In PipesList
         SBuilder2.Append(vbCrLf & "  " & p1)
      Next
      SBuilder3.Append(structList.Count.ToString & " " & MDMessages.GetMsg(2021))
      For Each s1 As String In structList
         SBuilder3.Append(vbCrLf & "  " & s1)
      Next
      Dim fileTitle As String = Path.GetFileNameWithoutExtension(fileName)
      ' The form shows the report and lets the user choose the output path; its text box holds the
      ' full path used by both writers.
      Dim frmFW As New FormExportFile(myNet.Name, SBuilder1.ToString, vbCrLf & SBuilder2.ToString & vbCrLf & vbCrLf & SBuilder3.ToString, fileTitle)
      Dim exportFileExt As String = ""
      Dim dlgResult As DialogResult = Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(frmFW)
      If dlgResult <> DialogResult.OK Then Exit Sub
      ' The output format is chosen from the last four characters of the chosen path; anything
      ' other than .mdx, compared case-insensitively, goes to the text writer.
      exportFileExt = frmFW.TxtFileName.Text.Substring(frmFW.TxtFileName.Text.Length - 4)

      If String.Compare(exportFileExt, ".mdx", True) = 0 Then
         Dim ind As Integer = 0
         Try
            ' The XML is written without a declaration, encoded as UTF-8 and indented.
            Dim xmlSettings As New XmlWriterSettings
            xmlSettings.OmitXmlDeclaration = True
            xmlSettings.Encoding = Encoding.UTF8
            xmlSettings.Indent = True
            Using writer As XmlWriter = XmlWriter.Create(frmFW.TxtFileName.Text, xmlSettings)

            ' Nesting: the root element and Author, which is closed at once, then Site, Networks,
            ' Network and Pipes. These stay open while the pipes are written and are closed by the
            ' five WriteEndElement calls after the walk.
            writer.WriteStartElement("MicroDrainage")
            writer.WriteStartElement("Author")
            writer.WriteAttributeString("Product", fileName)
            writer.WriteAttributeString("Manufacturer", "Microdrainage Utility for AutoCAD® Civil 3D® 2018")
            writer.WriteAttributeString("Version", "2018.0.0")
            writer.WriteAttributeString("User", System.Environment.UserName)
            writer.WriteAttributeString("Date", System.DateTime.Now.ToLongDateString)
            writer.WriteEndElement()
            writer.WriteStartElement("Site")
            writer.WriteStartElement("Networks")
            writer.WriteStartElement("Network")
            writer.WriteAttributeString("IsDCSet", "True")
            writer.WriteAttributeString("Name", myNet.Name)
            writer.WriteAttributeString("PipePrefix", DSprefix)
            writer.WriteAttributeString("Move", "-1")
            writer.WriteAttributeString("Visible", "-1")
            writer.WriteAttributeString("ShowConflicts", "True")
            writer.WriteAttributeString("IncludeNetworkInAnalysis", "True")
            writer.WriteAttributeString("Index", "0")
            writer.WriteStartElement("Pipes")

            'Set indices to crossings in order to no calculate them again
            I = 1
            ' ind starts at 0, so the first pipe reached gets Index 0. I = 1 starts the walk at
            ' list position 0, the lowest-numbered branch. WriteMDXBranchPipes walks in the same
            ' order, so the written indices follow the order of the Pipe elements.
            SetIndices(I, MDBranches, BrchArr, BrchMin, ind)
            'Set DS indices 
            SetDSIndices(MDBranches)
            I = 1
            WriteMDXBranchPipes(writer, I, DSprefix, MDBranches, myNet, nfiDefault, BrchArr, BrchMin)
            writer.WriteEndElement()
            writer.WriteEndElement()
            writer.WriteEndElement()
            writer.WriteEndElement()
            writer.WriteEndElement()
            writer.WriteEndDocument()
            writer.Close()
            End Using
         Catch es As System.Exception
            MessageBox.Show(MDMessages.GetMsg(2103) + " " & es.Message, "MDLink", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
         End Try
      Else
         Try
            Using sw As StreamWriter = New StreamWriter(frmFW.TxtFileName.Text)
               ' The text file is a header, a fixed settings block, then one record per pipe in
               ' the same walk order as the XML export.
               WriteSWSHeader(sw, fileName, myNet.Name, frmFW.CmbCountry.Text)
               WriteSWSGlobalVars(sw)
               I = 1
               WriteSWSBranchPipes(sw, I, DSprefix, MDBranches, myNet, nfiDefault, BrchArr, BrchMin)
               sw.Close()
            End Using
         Catch es As System.Exception
            MessageBox.Show(MDMessages.GetMsg(2104) + " " & es.Message, "MDLink", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
         End Try
      End If
      ' Shown only when the chosen writer finished without an exception; writer errors leave
      ' earlier with their own message.
      MessageBox.Show(MDMessages.GetMsg(2022), "MDLink", MessageBoxButtons.OK, MessageBoxIcon.Information)
   End Sub
   ''' <summary>
   ''' Numbers the pipes of a branch and of its sub-branches depth-first, upstream first. Before
   ''' pipe j gets the current index, the sub-branches ending at its upstream structure j are
   ''' numbered. iBranch is the 1-based list position and index is the running counter shared across
   ''' the recursion. Example: branch A with 3 pipes and sub-branch B with 2 pipes ending at A's
   ''' structure 1 give A0=0, B=1 and 2, A1=3, A2=4.
   ''' </summary>
   Private Shared Sub SetIndices(ByRef iBranch As Integer, _
      ByRef MDBranches As List(Of MDBranch), _
      ByRef BrchArr() As String, _
      ByRef BrchMin() As String, _
      ByRef index As Integer)
      Dim Bs As Integer = 0
      Dim iPipe As Integer = 0
      Dim jpipe As Integer
      Dim vbr As MDBranch = MDBranches((iBranch - 1))
      ' Looks up the branch's lowest pipe number in the parallel arrays.
      For Bs = 0 To UBound(BrchArr)
         If vbr._BranchNumber = CInt(BrchArr(Bs)) Then
            iPipe = CInt(BrchMin(Bs))
            Exit For
         End If
      Next
      ' Appends to _Indices in pipe order, so _Indices(j) is the index of pipe j; a second pass
      ' over the same branches would append again.
      For jpipe = 0 To (vbr._NumPipes - 1)

         If vbr._SubBranchesEndingAtThisStructure(jpipe) IsNot Nothing Then

            Dim sub_br_list As List(Of Integer) = vbr._SubBranchesEndingAtThisStructure(jpipe)
            For Each sub_br_num In sub_br_list

               SetIndices(sub_br_num + 1, MDBranches, BrchArr, BrchMin, index)

            Next
         End If
         vbr._Indices.Add(index)
         index = index + 1
            'if branch starts at end of base branch, find subbranches
            If iBranch = 1 AndAlso jpipe = vbr._NumPipes - 1 Then
         ' For the first branch only, sub-branches ending at its final structure are numbered
         ' after its last pipe, because no later pipe of this branch would reach them.
         If vbr._SubBranchesEndingAtThisStructure(jpipe + 1) IsNot Nothing Then
            Dim sub_br_list As List(Of Integer) = vbr._SubBranchesEndingAtThisStructure(jpipe + 1)
            For Each sub_br_num In sub_br_list
               SetIndices(sub_br_num + 1, MDBranches, BrchArr, BrchMin, index)
            Next
         End If
      End If
         iPipe += 1
      Next
   End Sub
   ''' <summary>
   ''' Fills _DSIndices of each branch from the _Indices set by SetIndices, which must run first.
   ''' Within a branch, a pipe's downstream index is the index of the next pipe. The last pipe
   ''' points to the parent pipe that leaves the joining structure. In the SetIndices example, B
   ''' gets 2 and then 3, because B ends at A's structure 1, whose pipe has index 3.
   ''' </summary>
   Private Shared Sub SetDSIndices(ByRef MDBranches As List(Of MDBranch))
      Dim x, y As Integer

      For x = 0 To (MDBranches.Count - 1)
         Dim Obr As MDBranch = MDBranches(x)
         ' Pipes 0 to _NumPipes-2 flow into the next pipe of the same branch.
         For z As Integer = 0 To (Obr._NumPipes - 2)
            Obr._DSIndices.Add(Obr._Indices(z + 1))
         Next
         ' Compares the branch number with the 1-based parent position; when they are equal the
         ' last pipe gets downstream index 0 and no parent is searched.
         If Obr._BranchNumber = Obr._ParentBranch Then
            Obr._DSIndices.Add(0)
            Continue For
         End If
         Dim ParentObr As MDBranch = MDBranches(Obr._ParentBranch - 1)
         Dim CheckStruc As AeccStructure = Obr._Structures.Last()
         ' Matched by structure name here. Parent structure y is the upstream end of parent pipe
         ' y, so its index is the pipe this branch drains into; a position past the parent's
         ' indices, such as its final structure, gives 0.
         For y = 0 To (ParentObr._Structures.Count - 1)
            If ParentObr._Structures(y) IsNot Nothing AndAlso CheckStruc.Name = ParentObr._Structures(y).Name Then
               'get y index and find last Indice cause we are searching
               If y > ParentObr._Indices.Count - 1 Then
                  Obr._DSIndices.Add(0)
               Else
                  Obr._DSIndices.Add(ParentObr._Indices(y))
               End If
            End If
         Next
      Next
   End Sub

   ''' <summary>
   ''' Writes one Pipe element per pipe in the same recursive order as SetIndices, so the Index
   ''' attributes come out in ascending order. It reads _Indices and _DSIndices, so both index
   ''' passes must run first. Pipe names are rebuilt from the branch number and a counter that
   ''' starts at the branch's lowest pipe number.
   ''' </summary>
   Private Shared Sub WriteMDXBranchPipes(ByRef writer as XmlWriter,ByRef iBranch As Integer, ByRef pipePrefix As String, _
      ByRef MDBranches As List(Of MDBranch), ByRef network As AeccPipeNetwork, _
      ByRef numFormat As System.Globalization.NumberFormatInfo, ByRef BrchArr() As String, ByRef BrchMin() As String)

      Dim Bs As Integer = 0
      Dim iPipe As Integer = 0
      Dim pipeNumber As String
      Dim vbr As MDBranch = MDBranches((iBranch - 1))
      ' With no matching branch in the arrays, the counter stays at 0.
      For Bs = 0 To UBound(BrchArr)
         If vbr._BranchNumber = CInt(BrchArr(Bs)) Then
            iPipe = CInt(BrchMin(Bs))
            Exit For
         End If
      Next
      For j = 0 To (vbr._NumPipes - 1)

         If vbr._SubBranchesEndingAtThisStructure(j) IsNot Nothing Then

            Dim sub_br_list As List(Of Integer) = vbr._SubBranchesEndingAtThisStructure(j)
            For Each sub_br_num In sub_br_list

               WriteMDXBranchPipes(writer, sub_br_num + 1, pipePrefix, MDBranches, network, numFormat, BrchArr, BrchMin)

            Next
         End If
         pipeNumber = MDBranch.PipeName(vbr._BranchNumber, iPipe, numFormat)
         Dim pipe As AeccPipe = Nothing
         ' A name not found in the network skips this pipe without writing an element.
         Try
      pipe = network.Pipes.Item(pipePrefix & pipeNumber)
         Catch
            Continue For
         End Try


         ' Structures are fetched again through the network collection by name. A Nothing slot or
         ' an unknown name leaves them Nothing, and the related attributes then fall back to 0 or
         ' to empty text.
         Dim StartStr As AeccStructure = Nothing
         Try
            StartStr = network.Structures.Item(vbr._Structures(j).Name)
            Catch
            End Try
         Dim EndStr As AeccStructure = Nothing
         Try
            EndStr = network.Structures.Item(vbr._Structures(j + 1).Name)
            Catch
            End Try
            Dim bReverse As Boolean = False
         ' With flow from end to start, the pipe's end point and end structure are treated as
         ' upstream in all of the values below.
         If pipe.FlowDirection = AeccPipeFlowDirection.aeccFlowPipeEndToStart Then bReverse = True
         writer.WriteStartElement("Pipe")
         writer.WriteAttributeString("Index", CType(vbr._Indices(j), String))
         writer.WriteAttributeString("DSPipeIndex", CType(vbr._DSIndices(j), String))
         writer.WriteAttributeString("PipeNumber", pipeNumber)
         ' Numbers are formatted in the current culture and any comma is then replaced with '.',
         ' so the file carries a '.' decimal mark.
         Dim dL As String = pipe.Length2D.ToString("F4")
         dL = dL.Replace(",", ".")
         writer.WriteAttributeString("Length", dL)
         ' The inner diameter is multiplied by 1000, e.g. 0.3 becomes 300.
         Dim Diameter As String = (pipe.InnerDiameterOrWidth * 1000).ToString()
         Diameter = Diameter.Replace(",", ".")
         writer.WriteAttributeString("Diameter", Diameter)
         Dim USIL As Double = 0.0
         Dim DSIL As Double = 0.0
         ' Inverts are the centreline Z at each end minus half the inner height: Z 100.50 with
         ' height 0.30 gives 100.35. Fall is the upstream invert minus the downstream invert.
         If bReverse = True Then
            USIL = pipe.EndPoint.Z - (pipe.InnerHeight / 2)
            DSIL = pipe.StartPoint.Z - (pipe.InnerHeight / 2)
         Else
            USIL = pipe.StartPoint.Z - (pipe.InnerHeight / 2)
            DSIL = pipe.EndPoint.Z - (pipe.InnerHeight / 2)
         End If
         Dim sFall As String = (USIL - DSIL).ToString("F4")
         sFall = sFall.Replace(",", ".")
         writer.WriteAttributeString("Fall", sFall)
         Dim dArea As Double = 0.0
         ' Area comes from the .NET Pipe object. The hex handle string is parsed into a Handle,
         ' resolved to an ObjectId and opened read-only in a short transaction; any failure leaves
         ' the area at 0.
         Try
            Dim pipeObj As Autodesk.Civil.DatabaseServices.Pipe
            Dim acdb As Database
            Dim acHandle As Handle
            Dim acObjectId As ObjectId
            acdb = HostApplicationServices.WorkingDatabase
            acHandle = New Handle(Long.Parse(pipe.Handle, System.Globalization.NumberStyles.AllowHexSpecifier))
            acObjectId = acdb.GetObjectId(False, acHandle, 0)
            Using trans1 As Transaction = Core.Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction
               pipeObj = CType(trans1.GetObject(acObjectId, OpenMode.ForRead), Autodesk.Civil.DatabaseServices.Pipe)
               dArea = pipeObj.Area
               trans1.Commit()
            End Using
         Catch

      End Try
         sFall = dArea.ToString("F4")
         sFall = sFall.Replace(",", ".")
         writer.WriteAttributeString("Area", sFall)

         sFall = USIL.ToString
         sFall = sFall.Replace(",", ".")
         writer.WriteAttributeString("USIL", sFall)

         ' USManhole describes the upstream structure. Box shapes report inner length × 1000 and
         ' other shapes inner diameter or width × 1000; values that cannot be read stay 0 or
         ' empty.
         writer.WriteStartElement("USManhole")
         Dim USHDia As Double = 0.0
         Dim USHName As String = ""
         Try
            If bReverse = True Then
               USHName = EndStr.Name
               If EndStr.BoundingShape = AeccStructureBoundingShape.aeccStructureBoundingShapeBox Then
                  USHDia = EndStr.StructureInnerLength * 1000
               Else
                  USHDia = EndStr.StructureInnerDiameterOrWidth * 1000
               End If
            Else
               USHName = StartStr.Name
               If StartStr.BoundingShape = AeccStructureBoundingShape.aeccStructureBoundingShapeBox Then
                  USHDia = StartStr.StructureInnerLength * 1000
               Else
                  USHDia = StartStr.StructureInnerDiameterOrWidth * 1000
               End If
            End If

            Catch

            End Try
         Dim USE As Double = 0.0
         Dim USN As Double = 0.0
         Dim USCL As Double = 0.0
         Try
            If bReverse Then
               USE = EndStr.Position.X
               USN = EndStr.Position.Y
               USCL = EndStr.RimElevation
            Else
               USE = StartStr.Position.X
               USN = StartStr.Position.Y
               USCL = StartStr.RimElevation
            End If
            Catch
            End Try

         writer.WriteAttributeString("Name", USHName)
         sFall = USHDia.ToString
         sFall = sFall.Replace(",", ".")
         writer.WriteAttributeString("Diameter", sFall)
         sFall = USCL.ToString
         sFall = sFall.Replace(",", ".")
         writer.WriteAttributeString("CoverLevel", sFall)
         sFall = USE.ToString
         sFall = sFall.Replace(",", ".")
         writer.WriteAttributeString("Easting", sFall)
         sFall = USN.ToString
         sFall = sFall.Replace(",", ".")
         writer.WriteAttributeString("Northing", sFall)
         writer.WriteStartElement("UserSpecified")
         writer.WriteAttributeString("CoverLevel", "True")
         writer.WriteAttributeString("Coordinate", "True")
         writer.WriteEndElement()
         writer.WriteEndElement()
         writer.WriteStartElement("DSManhole")
         ' The same variables are reset before they are reused for the downstream structure, so a
         ' failure there does not carry upstream values into DSManhole.
         USHDia = 0.0
         USHName = ""
         USE = 0.0
         USN = 0.0
         USCL = 0.0
         Try
            If bReverse Then
               USHName = StartStr.Name
               USE = StartStr.Position.X
               USN = StartStr.Position.Y
               USCL = StartStr.RimElevation
               If StartStr.BoundingShape = AeccStructureBoundingShape.aeccStructureBoundingShapeBox Then
                  USHDia = StartStr.StructureInnerLength * 1000
               Else
                  USHDia = StartStr.StructureInnerDiameterOrWidth * 1000
               End If
            Else
               USHName = EndStr.Name
               USE = EndStr.Position.X
               USN = EndStr.Position.Y
               USCL = EndStr.RimElevation
               If EndStr.BoundingShape = AeccStructureBoundingShape.aeccStructureBoundingShapeBox Then
                  USHDia = EndStr.StructureInnerLength * 1000
               Else
                  USHDia = EndStr.StructureInnerDiameterOrWidth * 1000
               End If
            End If
         Catch

         End Try

         writer.WriteAttributeString("Name", USHName)
         sFall = USHDia.ToString
         sFall = sFall.Replace(",", ".")
         writer.WriteAttributeString("Diameter", sFall)
         sFall = USCL.ToString
         sFall = sFall.Replace(",", ".")
         writer.WriteAttributeString("CoverLevel", sFall)
         sFall = USE.ToString
         sFall = sFall.Replace(",", ".")
         writer.WriteAttributeString("Easting", sFall)
         sFall = USN.ToString
         sFall = sFall.Replace(",", ".")
         writer.WriteAttributeString("Northing", sFall)
         writer.WriteStartElement("UserSpecified")
         writer.WriteAttributeString("CoverLevel", "True")
         writer.WriteAttributeString("Coordinate", "True")
         writer.WriteEndElement()
         writer.WriteEndElement()
         ' Closes the Pipe element.
         writer.WriteEndElement()

         ' As in SetIndices, only the first branch writes the sub-branches that join at its final
         ' structure, after its last pipe.
         If iBranch = 1 AndAlso j = vbr._NumPipes - 1 Then
            If vbr._SubBranchesEndingAtThisStructure(j + 1) IsNot Nothing Then
               Dim sub_br_list As List(Of Integer) = vbr._SubBranchesEndingAtThisStructure(j + 1)
               For Each sub_br_num In sub_br_list
                  WriteMDXBranchPipes(writer, sub_br_num + 1, pipePrefix, MDBranches, network, numFormat, BrchArr, BrchMin)
               Next
            End If
         End If
         iPipe = iPipe + 1
      Next
      End Sub

   ''' <summary>
   ''' Writes the fixed header of the text file: a title line, today's long date, the drawing file
   ''' and network names, fixed lines, then the country text from the export form followed by ", 0".
   ''' </summary>
   Private Shared Sub WriteSWSHeader(ByRef sw As StreamWriter, ByVal fileName As String, ByVal netName As String, ByVal countryName As String)
      sw.WriteLine("INTERNATIONAL SWS-FWS")
      sw.WriteLine(System.DateTime.Now.ToLongDateString())
      sw.WriteLine()
      sw.WriteLine("File: " + fileName)
      sw.WriteLine("Network: " + netName)
      sw.WriteLine()
      sw.WriteLine("1")
      sw.WriteLine("Autodesk AutoCAD Civil 3D 2018")
      sw.WriteLine(countryName + ", 0")
   End Sub
   ''' <summary>
   ''' Writes a fixed block of settings lines that takes no values from the drawing; the order and
   ''' number of lines are part of the layout.
   ''' </summary>
   Private Shared Sub WriteSWSGlobalVars(ByRef sw As StreamWriter)
      sw.WriteLine("STANDARD.PIP")
      sw.WriteLine()
      sw.WriteLine()
      sw.WriteLine()
      sw.WriteLine()
      sw.WriteLine()
      sw.WriteLine()
      sw.WriteLine()
      sw.WriteLine()
      sw.WriteLine()
      sw.WriteLine(" 0 0 0 0")
      sw.WriteLine(" 0 0 0")
      sw.WriteLine(" 0 0 0 0 0 0")
      sw.WriteLine(" 0 0 0 0 0")
      sw.WriteLine(" 0 0 0")
      sw.WriteLine(" 0 0 0 0")
      sw.WriteLine("3")
      sw.WriteLine(" 0 0 0 0 0")
      sw.WriteLine(" 0 0 0 0 0")
      sw.WriteLine(",,,,")
      sw.WriteLine(",,,,")
   End Sub
   ''' <summary>
   ''' Text counterpart of WriteMDXBranchPipes, with the same walk and the same pipe-name
   ''' rebuilding. Each pipe becomes a record with one value per line in fixed order, and " 0" fills
   ''' unused positions. Numbers use numFormat, so the decimal mark is '.'. Unlike the XML writer, a
   ''' pipe name that is not found throws here, and the caller's error message ends the export.
   ''' </summary>
   Private Shared Sub WriteSWSBranchPipes(ByRef sw As StreamWriter, ByRef iBranch As Integer, ByRef pipePrefix As String, _
      ByRef MDBranches As List(Of MDBranch), ByRef network As AeccPipeNetwork, _
      ByRef numFormat As System.Globalization.NumberFormatInfo, ByRef BrchArr() As String, ByRef BrchMin() As String)

      Dim Bs As Integer = 0
      Dim iPipe As Integer = 0
      Dim pipeNumber As String
      Dim vbr As MDBranch = MDBranches((iBranch - 1))
      For Bs = 0 To UBound(BrchArr)
         If vbr._BranchNumber = CInt(BrchArr(Bs)) Then
            iPipe = CInt(BrchMin(Bs))
            Exit For
         End If
      Next
      For j = 0 To (vbr._NumPipes - 1)

         If vbr._SubBranchesEndingAtThisStructure(j) IsNot Nothing Then

            Dim sub_br_list As List(Of Integer) = vbr._SubBranchesEndingAtThisStructure(j)
            For Each sub_br_num In sub_br_list

               WriteSWSBranchPipes(sw, sub_br_num + 1, pipePrefix, MDBranches, network, numFormat, BrchArr, BrchMin)

            Next
         End If
         pipeNumber = MDBranch.PipeName(vbr._BranchNumber, iPipe, numFormat)
         Dim pipe = network.Pipes.Item(pipePrefix & pipeNumber)
         Dim StartStr As AeccStructure = Nothing
         Try
            StartStr = network.Structures.Item(vbr._Structures(j).Name)
         Catch

         End Try

         Dim EndStr As AeccStructure = Nothing
         Try
            EndStr = network.Structures.Item(vbr._Structures(j + 1).Name)
         Catch

         End Try
         Dim bReverse As Boolean = False
         ' bReverse swaps upstream and downstream for inverts, structure names, structure sizes
         ' and coordinates.
         If pipe.FlowDirection = AeccPipeFlowDirection.aeccFlowPipeEndToStart Then bReverse = True

         ' The record opens with the pipe number, followed by length, diameter × 1000 and fall.
         sw.WriteLine("Pipe " & pipeNumber)
         sw.WriteLine(" 0")
         sw.WriteLine(" " & pipeNumber)
         sw.WriteLine(" " & pipe.Length2D.ToString("F4", numFormat))
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" " & (pipe.InnerDiameterOrWidth * 1000).ToString(numFormat))
         Dim USIL As Double = 0.0
         Dim DSIL As Double = 0.0
         If bReverse = True Then
            USIL = pipe.EndPoint.Z - (pipe.InnerHeight / 2)
            DSIL = pipe.StartPoint.Z - (pipe.InnerHeight / 2)
         Else
            USIL = pipe.StartPoint.Z - (pipe.InnerHeight / 2)
            DSIL = pipe.EndPoint.Z - (pipe.InnerHeight / 2)
         End If
         sw.WriteLine(" " & (USIL - DSIL).ToString("F4", numFormat))
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         ' Upstream invert, inner height × 1000, the start structure's rim level, downstream
         ' invert and the end structure's rim level; a rim level that cannot be read writes " 0".
         sw.WriteLine(" " & USIL.ToString("F4", numFormat))
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" " & (pipe.InnerHeight * 1000).ToString(numFormat))
         Try
            sw.WriteLine(" " & StartStr.RimElevation.ToString("F4", numFormat))
            Catch
            sw.WriteLine(" 0")
            End Try
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" " & DSIL.ToString("F4", numFormat))
         Try
            sw.WriteLine(" " & EndStr.RimElevation.ToString("F4", numFormat))
            Catch
            sw.WriteLine(" 0")
            End Try
         ' Upstream and then downstream structure name; a missing structure writes " 0" instead.
         Try
            If bReverse Then
               sw.WriteLine(EndStr.Name)
            Else
               sw.WriteLine(StartStr.Name)
            End If
         Catch
            sw.WriteLine(" 0")
         End Try
         Try
            If bReverse = True Then
               sw.WriteLine(StartStr.Name)
            Else
               sw.WriteLine(EndStr.Name)
            End If
         Catch
            sw.WriteLine(" 0")
         End Try
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         ' Upstream and then downstream structure size: inner length × 1000 for box shapes, inner
         ' diameter or width × 1000 otherwise.
         Try
            If bReverse Then
               If EndStr.BoundingShape = AeccStructureBoundingShape.aeccStructureBoundingShapeBox Then
                  sw.WriteLine(" " & (EndStr.StructureInnerLength * 1000).ToString(numFormat))
               Else
                  sw.WriteLine(" " & (EndStr.StructureInnerDiameterOrWidth * 1000).ToString(numFormat))
               End If

            Else
               If StartStr.BoundingShape = AeccStructureBoundingShape.aeccStructureBoundingShapeBox Then
                  sw.WriteLine(" " & (StartStr.StructureInnerLength * 1000).ToString(numFormat))
               Else
                  sw.WriteLine(" " & (StartStr.StructureInnerDiameterOrWidth * 1000).ToString(numFormat))
               End If
            End If

         Catch
            sw.WriteLine(" 0")
         End Try
         Try
            If bReverse Then
               If StartStr.BoundingShape = AeccStructureBoundingShape.aeccStructureBoundingShapeBox Then
                  sw.WriteLine(" " & (StartStr.StructureInnerLength * 1000).ToString(numFormat))
               Else
                  sw.WriteLine(" " & (StartStr.StructureInnerDiameterOrWidth * 1000).ToString(numFormat))
               End If
            Else
               If EndStr.BoundingShape = AeccStructureBoundingShape.aeccStructureBoundingShapeBox Then
                  sw.WriteLine(" " & (EndStr.StructureInnerLength * 1000).ToString(numFormat))
               Else
                  sw.WriteLine(" " & (EndStr.StructureInnerDiameterOrWidth * 1000).ToString(numFormat))
               End If
            End If

         Catch
            sw.WriteLine(" 0")
         End Try
         ' For box shapes, the diameter-or-width value is written as a second dimension; other
         ' shapes write " 0".
         Try
            If bReverse Then
               If EndStr.BoundingShape = AeccStructureBoundingShape.aeccStructureBoundingShapeBox Then
                  sw.WriteLine(" " & (EndStr.StructureInnerDiameterOrWidth * 1000).ToString(numFormat))
               Else
                  sw.WriteLine(" 0")
               End If
            Else
               If StartStr.BoundingShape = AeccStructureBoundingShape.aeccStructureBoundingShapeBox Then
                  sw.WriteLine(" " & (StartStr.StructureInnerDiameterOrWidth * 1000).ToString(numFormat))
               Else
                  sw.WriteLine(" 0")
               End If
            End If
         Catch
            sw.WriteLine(" 0")
         End Try
         Try
            If bReverse Then
               If StartStr.BoundingShape = AeccStructureBoundingShape.aeccStructureBoundingShapeBox Then
                  sw.WriteLine(" " & (StartStr.StructureInnerDiameterOrWidth * 1000).ToString(numFormat))
               Else
                  sw.WriteLine(" 0")
               End If
            Else
               If EndStr.BoundingShape = AeccStructureBoundingShape.aeccStructureBoundingShapeBox Then
                  sw.WriteLine(" " & (EndStr.StructureInnerDiameterOrWidth * 1000).ToString(numFormat))
               Else
                  sw.WriteLine(" 0")
               End If
            End If
         Catch
            sw.WriteLine(" 0")
         End Try
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 3000")
         ' Upstream X and Y, then downstream X and Y, taken from the pipe's own end points in flow
         ' order.
         If bReverse Then
            sw.WriteLine(" " & pipe.EndPoint.X.ToString("F4", numFormat))
         Else
            sw.WriteLine(" " & pipe.StartPoint.X.ToString("F4", numFormat))
         End If
         If bReverse Then
            sw.WriteLine(" " & pipe.EndPoint.Y.ToString("F4", numFormat))
         Else
            sw.WriteLine(" " & pipe.StartPoint.Y.ToString("F4", numFormat))
         End If
         If bReverse Then
            sw.WriteLine(" " & pipe.StartPoint.X.ToString("F4", numFormat))
         Else
            sw.WriteLine(" " & pipe.EndPoint.X.ToString("F4", numFormat))
         End If
         If bReverse Then
            sw.WriteLine(" " & pipe.StartPoint.Y.ToString("F4", numFormat))
         Else
            sw.WriteLine(" " & pipe.EndPoint.Y.ToString("F4", numFormat))
         End If
         sw.WriteLine(" 1")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         ' Writes 11 further zero lines; the loop counter itself is not used.
         For i As Integer = 70 To 80
            sw.WriteLine(" 0")
         Next
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         sw.WriteLine(" 0")
         ' As in SetIndices, only the first branch writes the sub-branches that join at its final
         ' structure, after its last pipe.
         If iBranch = 1 AndAlso j = vbr._NumPipes - 1 Then
            If vbr._SubBranchesEndingAtThisStructure(j + 1) IsNot Nothing Then
               Dim sub_br_list As List(Of Integer) = vbr._SubBranchesEndingAtThisStructure(j + 1)
               For Each sub_br_num In sub_br_list
                  WriteSWSBranchPipes(sw, sub_br_num + 1, pipePrefix, MDBranches, network, numFormat, BrchArr, BrchMin)
               Next
            End If
         End If
         iPipe = iPipe + 1
      Next
   End Sub
      ''' <summary>
      ''' Replaces both '.' and ',' with the current culture's decimal separator before parsing. In
      ''' a comma culture, 12.004 becomes 12,004 and parses as 12.004. Text that does not parse
      ''' returns 0.
      ''' </summary>
      Public Function GetDouble(ByVal doublestring As String) As Double
      Dim value As Double
      Dim decsep As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
      Double.TryParse(Replace(Replace(doublestring, ".", decsep), ",", decsep), value)
      Return value
   End Function
   ''' <summary>
   ''' Sorts x(0..length) in place by ascending _BranchNumber. length is the last index, so -1
   ''' leaves an empty array untouched. E.g. numbers 3, 1, 2 end as 1, 2, 3. The function returns
   ''' True in every case.
   ''' </summary>
   Public Function insertion_sort(ByRef x() As MDBranch, ByVal length As Integer) As Boolean

      Dim index As Integer, i As Integer
      Dim key As MDBranch

      For i = 1 To length

         key = x(i)
         index = i - 1

         While (index >= 0)

            ' The strict > keeps branches with equal numbers in their original order.
            If (x(index)._BranchNumber > key._BranchNumber) Then

               x(index + 1) = x(index)
               index = index - 1

            Else
               Exit While
            End If
         End While

         ' Puts the saved branch into the gap left after larger ones were shifted right.
         x(index + 1) = key

      Next
      Return True
   End Function

End Class
