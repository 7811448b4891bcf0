Namespace Compatibility

    ''' <summary>
    ''' The plug-in's entry point, named by the ExtensionApplication attribute: the host creates it
    ''' when it loads the plug-in and calls Initialize, and Terminate when it ends.
    ''' </summary>
    Public Class CUIBasicCommandSet
        Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

        Public Sub Initialize() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize
        End Sub

        Public Sub Terminate() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate
        End Sub

    End Class

End Namespace
