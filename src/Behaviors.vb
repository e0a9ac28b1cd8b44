Imports System.Windows.Forms

Namespace Behaviors

    ''' <summary>
    ''' Runs a command's behaviour step by step. The steps are the values of the behaviour's
    ''' StepStatesType, in order; the first one is the idle step the command starts in.
    ''' </summary>
    Friend Class BehaviorHandler
        Friend Enum StateResult
            [Continue]
            Abort
            [Error]
        End Enum

        Friend Enum SwitchTransition
            [Next]
        End Enum

        Private _Parent As CommandHandler
        Private _CurrentStep As Integer
        Private _FormHiddenBySteps As Boolean

        Friend Property UserPrompt As String = ""

        Friend Sub New(ByVal Parent As CommandHandler)
            _Parent = Parent
            _CurrentStep = Steps(0)
        End Sub

        Friend ReadOnly Property Parent() As CommandHandler
            Get
                Return _Parent
            End Get
        End Property

        Private ReadOnly Property Steps() As Integer()
            Get
                Return [Enum].GetValues(_Parent.CmdDefinition.Behavior.StepStatesType).Cast(Of Integer).OrderBy(Function(s) s).ToArray
            End Get
        End Property

        ''' <summary>
        ''' Creates and shows the definition's dialog of that index and makes it the active one.
        ''' </summary>
        Friend Sub ActivateDialog(ByVal Index As Integer)
            Dim Dialog As Form = CType(Activator.CreateInstance(_Parent.CmdDefinition.DialogTypes(Index)), Form)
            _Parent.ActiveDialog = Dialog
            Dialog.Show()
        End Sub

        Friend Property FormHiddenBySteps() As Boolean
            Get
                Return _FormHiddenBySteps
            End Get
            Set(ByVal value As Boolean)
                _FormHiddenBySteps = value
                If Not _Parent.ActiveDialog Is Nothing Then _Parent.ActiveDialog.Visible = Not value
            End Set
        End Property

        ''' <summary>
        ''' Next moves to the step after the current one (after the last comes the first) and runs
        ''' it; a step named in SwitchToStep follows it. Abort or Error ends the command. Next goes on
        ''' from the handler's own current step, whatever step the caller gives.
        ''' </summary>
        Friend Function SwitchState(ByVal Transition As SwitchTransition, ByVal FromStep As Integer) As StateResult
            Dim AllSteps As Integer() = Steps
            Dim NewStep As Integer = AllSteps((Array.IndexOf(AllSteps, _CurrentStep) + 1) Mod AllSteps.Length)
            Dim RC As StateResult
            Do
                _CurrentStep = NewStep
                Dim SwitchToStep As Integer = NewStep
                RC = _Parent.CmdDefinition.Behavior.SwitchFunction(Me, NewStep, SwitchToStep)
                If RC <> StateResult.Continue Then
                    _Parent.TerminateCommand()
                    Return RC
                End If
                If SwitchToStep = NewStep Then Return RC
                NewStep = SwitchToStep
            Loop
        End Function
    End Class

    ''' <summary>
    ''' What a command does in each of its steps and on the host's events.
    ''' </summary>
    Friend MustInherit Class StandardCommandBehavior
        Public MustOverride ReadOnly Property StepStatesType() As System.Type

        Friend MustOverride Function InitStep(ByVal SController As BehaviorHandler) As BehaviorHandler.StateResult

        Friend MustOverride Function SwitchFunction(ByVal SController As BehaviorHandler, ByVal NewStep As Integer, ByRef SwitchToStep As Integer) As BehaviorHandler.StateResult

        Friend MustOverride Sub DeactivateEventFunction(ByVal SController As BehaviorHandler)

        Friend MustOverride Sub ReactivateEventFunction(ByVal SController As BehaviorHandler)

        Friend MustOverride Function MouseClickFunction(ByVal SController As BehaviorHandler, _
            ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, _
            ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object) As BehaviorHandler.StateResult
    End Class

End Namespace
