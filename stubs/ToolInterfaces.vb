' Stand-in for the tools manager's interface (the manager can't be had here): what it reads of a tool.
Namespace VALRETIATool.VALRETIAToolInterfaces1

    Public Interface IPBUToolInfo
        Function GetLanguage() As String
        Sub SetLanguage(ByVal Language As String)
        Function GetToolShortName() As String
        Function GetToolName() As String
        Function GetToolDescription() As String
        Function GetToolIndex() As Integer
        Function GetToolKey() As String
        Function GetToolSEVersion() As Integer
    End Interface

End Namespace
