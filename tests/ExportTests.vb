Imports System.IO

''' <summary>
''' Runs MDEXPORTFILE through the Harness on the Sample and Branches drawings, then checks the
''' dialogs shown, the report lists and the written file against the drawing's own pipe and
''' structure attributes.
''' </summary>
Public Class ExportTests

    <Fact>
    Public Sub ExportFile_WritesTheNetworkToAnMdxFile()
        ' TempFile gives a new GUID-named path in the temp folder, so each run writes its own
        ' file.
        Dim file As String = TempFile(".mdx")
        Dim report As New List(Of String())
        ' Export answers every dialog and returns each one's message text or title, in order;
        ' report receives three arrays: the network label, the parts-to-export lines and the
        ' parts-not-to-export lines.
        Dim shown As List(Of String) = Export(Sample, "Storm Network", file, report)
        Assert.Equal({MDMessages.GetMsg(2009), MDMessages.GetMsg(2000), MDMessages.GetMsg(2022)}, shown)
        ' The report shown before OK: each branch from its top structure down, then what is left out.
        Dim branch As String = MDMessages.GetMsg(2032) & " ", at As String = " " & MDMessages.GetMsg(2019) & " ", pipeLine As String = "  " & MDMessages.GetMsg(2033) & " "
        ' Each entry of report is checked whole, so a changed label, an added blank line or a
        ' reordered branch fails here.
        Assert.Equal({MDMessages.GetMsg(2002) & "Storm Network"}, report(0))
        ' Each branch opens with a blank line and its number, then alternates structure and pipe;
        ' branch 2 ends at MH3, the structure where it joins branch 1.
        Assert.Equal({"", branch & "1", at & "MH1", pipeLine & "S1.000", at & "MH2", pipeLine & "S1.001", at & "MH3", pipeLine & "S1.002", at & "MH4", pipeLine & "S1.003", at & "MH5",
                      "", branch & "2", at & "MH6", pipeLine & "S2.000", at & "MH7", pipeLine & "S2.001", at & "MH3"}, report(1))
        Assert.Equal({"", "1 " & MDMessages.GetMsg(2020), "  Lateral", "", "1 " & MDMessages.GetMsg(2021), "  Gully"}, report(2))
        ' Only the first Network under Site/Networks is read; the export of one network is
        ' expected to give exactly one.
        Dim network As XElement = XDocument.Load(file).Root.Element("Site").Element("Networks").Element("Network")
        Assert.Equal("Storm Network", network.@Name)
        Assert.Equal("S", network.@PipePrefix)
        Dim pipes As XElement() = network.Element("Pipes").Elements("Pipe").ToArray()
        ' The sub-branch S2 joins at MH3, so its pipes come before S1.002, which leaves MH3.
        Assert.Equal({"1.000", "1.001", "2.000", "2.001", "1.002", "1.003"}, pipes.Select(Function(p) p.@PipeNumber))
        ' Index is the zero-based position in the written order, not the pipe number.
        Assert.Equal({"0", "1", "2", "3", "4", "5"}, pipes.Select(Function(p) p.@Index))
        ' Traced: 1.000 (index 0) feeds 1.001 (1), which feeds 1.002 (4); 2.000 (2) feeds 2.001
        ' (3), which ends at MH3 and so also feeds 1.002 (4); 1.002 feeds 1.003 (5), and the
        ' outfall pipe 1.003 gets 0.
        Assert.Equal({"1", "4", "3", "4", "5", "0"}, pipes.Select(Function(p) p.@DSPipeIndex))
        For Each pipe As XElement In pipes
            ' The drawn pipe is found by name, which is the network's prefix S followed by the
            ' written pipe number.
            Dim drawn As XElement = Part(Sample, "S" & pipe.@PipeNumber)
            Dim diameter As Double = Number(drawn, "Diameter")
            ' The invert is taken as the centre's z less half the diameter: a z of 10.15 with
            ' diameter 0.3 gives 10.0.
            Dim upstream As Double = Number(drawn, "StartPoint", 2) - diameter / 2
            Dim downstream As Double = Number(drawn, "EndPoint", 2) - diameter / 2
            ' Length is measured in plan only, ignoring z: a run of 3 in x and 4 in y gives 5.
            Dim length As Double = Math.Sqrt((Number(drawn, "EndPoint", 0) - Number(drawn, "StartPoint", 0)) ^ 2 + (Number(drawn, "EndPoint", 1) - Number(drawn, "StartPoint", 1)) ^ 2)
            Assert.Equal(length, Number(pipe, "Length"), 4)
            ' The written diameter is the drawn one times 1000, so a drawn 0.3 must be written as
            ' 300.
            Assert.Equal(diameter * 1000, Number(pipe, "Diameter"), 6)
            Assert.Equal(upstream - downstream, Number(pipe, "Fall"), 4)
            Assert.Equal(upstream, Number(pipe, "USIL"), 6)
            ' Area is the full circular section from the drawn diameter: 0.3 gives about 0.0707.
            Assert.Equal(Math.PI / 4 * diameter ^ 2, Number(pipe, "Area"), 4)
            ' Each pair names the written manhole element and the drawn pipe attribute holding the
            ' joined structure's handle.
            For Each manhole As String In {"USManhole:Start", "DSManhole:End"}
                Dim written As XElement = pipe.Element(manhole.Split(":"c)(0))
                Dim drawnStructure As XElement = Joined(Sample, drawn, manhole.Split(":"c)(1))
                Assert.Equal(drawnStructure.@Name, written.@Name)
                ' A Box structure writes its Length as the manhole diameter; any other shape
                ' writes its Diameter.
                Assert.Equal(Number(drawnStructure, If(drawnStructure.@Shape = "Box", "Length", "Diameter")) * 1000, Number(written, "Diameter"), 6)
                Assert.Equal(Number(drawnStructure, "Rim"), Number(written, "CoverLevel"), 6)
                Assert.Equal(Number(drawnStructure, "X"), Number(written, "Easting"), 6)
                Assert.Equal(Number(drawnStructure, "Y"), Number(written, "Northing"), 6)
            Next
        Next
    End Sub

    <Fact>
    Public Sub ExportFile_WritesAnSwsFileChosenWithTheBrowseButton()
        Dim file As String = TempFile(".sws")
        Dim fileTypes As New List(Of String)
        ' Unlike Export, this answer presses the browse button and fills in the save dialog
        ' itself.
        Using dialogs As New Dialogs(Sub(form)
                                         Select Case form.Name
                                             Case "FormSelectNetwork"
                                                 Find(Of ComboBox)(form, "ComboNetworkList").SelectedItem = "Storm Network"
                                                 Click(form, "Button2")
                                             Case "FormExportFile"
                                                 ' The browse button must put the path chosen in the
                                                 ' save dialog, answered below, into TxtFileName.
                                                 Click(form, "BtnFileName")
                                                 Assert.Equal(file, Find(Of TextBox)(form, "TxtFileName").Text)
                                                 Click(form, "BtnOK")
                                             Case Else
                                                 ' The save dialog is recognised by its title; any
                                                 ' other unnamed form is treated as a message box and
                                                 ' closed with OK.
                                                 If form.Text <> MDMessages.GetMsg(2007) Then
                                                     OK(form)
                                                     Return
                                                 End If
                                                 ' The exact-type test leaves out ComboBox
                                                 ' subclasses; the DropDownList box holds the file
                                                 ' types and the editable DropDown box the name.
                                                 Dim boxes As ComboBox() = form.Controls.OfType(Of ComboBox).Where(Function(box) box.GetType() Is GetType(ComboBox)).ToArray()
                                                 fileTypes.AddRange(boxes.Single(Function(box) box.DropDownStyle = ComboBoxStyle.DropDownList).Items.Cast(Of Object).Select(Function(item) item.ToString()))
                                                 boxes.Single(Function(box) box.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                                                 form.Controls.OfType(Of Button).Single(Function(button) button.Text = "Save").PerformClick()
                                         End Select
                                     End Sub)
            Run(Sample, "MDEXPORTFILE")
            Assert.Equal({MDMessages.GetMsg(2009), MDMessages.GetMsg(2000), MDMessages.GetMsg(2007), MDMessages.GetMsg(2022)}, dialogs.Shown)
        End Using
        ' The filter lists MDX, SWS and FWS in that order, so the file type offered first is MDX.
        Assert.Equal({"MDX Files (*.mdx)", "SWS Files (*.sws)", "FWS Files (*.fws)"}, fileTypes)
        Dim lines As String() = IO.File.ReadAllLines(file)
        Assert.Equal({"INTERNATIONAL SWS-FWS", "Network: Storm Network", "UK, 0"}, {lines(0), lines(4), lines(8)})
        ' Each pipe block begins with a line "Pipe " and its number; every later field is read at
        ' a fixed offset from that line.
        Dim starts As Integer() = Enumerable.Range(0, lines.Length).Where(Function(i) lines(i).StartsWith("Pipe ")).ToArray()
        Assert.Equal({"Pipe 1.000", "Pipe 1.001", "Pipe 2.000", "Pipe 2.001", "Pipe 1.002", "Pipe 1.003"}, starts.Select(Function(i) lines(i)))
        For Each at As Integer In starts
            Dim drawn As XElement = Part(Sample, "S" & lines(at).Substring(5))
            Dim diameter As Double = Number(drawn, "Diameter")
            Dim upstream As Double = Number(drawn, "StartPoint", 2) - diameter / 2
            Dim downstream As Double = Number(drawn, "EndPoint", 2) - diameter / 2
            Dim manholes As XElement() = {"Start", "End"}.Select(Function(joint) Joined(Sample, drawn, joint)).ToArray()
            Assert.Equal(diameter * 1000, Double.Parse(lines(at + 6)), 6)
            Assert.Equal(upstream - downstream, Double.Parse(lines(at + 7)), 4)
            ' Both sides are rounded to four places; offsets 18, 22, 25 and 26 hold the upstream
            ' invert, start rim, downstream invert and end rim.
            Assert.Equal({upstream, Number(manholes(0), "Rim"), downstream, Number(manholes(1), "Rim")}.Select(Function(value) Math.Round(value, 4)), {18, 22, 25, 26}.Select(Function(offset) Math.Round(Double.Parse(lines(at + offset)), 4)))
            Assert.Equal({manholes(0).@Name, manholes(1).@Name}, {lines(at + 27), lines(at + 28)})
        Next
        ' Where the culture's decimal separator is a comma, the numbers still take a dot; only the date differs.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' de-DE writes decimals with a comma; the Finally restores the thread's culture so later
        ' tests on this thread are not affected.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Export(Sample, "Storm Network", file)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        ' The first two lines are skipped in the comparison.
        Assert.Equal(lines.Skip(2), IO.File.ReadAllLines(file).Skip(2))
    End Sub

    <Fact>
    Public Sub ExportFile_ReportsEachErrorWithItsMessage()
        ' TempFile("") names a folder that is never created, so any file inside it cannot be
        ' written.
        Dim missing As String = Path.Combine(TempFile(""), "network")
        ' Foul Network ends after its second message, before the export dialog appears.
        Assert.Equal({MDMessages.GetMsg(2009), MDMessages.GetMsg(2017)}, Export(Sample, "Foul Network", missing & ".mdx"))
        ' For Broken, the second message names the two pipes S1.000 and S1.001 with a line break
        ' before its last part.
        Assert.Equal(MDMessages.GetMsg(2100) & " S1.000 " & MDMessages.GetMsg(2101) & " S1.001" & vbCrLf & MDMessages.GetMsg(2102), Export(Branches, "Broken", missing & ".mdx")(1))
        ' A failed MDX write and a failed SWS write each end with their own message, followed by
        ' details.
        Assert.StartsWith(MDMessages.GetMsg(2103) & " ", Export(Sample, "Storm Network", missing & ".mdx").Last())
        Assert.StartsWith(MDMessages.GetMsg(2104) & " ", Export(Sample, "Storm Network", missing & ".sws").Last())
        ' A failed export must not create the missing folder.
        Assert.False(Directory.Exists(Path.GetDirectoryName(missing)))
    End Sub

    <Fact>
    Public Sub PickButton_SelectsTheNetworkOfThePickedPartAndEscapeEndsTheExport()
        Dim picked As String = Nothing
        Dim report As String = Nothing
        Dim output As String
        Using dialogs As New Dialogs(Sub(form)
                                         Select Case form.Name
                                             Case "FormSelectNetwork"
                                                 ' Button3 hands the pick to the command line, where
                                                 ' the line typed after the command answers it; the
                                                 ' list must then show the picked part's network.
                                                 Click(form, "Button3")
                                                 picked = CStr(Find(Of ComboBox)(form, "ComboNetworkList").SelectedItem)
                                                 Click(form, "Button2")
                                             Case "FormExportFile"
                                                 report = Find(Of Label)(form, "LabNetworkName").Text & "|" & Find(Of TextBox)(form, "TxtFileName").Text
                                                 ' Press raises OnKeyDown directly, so Escape must
                                                 ' end the export with no further dialog.
                                                 Press(form, Keys.Escape)
                                         End Select
                                     End Sub)
            output = Run(Sample, "MDEXPORTFILE", "2B5")
            Assert.Equal({MDMessages.GetMsg(2009), MDMessages.GetMsg(2000)}, dialogs.Shown)
        End Using
        ' The list starts on Foul Network, the first in order.
        Assert.Equal("Storm Network", picked)
        ' The file offered at first is the drawing's name with .mdx, in the current folder.
        Assert.Equal(MDMessages.GetMsg(2002) & "Storm Network|" & Directory.GetCurrentDirectory() & "\Sample.mdx", report)
        ' Ending with Escape still prints a message on the command line.
        Assert.Contains(MDMessages.GetMsg(2015), output)
    End Sub

    <Fact>
    Public Sub ExportFile_OrdersTheBranchesFindsWhereEachJoinsAndNumbersThePipes()
        Dim file As String = TempFile(".mdx")
        Export(Branches, "Branches", file)
        Dim pipes As XElement() = XDocument.Load(file).Descendants("Pipe").ToArray()
        ' S2 joins S1 at B, S3 joins S2 at F, and S4, a single pipe drawn against its flow, joins S1 at its outfall D.
        Assert.Equal({"1.000", "2.000", "3.000", "2.001", "1.001", "1.002", "4.000"}, pipes.Select(Function(p) p.@PipeNumber))
        Assert.Equal({"0", "1", "2", "3", "4", "5", "6"}, pipes.Select(Function(p) p.@Index))
        ' Traced: 1.000 feeds 1.001 (4); 2.000 and 3.000 feed 2.001 (3); 2.001 feeds 1.001 (4);
        ' 1.002 and 4.000 both end at outfall D, so both get 0.
        Assert.Equal({"4", "3", "3", "4", "5", "0", "0"}, pipes.Select(Function(p) p.@DSPipeIndex))
        ' In Gaps, S1.000 has no structure at its head, branch 2 has no path, and Spur and S1.new are no
        ' numbered pipes: branch 3 is still built and joins branch 1 at J1.
        Assert.Equal({MDMessages.GetMsg(2009), MDMessages.GetMsg(2100) & " S2.000 " & MDMessages.GetMsg(2101) & " S2.001" & vbCrLf & MDMessages.GetMsg(2102), MDMessages.GetMsg(2000), MDMessages.GetMsg(2022)}, Export(Branches, "Gaps", file))
        pipes = XDocument.Load(file).Descendants("Pipe").ToArray()
        Assert.Equal({"1.000", "3.000", "1.001"}, pipes.Select(Function(p) p.@PipeNumber))
        ' Both 1.000 and 3.000 flow into 1.001 at index 2, which is the outfall pipe.
        Assert.Equal({"2", "2", "0"}, pipes.Select(Function(p) p.@DSPipeIndex))
        ' A pipe with no structure at its head is written with an empty upstream manhole name.
        Assert.Equal({"", "J1"}, {pipes(0).Element("USManhole").@Name, pipes(0).Element("DSManhole").@Name})
    End Sub

End Class
