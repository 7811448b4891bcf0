Imports System.IO
Imports AcadHost

Public Class SelectNetworkTests

    <Fact>
    Public Sub StructurePicks_TakeTheNearestStructuresAndOkWaitsForBoth()
        ' Two scripted picks wait on input, one for the start structure and one for the end; the
        ' command-line output is thrown away.
        Host.Start(Sample, New StringReader("1079,2011" & vbLf & "1161,2001,7" & vbLf), New StringWriter())
        Dim form As New FormSelectNetwork()
        Dim labels As New List(Of String)
        ' The handler runs for each shown dialog: any dialog other than the form is acknowledged
        ' with OK, while for the form it chooses a network and presses its buttons in order.
        Using dialogs As New Dialogs(Sub(shown)
                                         If shown IsNot form Then
                                             OK(shown)
                                             Return
                                         End If
                                         Find(Of ComboBox)(form, "ComboNetworkList").SelectedItem = "Storm Network"
                                         ' Button2 is pressed three times: with no structure set,
                                         ' after the start pick, and after both picks.
                                         Click(form, "Button2")
                                         Click(form, "Button4")
                                         ' The label is read straight after its pick, before the
                                         ' next press can change the form.
                                         labels.Add(Find(Of Label)(form, "Label2").Text)
                                         Click(form, "Button2")
                                         Click(form, "Button5")
                                         labels.Add(Find(Of Label)(form, "Label3").Text)
                                         Click(form, "Button2")
                                     End Sub)
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(form)
            ' The first entry is the form itself; each Button2 press made while a structure is
            ' still missing adds one message, and the press after both picks adds none.
            Assert.Equal({MDMessages.GetMsg(2009), MDMessages.GetMsg(2108), MDMessages.GetMsg(2109)}, dialogs.Shown)
        End Using
        Assert.Equal({MDMessages.GetMsg(2011) & " " & MDMessages.GetMsg(2014), MDMessages.GetMsg(2012) & " " & MDMessages.GetMsg(2014)}, labels)
        ' Each pick lands about 1.41 units from a manhole (one unit off in x and one in y), so the
        ' nearest structure is taken, not an exact hit.
        Assert.Equal("Storm Network", form.m_sSelItem)
        ' MH3 stands at 1080,2010 and MH5 at 1160,2000.
        Assert.Equal({"1A3", "1A5"}, {form.m_sStruct, form.m_eStruct})
        ' A drawing with no network: the list stays empty, and a pick finds no structure.
        Dim empty As String = TempFile(".xml")
        ' An empty root element gives the host a drawing with no networks.
        File.WriteAllText(empty, "<Drawing />")
        Host.Start(empty, New StringReader("1079,2011" & vbLf), New StringWriter())
        form = New FormSelectNetwork()
        Using dialogs As New Dialogs(Sub(shown)
                                         If shown IsNot form Then
                                             OK(shown)
                                             Return
                                         End If
                                         Click(form, "Button4")
                                         Click(form, "Button2")
                                         ' Button2 cannot finish without picks, so the handler
                                         ' closes the form itself so the modal call can return.
                                         form.Close()
                                     End Sub)
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(form)
            ' A pick that finds no structure shows no dialog of its own, leaving only the form and
            ' one message.
            Assert.Equal({MDMessages.GetMsg(2009), MDMessages.GetMsg(2108)}, dialogs.Shown)
        End Using
    End Sub

End Class
