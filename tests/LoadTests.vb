Imports AcadHost

Public Class LoadTests

    <Fact>
    Public Sub Netload_CreatesTheEntryPointAndRegistersTheCommands()
        Run(Sample)
        ' Loading the sample yields exactly one application object, of the command-set type;
        ' Single fails if there are none or several.
        Assert.IsType(Of Compatibility.CUIBasicCommandSet)(Host.Applications.Single())
        Assert.Equal({"MDExportFile", "MDImportFile", "TestAPI"}, Host.Commands.Keys.OrderBy(Function(k) k))
        ' Upper, lower and mixed-case lookups all find their entries, so the command table ignores
        ' case, and each entry names the method behind the command.
        Assert.Equal("ExportFile", Host.Commands("MDEXPORTFILE").Name)
        Assert.Equal("ImportFile", Host.Commands("mdimportfile").Name)
        Assert.Equal(GetType(CmdTestPipeAndStructureAPI), Host.Commands("TestApi").DeclaringType)
    End Sub

End Class
