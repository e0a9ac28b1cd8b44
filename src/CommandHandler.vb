Imports System.Windows.Forms

''' <summary>
''' One running command: it starts the definition's behaviour, keeps its dialogs and routes the
''' host's events for the command to the behaviour.
''' </summary>
Friend Class CommandHandler
    Private _Parent As ToolCommands
    Private _CmdDefinition As CommandDefinition
    Private _BehaviorHnd As Behaviors.BehaviorHandler
    Private _IsStarted As Boolean = False
    Private _Dialogs As New List(Of Form)
    Private _ActiveDialog As Form
    Private WithEvents _SECommand As SolidEdgeFramework_VALRETIA.Command

    Friend Sub New(ByVal Parent As ToolCommands)
        _Parent = Parent
    End Sub

    Friend ReadOnly Property IsStarted() As Boolean
        Get
            Return _IsStarted
        End Get
    End Property

    Friend ReadOnly Property CmdDefinition() As CommandDefinition
        Get
            Return _CmdDefinition
        End Get
    End Property

    Friend ReadOnly Property BehaviorHnd() As Behaviors.BehaviorHandler
        Get
            Return _BehaviorHnd
        End Get
    End Property

    ''' <summary>
    ''' Setting a dialog also keeps it, so that ending the command removes it.
    ''' </summary>
    Friend Property ActiveDialog() As Form
        Get
            Return _ActiveDialog
        End Get
        Set(ByVal value As Form)
            _ActiveDialog = value
            If Not value Is Nothing AndAlso Not _Dialogs.Contains(value) Then _Dialogs.Add(value)
        End Set
    End Property

    ''' <summary>
    ''' IsStarted and BehaviorHnd are set before InitStep, which the dialog's events reach through
    ''' MyCommands.CurrentCommand.
    ''' </summary>
    Friend Sub StartCommand(ByVal Definition As CommandDefinition)
        _CmdDefinition = Definition
        _IsStarted = True
        _BehaviorHnd = New Behaviors.BehaviorHandler(Me)
        _SECommand = SEApplication.CreateCommand()
        _SECommand.Start()
        Dim RC As Behaviors.BehaviorHandler.StateResult = Definition.Behavior.InitStep(_BehaviorHnd)
        If RC = Behaviors.BehaviorHandler.StateResult.Error Or Definition.RunAndTerminate Then
            TerminateCommand()
        End If
    End Sub

    Friend Sub RemoveAllDialogs()
        For Each Dialog As Form In _Dialogs.ToArray
            Dialog.Close()
            Dialog.Dispose()
        Next
        _Dialogs.Clear()
        _ActiveDialog = Nothing
    End Sub

    ''' <summary>
    ''' The dialogs are removed while the command still counts as started, because their closing
    ''' handlers read MyCommands.CurrentCommand.
    ''' </summary>
    Friend Sub TerminateCommand()
        If Not _IsStarted Then Return
        RemoveAllDialogs()
        _IsStarted = False
        _SECommand.Done()
        _SECommand = Nothing
    End Sub

    Private Sub SECommand_Activate() Handles _SECommand.Activate
        _CmdDefinition.Behavior.ReactivateEventFunction(_BehaviorHnd)
    End Sub

    Private Sub SECommand_Deactivate() Handles _SECommand.Deactivate
        _CmdDefinition.Behavior.DeactivateEventFunction(_BehaviorHnd)
    End Sub

    Private Sub SECommand_MouseClick(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, _
            ByVal dZ As Double, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object) Handles _SECommand.MouseClick
        If _CmdDefinition.Behavior.MouseClickFunction(_BehaviorHnd, sButton, sShift, dX, dY, dZ, lKeyPointType, _
                pGraphicDispatch) <> Behaviors.BehaviorHandler.StateResult.Continue Then
            TerminateCommand()
        End If
    End Sub
End Class
