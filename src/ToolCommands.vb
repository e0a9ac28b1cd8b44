' Builds and owns the command definitions and the environment lists that the add-in exposes, and
' tracks which command handler is running. The constructor fills both lists once, taking each
' command's text, tooltip, group, icon, style and status text from language entries and its
' behaviour and dialog settings from code. StartCommand ends any started handler before creating a
' new one for the requested definition, and TerminateCommand ends the current one. GetActivation
' tells the host whether a command is enabled. The definitions, including their behaviour objects,
' are reused for every start.
Option Explicit On

Imports SolidEdgeFramework_VALRETIA
Imports VALRETIA.Framework.Text

Class ToolCommands
    ''' <summary>
    ''' Indexed by command id, so entry i must be the definition for CommandId value i.
    ''' </summary>
    Private _CommandDefinitions As List(Of CommandDefinition)
    Private _Environments As List(Of EnvCommands)

    Private _RunningCommand As CommandHandler = Nothing
    ''' <summary>
    ''' Holds the outgoing handler only while it is being terminated, and is cleared afterwards by
    ''' TerminateCommand.
    ''' </summary>
    Private _PreviousCommand As CommandHandler = Nothing

    Private _HelpFile As String
    Private _TestActivation As Boolean

    Private Function InitCommandList() As List(Of CommandDefinition)
        Dim NewC As CommandDefinition
        Dim CommandError As Boolean = False

        Dim CmdDefinitions As New List(Of CommandDefinition)

        ' Turns on the per-command check in GetActivation, which otherwise reports every command
        ' as enabled.
        TestActivation = True

        ' One definition for each of the MY_TOOL_COMMAND_COUNT commands. Adding a command means
        ' raising that count and configuring its definition below.
        For i As Integer = 0 To MY_TOOL_COMMAND_COUNT - 1
            NewC = New CommandDefinition(i)
            With NewC
                ' For i = 0 this reads keys such as "Cmd1.cmdText" and "Cmd1.CmdIcon". Each
                ' missing key shows its own message box.
                .CommandText = GetLangText(i, "cmdText", CommandError)
                .CommandToolTip = GetLangText(i, "CmdToolTip", CommandError)
                .CommandGroup = GetLangText(i, "CmdGroup", CommandError)
                .CommandIcon = GetLangText(i, "CmdIcon", CommandError)
                .CommandStyle = GetLangInt(i, "CmdStyle", CommandError)
                .CommandStatusText = GetLangText(i, "CmdStatusText", CommandError)
            End With
            CmdDefinitions.Add(NewC)
        Next i

        ' put in the definitions
        ' the text, icon and groups will be loaded from the language source
        CmdDefinitions(CommandId.CmdSwitchLayer).RunAndTerminate = False
        ' This single behaviour instance is created once here and is shared by every later start
        ' of the command.
        CmdDefinitions(CommandId.CmdSwitchLayer).Behavior = New ToolBehavior_SwitchLayer
        CmdDefinitions(CommandId.CmdSwitchLayer).DoDialog = True
        ' This is the only dialog type, so it sits at index 0, which ToolBehavior_SwitchLayer
        ' opens with ActivateDialog(0).
        CmdDefinitions(CommandId.CmdSwitchLayer).DialogTypes.Add(GetType(LngSelect))
        CmdDefinitions(CommandId.CmdSwitchLayer).DialogFloating = False

        Return CmdDefinitions
    End Function

    Private Function InitEnvironmentList() As List(Of EnvCommands)
        Dim envList As New List(Of EnvCommands)
        ' Each category id is stored in lowercase. All three entries offer only CmdSwitchLayer.
        envList.Add(New EnvCommands() With {.Catid = "{08244193-B78D-11D2-9216-00C04F79BE98}".ToLower, _
                .CommandIDs = New System.Collections.ObjectModel.Collection(Of Integer) From {CommandId.CmdSwitchLayer}})
        envList.Add(New EnvCommands() With {.Catid = "{F6031120-7D99-48a7-95FC-EEE8038D7996}".ToLower, _
                .CommandIDs = New System.Collections.ObjectModel.Collection(Of Integer) From {CommandId.CmdSwitchLayer}})

        envList.Add(New EnvCommands() With {.Catid = "{8DBC3B5F-02D6-4241-BE96-B12EAF83FAE6}".ToLower, _
                .CommandIDs = New System.Collections.ObjectModel.Collection(Of Integer) From {CommandId.CmdSwitchLayer}})

        Return envList
    End Function

    Private Function GetLangText(ByVal index As Integer, ByVal name As String, ByRef FoundError As Boolean) As String
        Dim errorCode As Integer
        ' Command ids are 0-based but the keys are 1-based. For example, index 0 with "CmdGroup"
        ' gives "Cmd1.CmdGroup".
        Dim langEntry As String = String.Format("Cmd{0}.{1}", (index + 1).ToString, name)
        Dim txt As String = VALRETIATool.ToolNls.GetNLString(langEntry, errorCode)
        ' Or is not short-circuiting, so ShowLangFileError runs on every call even after an
        ' earlier error, and FoundError stays True once it is set.
        FoundError = FoundError Or ShowLangFileError(errorCode, langEntry)
        Return txt
    End Function

    Private Function GetLangInt(ByVal index As Integer, ByVal name As String, ByRef FoundError As Boolean) As Integer
        Dim errorCode As Integer
        Dim langEntry As String = String.Format("Cmd{0}.{1}", (index + 1).ToString, name)
        ' The returned value is kept even when errorCode reports a problem.
        Dim txt As Integer = VALRETIATool.ToolNls.GetNLInt(langEntry, errorCode)
        FoundError = FoundError Or ShowLangFileError(errorCode, langEntry)
        Return txt
    End Function

    Private Function ShowLangFileError(ByVal RC As Integer, ByVal Tip As String) As Boolean
        Dim Error_Found As Boolean = False
        Dim ErrMsg As String = ""
        ' Codes 1 to 3 get specific texts. Any other nonzero code shows a message box with empty
        ' text but still counts as an error.
        If RC <> 0 Then
            If RC = 1 Then
                ErrMsg = "Key: " & Tip & " not found"
            Else
                If RC = 2 Then
                    ErrMsg = "Substitute error: " & Tip
                Else
                    If RC = 3 Then
                        ErrMsg = "Value error: " & Tip
                    End If
                End If
            End If
            MsgBox(ErrMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, MY_SHORT_NAME)
            Error_Found = True
        End If
        Return Error_Found
    End Function

#Region " Constructror/Properties"
    Public Sub New()
        'initialization is done here because we store state in the lists
        _CommandDefinitions = InitCommandList()
        ' Built once per instance, so later changes to language or settings are not picked up
        ' until a new ToolCommands is created.
        _Environments = InitEnvironmentList()
    End Sub

    Friend ReadOnly Property CommandDefinitions() As List(Of CommandDefinition)
        Get
            Return _CommandDefinitions
        End Get
    End Property

    Friend ReadOnly Property Environments() As List(Of EnvCommands)
        Get
            Return _Environments
        End Get
    End Property

    'get current running command
    Friend ReadOnly Property CurrentCommand() As CommandHandler
        Get
            ' A handler that exists but is not started is reported as Nothing.
            If Not _RunningCommand Is Nothing Then
                If _RunningCommand.IsStarted Then
                    Return _RunningCommand
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Property HelpFile() As String
        Get
            Return _HelpFile
        End Get
        Set(ByVal Value As String)
            _HelpFile = Value
        End Set
    End Property

    Public Property TestActivation() As Boolean
        Get
            Return _TestActivation
        End Get

        Set(ByVal Value As Boolean)
            _TestActivation = Value
        End Set
    End Property
#End Region

    Sub StartCommand(ByVal CmdID As Integer)

        'Verify CmdIndex.
        If (CmdID < 0) Or (CmdID > _CommandDefinitions.Count - 1) Then
            MsgBox("command not implemented " & CmdID.ToString)
            Return
        End If

        If Not _RunningCommand Is Nothing Then
            If _RunningCommand.IsStarted Then
                If _RunningCommand.CmdDefinition.DoDialog Then
                    Try
                        ' Errors while removing the old dialogs are ignored, so the termination
                        ' below still runs.
                        _RunningCommand.RemoveAllDialogs()
                    Catch ex As Exception
                    End Try
                End If
                _PreviousCommand = _RunningCommand
                ' The running slot is cleared before TerminateCommand is called, so CurrentCommand
                ' reports Nothing while the old handler shuts down.
                _RunningCommand = Nothing
                _PreviousCommand.TerminateCommand()
            End If
        End If

        ' The new handler receives this object as its owner before the chosen definition is
        ' started.
        _RunningCommand = New CommandHandler(Me)
        _RunningCommand.StartCommand(_CommandDefinitions(CmdID))

    End Sub

    Public Sub TerminateCommand()

        If Not _RunningCommand Is Nothing Then
            If _RunningCommand.IsStarted Then
                ' Warns if a handler from an earlier switch is still marked started, then carries
                ' on.
                If Not _PreviousCommand Is Nothing Then
                    If _PreviousCommand.IsStarted Then
                        MsgBox("Error command is still running")
                    End If
                End If
                _PreviousCommand = _RunningCommand
                _RunningCommand.TerminateCommand()
                _RunningCommand = Nothing
                ' Both slots end empty, so a later StartCommand finds nothing to terminate.
                _PreviousCommand = Nothing
            End If
        End If
    End Sub

    Public Function GetActivation(ByVal CmdId As Integer, ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application) As Integer
        'This function tests if the command can be executed
        'Results can be
        '1 - command  is enabled
        '0 - command is grayed out
        '
        'If TestActivation = False every command is enabled
        '
        If TestActivation = False Then
            Return 1
        End If
        Select Case CmdId
            Case CommandId.CmdSwitchLayer
                'always active
                Return 1

            ' With TestActivation on, any id other than CmdSwitchLayer reports 0.
            Case Else 'end of states
                Return 0
        End Select
    End Function

End Class
