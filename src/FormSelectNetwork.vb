' Shows a dialog that lists the pipe networks of the working drawing in a combo box and returns
' the chosen network name in m_sSelItem. The network can be picked from the list or by clicking a
' pipe or structure in the drawing. When m_isRename is True, the user must also click near two
' points. Each click resolves to the handle of the nearest structure in the chosen network and is
' stored in m_sStruct and m_eStruct. OK refuses to close until both are set. When m_isRename is
' False, those controls are hidden and the form shrinks.
Imports Autodesk.AECC.Interop.Pipe
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices.Core

Public Class FormSelectNetwork

    ''' <summary>
    ''' Network name read from the combo when OK is pressed, or empty if nothing was selected.
    ''' </summary>
    Public m_sSelItem As String = ""
    ''' <summary>
    ''' Handles of the start and end structures, filled by the two point picks and left empty until
    ''' then.
    ''' </summary>
    Public m_sStruct As String = ""
    Public m_eStruct As String = ""
    ''' <summary>
    ''' Read by the Load handler and by OK, so it has to be set before the form is shown.
    ''' </summary>
    Public m_isRename As Boolean = True

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            ' SelectedItem is Nothing when the list is empty, so ToString throws and the catch
            ' leaves the name empty.
            m_sSelItem = ComboNetworkList.SelectedItem.ToString
        Catch
            m_sSelItem = ""
        End Try
        ' In rename mode both structure handles are required. A missing one shows an error and
        ' keeps the dialog open so the user can pick it.
        If m_isRename Then
            If m_sStruct.Length = 0 Then
                MessageBox.Show(MDMessages.GetMsg(2108), "MDLink", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ElseIf m_eStruct.Length = 0 Then
                MessageBox.Show(MDMessages.GetMsg(2109), "MDLink", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                Me.Close()
            End If
        Else
            Me.Close()
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Closes without reading the combo, so m_sSelItem keeps whatever value it already had.
        Me.Close()
    End Sub

    Private Sub FormSelectNetwork_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Text = MDMessages.GetMsg(2009)
        Me.Label1.Text = MDMessages.GetMsg(2010)
        Me.Label2.Text = MDMessages.GetMsg(2011) + " " + MDMessages.GetMsg(2013)
        Me.Label3.Text = MDMessages.GetMsg(2012) + " " + MDMessages.GetMsg(2013)


        Dim pipeDB As Object = New AeccPipeDatabase()
        pipeDB.Init(HostApplicationServices.WorkingDatabase.AcadDatabase)
        Dim pipeNetwork As AeccPipeNetwork = Nothing
        Dim pipeNetIt As AeccPipeNetworks = pipeDB.PipeNetworks
        ' Vertical span from the top of Label2 to the bottom of Label3, which is the height freed
        ' when both labels are hidden.
        Dim nOfs As Integer = Label3.Location.Y + Label3.Size.Height - Label2.Location.Y
        ' Red marks a structure not yet picked. The pick handlers turn the label green once a
        ' structure is found.
        Label2.ForeColor = Color.Red
        Label3.ForeColor = Color.Red
        If Not m_isRename Then
            Button4.Visible = False
            Button5.Visible = False
            Label2.Visible = False
            Label3.Visible = False
            Button2.Top = 90
            Button1.Top = 90
            Me.Height = Me.Height - nOfs
        End If

        ' The list order follows the order in which the pipe database enumerates its networks. The
        ' first entry is preselected.
        For Each pipeNetwork In pipeNetIt
            Me.ComboNetworkList.Items.Add(pipeNetwork.Name)
        Next
        If ComboNetworkList.Items.Count > 0 Then ComboNetworkList.SelectedIndex = 0
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim networkName As String = ""
        Dim index As Integer = -1
        Dim msg As String = MDMessages.GetMsg(2015)
        If GetNetworkFromDrawing(msg, networkName) Then
            ' Exact, case-insensitive match. A network name not present in the list leaves the
            ' selection unchanged.
            index = ComboNetworkList.FindStringExact(networkName)
            If index > -1 Then ComboNetworkList.SelectedIndex = index
        End If
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim opts As New PromptPointOptions(vbLf & MDMessages.GetMsg(2011) + ":")
        Dim selStruct As String = ""
        Dim resPnt As PromptPointResult = ed.GetPoint(opts)
        If resPnt.Status = PromptStatus.OK Then
            Dim userPoint As Point3d = resPnt.Value

            ' The structure is searched only in the network currently selected in the combo, so
            ' changing the selection afterwards does not update m_sStruct.
            If GetStructClosestTo(userPoint, selStruct) Then
                m_sStruct = selStruct
                Label2.ForeColor = Color.Green
                Label2.Text = MDMessages.GetMsg(2011) + " " + MDMessages.GetMsg(2014)
            End If
        End If
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim opts As New PromptPointOptions(vbLf & MDMessages.GetMsg(2012) + ":")
        Dim selStruct As String = ""
        Dim resPnt As PromptPointResult = ed.GetPoint(opts)
        If resPnt.Status = PromptStatus.OK Then
            Dim userPoint As Point3d = resPnt.Value

            ' Same as the start pick, but it fills m_eStruct and Label3.
            If GetStructClosestTo(userPoint, selStruct) Then
                m_eStruct = selStruct
                Label3.ForeColor = Color.Green
                Label3.Text = MDMessages.GetMsg(2012) + " " + MDMessages.GetMsg(2014)
            End If
        End If
    End Sub

    Private Function GetNetworkFromDrawing(ByRef prompt As String, ByRef networkName As String) As Boolean
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        GetNetworkFromDrawing = False
        Dim opts As New PromptEntityOptions(vbLf & prompt)
        opts.SetRejectMessage(MDMessages.GetMsg(2016))
        ' Only structures and pipes can be picked, so the object opened below is one of those two
        ' types.
        opts.AddAllowedClass(GetType([Structure]), True)
        opts.AddAllowedClass(GetType(Pipe), True)
        Dim pPEntRes As PromptEntityResult = ed.GetEntity(opts)
        Dim entId As ObjectId
        If pPEntRes.Status = PromptStatus.OK Then
            entId = pPEntRes.ObjectId
            Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction()
                Dim pipe As Pipe = Nothing
                Dim str As [Structure] = Nothing
                Try
                    ' The cast to Pipe throws for a structure, and the catch then opens the same
                    ' object as a Structure.
                    pipe = DirectCast(tr.GetObject(entId, OpenMode.ForRead), Pipe)
                Catch
                    str = DirectCast(tr.GetObject(entId, OpenMode.ForRead), [Structure])
                End Try
                If pipe IsNot Nothing Then
                    networkName = pipe.NetworkName
                    GetNetworkFromDrawing = True
                ElseIf str IsNot Nothing Then
                    networkName = str.NetworkName
                    GetNetworkFromDrawing = True
                End If
                ' The objects were only read; committing just ends the transaction.
                tr.Commit()
            End Using
        End If
    End Function

    Private Function GetStructClosestTo(ByRef userPoint As Point3d, ByRef strHandle As String) As Boolean
        Dim pipeDB As Object = New AeccPipeDatabase()
        pipeDB.Init(HostApplicationServices.WorkingDatabase.AcadDatabase)
        Dim minDist As Double = Double.MaxValue
        Dim index As Integer = 0
        Dim struHandle As String = ""

        GetStructClosestTo = False
        ' With no network selected (an empty list), no network matches and no structure is found.
        Dim sNetwork As String = ComboNetworkList.SelectedItem?.ToString
        Dim pipeNetwork As AeccPipeNetwork = Nothing
        Dim pipeNetIt As AeccPipeNetworks = pipeDB.PipeNetworks
        Dim structures As AeccStructures = Nothing
        Dim stru As AeccStructure = Nothing
        For Each pipeNetwork In pipeNetIt
            If pipeNetwork.Name = sNetwork Then
                structures = pipeNetwork.Structures
                Dim count As Integer = structures.Count
                ' The loop runs to count inclusive. ElementAtOrDefault returns Nothing for the
                ' index equal to count, and the null check skips it.
                For index = 0 To count
                    stru = structures.Cast(Of Object).ElementAtOrDefault(index)
                    If stru IsNot Nothing Then
                        ' The structure's Z is dropped, so the nearest structure is chosen by its
                        ' plan position.
                        Dim pntSt As New Point3d(stru.Position.X, stru.Position.Y, 0)
                        ' Strict less-than means that on equal distances the earlier structure
                        ' wins. For example, with distances 5, 3 and 3 the second structure is
                        ' kept.
                        If pntSt.DistanceTo(userPoint) < minDist Then
                            minDist = pntSt.DistanceTo(userPoint)
                            struHandle = stru.Handle
                            GetStructClosestTo = True
                        End If
                    End If
                Next
                Exit For
            End If
        Next
        ' strHandle is written only when a structure was found, so on failure the caller's
        ' previous value is kept.
        If GetStructClosestTo Then strHandle = struHandle
    End Function

    Private Sub FormSelectNetwork_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Escape closes the dialog the same way as Button1, without reading the selection.
        If e.KeyCode = System.Windows.Forms.Keys.Escape Then
            Me.Close()
        End If
    End Sub
End Class
