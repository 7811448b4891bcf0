Imports System.IO
Imports System.Text.RegularExpressions
Imports AcadHost

Public Class TestApiTests

    <Fact>
    Public Sub TestApi_ReportsThePickedPipeAndTheStructuresAtItsEnds()
        Dim reports As List(Of String)
        ' OK acknowledges each message box so the command can go on, and Shown keeps their texts
        ' in order.
        Using dialogs As New Dialogs(AddressOf OK)
            Run(Sample, "TESTAPI", "2B3")
            reports = dialogs.Shown
        End Using
        ' One report covers the picked pipe and one covers each of the structures at its ends.
        Assert.Equal(3, reports.Count)
        Assert.StartsWith("Selected Pipe S1.002:", reports(0))
        ' The slope checked below follows from these points: a fall of 0.2 over 40 units gives
        ' -0.005.
        Assert.Contains("Start Pt =  1080.000, 2010.000, 49.525" & vbCrLf & "  End Pt =  1120.000, 2010.000, 49.325", reports(0))
        Assert.Contains("Slope = -0.00500" & vbCrLf & "  InnerDiameterOrWidth = 0.45", reports(0))
        Assert.Contains("MaximumCover = 1.61" & vbCrLf & "  MinimumCover = 1.51", reports(0))
        ' MH3, a 1.0 x 1.5 box under rim 51.4, takes S1.001 and S2.001 in and lets S1.002 out.
        Assert.StartsWith("START Structure = MH3:", reports(1))
        Assert.Contains("StructureInnerLength = 1.5", reports(1))
        ' The centre depth is the invert depth less half the inner width: 1.85 - 0.15 = 1.7.
        Assert.Contains("Pipe 1 is: S1.001" & vbCrLf & "  IsConnectedPipeFlowingIn = True" & vbCrLf & "  IsConnectedPipeFlowingOut = False" & vbCrLf &
                        "  PipeInvertDepth = 1.85" & vbCrLf & "  PipeCenterDepth = 1.7" & vbCrLf & "  PipeInnerDiaOrWidth = 0.3", reports(1))
        Assert.Contains("Pipe 3 is: S2.001" & vbCrLf & "  IsConnectedPipeFlowingIn = True", reports(1))
        Assert.EndsWith("PipeWallThickness = 0.025", reports(1))
        Assert.StartsWith("END Structure = MH4:", reports(2))
        ' The end structure MH4 lists a third pipe named Lateral, also flowing in.
        Assert.Contains("Pipe 3 is: Lateral" & vbCrLf & "  IsConnectedPipeFlowingIn = True", reports(2))
    End Sub

    <Fact>
    Public Sub TestApi_RefusesAStructureAndEndsOnAnEmptyAnswer()
        Using dialogs As New Dialogs(AddressOf OK)
            ' 1A4 is a structure, so it is refused with a message and the prompt repeats; the
            ' empty answer then ends the command, which gives two prompts.
            Dim output As String = Run(Sample, "TESTAPI", "1A4", "")
            Assert.Equal({"Seleced entity is NOT a Civil3D Pipe - try again!"}, dialogs.Shown)
            Assert.Equal(2, Regex.Matches(output, "Select Pipe to test API functionality on").Count)
        End Using
    End Sub

    <Fact>
    Public Sub RunReport_WritesToTheCommandLineOrShowsTheErrorWithNoDrawing()
        Dim output As New StringWriter()
        Using dialogs As New Dialogs(AddressOf OK)
            ' The first run has a drawing, so its report goes to the shared writer; the second has
            ' none.
            Host.Start(Sample, New StringReader(""), output)
            StaticTest.RunReport()
            Host.Start(Nothing, New StringReader(""), output)
            StaticTest.RunReport()
            Assert.Equal({"Test Shared Sub RunReport", "Test Shared Sub RunReport"}, dialogs.Shown.Take(2))
            ' Without a drawing the failure is caught and its message is shown in a third dialog.
            Assert.StartsWith("Object reference not set to an instance of an object", dialogs.Shown(2))
        End Using
        ' The writer holds the text once, written by the first run only.
        Assert.Equal("Test Shared Sub RunReport", output.ToString())
    End Sub

End Class
