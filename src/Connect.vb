Imports VALRETIA.Framework.Text

''' <summary>
''' The start class that the CAD host loads: it sets the tool's globals when the host connects the
''' add-in and hands the host's calls to them.
''' </summary>
Public Class Connect
    Private _MyAddin As MyAddin

    Public Sub OnConnection(ByVal AddInInstance As SolidEdgeFramework_VALRETIA.AddIn)
        _MyAddin = New MyAddin(AddInInstance)
        SEApplication = _MyAddin.Application
        ToolNls = New NLS
        ToolNls.AppName = MY_SHORT_NAME
        ToolNls.LangFilePath = GetLanguageSource(My.Application.Info.DirectoryPath)
        ToolNls.Language = MY_TOOL_DEFAULT_LANGUAGE
        ToolOptions = New MyProgramOptions("")
        MyCommands = New ToolCommands
    End Sub

    ''' <summary>
    ''' Registers the commands listed for that environment with the host.
    ''' </summary>
    Public Sub OnConnectToEnvironment(ByVal EnvCatID As String)
        For Each Env As EnvCommands In MyCommands.Environments.Where(Function(e) e.Catid = EnvCatID.ToLower)
            For Each Id As Integer In Env.CommandIDs
                With MyCommands.CommandDefinitions(Id)
                    _MyAddin.AddInEx.AddCommand(EnvCatID, Id, .CommandText, .CommandToolTip, .CommandGroup, _
                        .CommandIcon, .CommandStyle, .CommandStatusText)
                End With
            Next
        Next
    End Sub

    Public Sub OnCommand(ByVal CommandID As Integer)
        MyCommands.StartCommand(CommandID)
    End Sub

    ''' <summary>
    ''' 1 when the command is enabled, 0 when it is grayed out.
    ''' </summary>
    Public Function OnCommandUpdateUI(ByVal CommandID As Integer) As Integer
        Return MyCommands.GetActivation(CommandID, SEApplication)
    End Function

    Public Sub OnDisconnection()
        MyCommands.TerminateCommand()
        ToolOptions.SaveMyUserChanges()
    End Sub
End Class
