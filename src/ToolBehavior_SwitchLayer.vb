' Implements the single language-switch command as a step-based behaviour. InitStep runs only when
' a draft document is active. It builds the layer list of the active sheet, fills the dialog combo
' box with the language names and preselects the active language. SwitchFunction reacts to step
' changes: step 2 passes the chosen name and the active sheet to the layer list and then returns
' to the dialog step, while the idle step clears the prompt and aborts. InitStep must succeed
' first, because SwitchFunction uses the document and the layer list that it stores.
Option Explicit On
Option Strict On

Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeDraft_VALRETIA


Friend Class ToolBehavior_SwitchLayer
    Inherits StandardCommandBehavior

    ''' <summary>
    ''' These four fields are set only in InitStep.
    ''' </summary>
    Private _SEDraftDoc As SolidEdgeDraft_VALRETIA.DraftDocument
    Private _IsDraft As Boolean = False
    Private _LayerList As SE_Layers(Of MyDraftLayer)
    Private _ActiveLanguageIndex As Integer


    Friend Enum CommandStepStates As Integer
        STEP_Idle = 0
        STEP_Step1_Dialog = 1
        STEP_Step2_ShowOnlyLayer = 2
    End Enum

    Public Overrides ReadOnly Property StepStatesType() As System.Type
        Get
            Return GetType(ToolBehavior_SwitchLayer.CommandStepStates)
        End Get
    End Property

    Friend Overrides Function InitStep(ByVal SController As BehaviorHandler) As BehaviorHandler.StateResult
        SController.UserPrompt = ""
        ' Dialog index 0 is the LngSelect type registered in ToolCommands, and the cast in the
        ' With block below depends on that.
        SController.ActivateDialog(0)
        ' For any other document type the method returns Error and leaves the fields unset.
        If SEApplication.ActiveDocumentType = DocumentTypeConstants.igDraftDocument Then
            _SEDraftDoc = CType(SEApplication.ActiveDocument, SolidEdgeDraft_VALRETIA.DraftDocument)
            _IsDraft = True
            _LayerList = New SE_Layers(Of MyDraftLayer)(_SEDraftDoc.ActiveSheet)
            ' This index must fall within the names added below, otherwise setting SelectedIndex
            ' throws ArgumentOutOfRangeException. A value of -1 leaves nothing selected.
            _ActiveLanguageIndex = _LayerList.ActiveLanguageNameIndex
            With CType(SController.Parent.ActiveDialog, LngSelect)
                With .CboLanguages
                    ' The names are appended to whatever the combo box already holds, because its
                    ' items are not cleared first.
                    .Items.AddRange(_LayerList.LanguageNames.ToArray)
                    .SelectedIndex = _ActiveLanguageIndex
                End With
            End With
            Return SController.SwitchState(BehaviorHandler.SwitchTransition.Next, CommandStepStates.STEP_Idle)
        End If
        Return BehaviorHandler.StateResult.Error
    End Function

    Friend Overrides Function SwitchFunction(ByVal SController As BehaviorHandler, ByVal NewStep As Integer, ByRef SwitchToStep As Integer) As BehaviorHandler.StateResult
        Dim RC As BehaviorHandler.StateResult = BehaviorHandler.StateResult.Continue
        Select Case NewStep
            Case CommandStepStates.STEP_Step1_Dialog
                ' Shows the dialog again while the user chooses a language.
                SController.FormHiddenBySteps = False


            Case CommandStepStates.STEP_Step2_ShowOnlyLayer
                SController.FormHiddenBySteps = True
                'get the selected language
                Dim Lng As String
                Lng = CStr(CType(SController.Parent.ActiveDialog, LngSelect).CboLanguages.SelectedItem)
                _LayerList.ShowLanguage(_SEDraftDoc.ActiveSheet, Lng)
                SController.FormHiddenBySteps = False
                ' Setting the ByRef target back to step 1 keeps the command running, so the user
                ' can switch languages repeatedly.
                SwitchToStep = CommandStepStates.STEP_Step1_Dialog
                Return BehaviorHandler.StateResult.Continue


            Case CommandStepStates.STEP_Idle
                ' Hides the form and clears both the stored prompt and the host status bar. It
                ' then returns Abort instead of Continue.
                SController.FormHiddenBySteps = True
                SController.UserPrompt = ""
                ToolBase.SetStatusBar(SEApplication, SController.UserPrompt)

                Return BehaviorHandler.StateResult.Abort

        End Select
        ' Any step number not handled above falls through to Continue.
        Return RC
    End Function
    Friend Overrides Sub DeactivateEventFunction(ByVal SController As BehaviorHandler)
        'Nothing
    End Sub

    ''' <summary>
    ''' Restores the stored prompt in the status bar when the command becomes active again.
    ''' </summary>
    Friend Overrides Sub ReactivateEventFunction(ByVal SController As BehaviorHandler)
        'Reset user prompt.
        ToolBase.SetStatusBar(SEApplication, SController.UserPrompt)

    End Sub

    ''' <summary>
    ''' Mouse input is ignored, and the method always returns Continue.
    ''' </summary>
    Friend Overrides Function MouseClickFunction(ByVal SController As BehaviorHandler, _
    ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, _
    ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object) As BehaviorHandler.StateResult
        Dim RC As BehaviorHandler.StateResult = BehaviorHandler.StateResult.Continue

        Return RC
    End Function

End Class
