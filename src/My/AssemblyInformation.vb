Imports System.Reflection
Imports System.Resources
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.Runtime

' Information about this assembly is defined by the following
' attributes. 
'
' change them to the information which is associated with the assembly
' you compile.

' The assembly is not visible to the COM
<Assembly: ComVisible(False)>

' Guid is used as the typelib id, if this project is exposed to COM
<Assembly: Guid("9d57dab8-4bb2-440f-841d-d53810d23075")>

' NeutralResourcesLanguage specifies the culture of embedded resources. If the resources 
' for your culture are not embedded then the resources from NeutralResourcesLanguage 
' will be used. 
' For example, if you specify French, and you embed a French resource file (.fr-FR.resx), 
' but fail to embed the neutral resource file (.resx), then these French resources will be used, 
' and a warning will be displayed by the resource manager. On the other hand, if you fail 
' to embed a French resource file, but do embed the neutral resource file, then the 
' neutral resource file will be used, but no warning will be displayed.
' If none of the resource files for the specified language are embedded, then the resource
' manager will automatically look for the language hierarchy by removing the country and
' script information and then the language information, for example it will search for 'en'
' if you specify 'en-US'. Once a language is found in the hierarchy, the resources will either
' be used from that culture or from NeutralResourcesLanguage. In that case, if only some of the resources
' are translated then only these resources will be used from the satellite assembly and all other resources 
' will be used from NeutralResourcesLanguage. For example, say you embed a French resource file containing 
' 2 strings and you set NeutralResourcesLanguage to US English, while you have 10 strings in the default resource file. 
' The statement '<Assembly: NeutralResourcesLanguageAttribute("en-US", UltimateResourceFallbackLocation.MainAssembly)> 
' will search in the following order: fr-FR-Script-Country, fr-FR-Script, fr-FR, fr-Script-Country, fr-Script, 
' fr, en-US, en-Script-Country, en-Script, en-Country, en, where the 2 strings will come from the French 
' resource file and the remaining 8 strings will be used from the main resources (en-US).

<Assembly: NeutralResourcesLanguageAttribute("en-US", UltimateResourceFallbackLocation.MainAssembly)>

' This class specifies that custom arguments should be parsed on command, such as netload.  
' If you wish to specify cmd line args use the following sysntax [CommandLineArgs("/customcmdline")]
' where /customcmdline is your custom syntax.
<Assembly: ExtensionApplication(GetType(Compatibility.CUIBasicCommandSet))>

Namespace My
    Module AssemblyInformation
        Public Const BuildTag As String = ""
        Public Const Comments As String = ""
        Public Const CompanyName As String = "Example Corp."
        Public Const ProductName As String = "Microdrainage Utility for AutoCAD® Civil 3D® 2022"
        Public Const ProductVersion As String = "2022.0.0"
        Public Const LegalTrademarks As String = ""
        Public Const CopyrightNotice As String = "© Example Corp. 1998-2022. All rights reserved."
        Public Const FileVersion As String = "2022.0.0"
    End Module
End Namespace
