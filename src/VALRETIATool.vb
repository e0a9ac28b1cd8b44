''' <summary>
''' The tool's globals, set by the start class (Connect) when the host connects the add-in.
''' </summary>
Friend Module VALRETIATool
    Friend SEApplication As SolidEdgeFramework_VALRETIA.Application
    Friend MyCommands As ToolCommands
    Friend ToolOptions As MyProgramOptions
    Friend ToolNls As VALRETIA.Framework.Text.NLS
End Module
