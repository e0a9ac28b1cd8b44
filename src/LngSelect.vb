' Dialog form that drives the active command. OK, or picking a language while auto-apply is
' checked, advances the command's behavior state. Cancel or Escape hides the form and ends the
' command. On load it fills captions and tooltips from localized strings and restores the saved
' position and auto-apply flag from the private config. Closing or a visibility change writes them
' back. Dragging on the flow panel moves the form, with the offset corrected when the dialog is
' docked rather than floating.
Imports System.Windows.Forms
Imports System.Drawing

Public Class LngSelect

 ''' <summary>
 ''' Advances the active command's behavior handler to its next state with argument 0; the language
 ''' list makes the same call when auto-apply is on.
 ''' </summary>
 Private Sub OK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnOK.Click
  MyCommands.CurrentCommand.BehaviorHnd.SwitchState(Behaviors.BehaviorHandler.SwitchTransition.Next, 0)
 End Sub

 ''' <summary>
 ''' Hides the dialog first, then ends the active command; Escape does the same through KeyPress.
 ''' </summary>
 Private Sub Cancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnAbort.Click   'Annule la commande
  Me.Hide()
  MyCommands.CurrentCommand.TerminateCommand()
 End Sub

 Private Sub LngSelect_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Me.KeyPress
  ' Only Escape is handled here; other keys pass through unchanged.
  If e.KeyChar = Convert.ToChar(Windows.Forms.Keys.Escape) Then
   Me.Hide()
   MyCommands.CurrentCommand.TerminateCommand()
  End If
 End Sub

 Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
  Dim Status As Integer
  ' Each lookup sets Status, but only this first one is checked: a positive value falls back to
  ' MY_NAME for the title.
  Me.Text = ToolNls.GetNLString("Cmd1.CmdText", Status)
  If Status > 0 Then Me.Text = MY_NAME
  Me.BtnAbort.Text = ToolNls.GetNLString("Form1.ButtonAbort", Status)
  Me.BtnOK.Text = ToolNls.GetNLString("Form1.ButtonOK", Status)
  ' GrowOnly with AutoSize lets the buttons widen to fit longer translated text without shrinking
  ' below their designed size.
  Me.BtnAbort.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowOnly
  BtnAbort.AutoSize = True
  Me.BtnOK.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowOnly
  BtnOK.AutoSize = True

  Me.ToolTipTool.SetToolTip(ToolImage, ToolNls.GetNLString("Cmd1.CmdStatusText", Status))
  Me.ToolTipTool.ToolTipTitle = ToolNls.GetNLString("Cmd1.CmdToolTip", Status)

  Me.ToolTipTool.ShowAlways = True
  Me.ToolTip1.SetToolTip(Me.BtnOK, ToolNls.GetNLString("Form1.ButtonOKTip", Status))
  Me.ToolTip1.SetToolTip(Me.BtnAbort, ToolNls.GetNLString("Form1.ButtonAbortTip", Status))
  Me.ToolTip1.SetToolTip(Me.CheckBox1, ToolNls.GetNLString("Form1.CheckAutoApplyTip", Status))
  Me.ToolTip1.ShowAlways = True

  'Récupère la position sauvegardée pour le mettre au bon endroit lorsqu'on
  ' affiche le formulaire pour la première fois lors de cette exécution.
  With ToolOptions.PrivateConfig
   ' The default offsets are set before SetFormMode so they are in place when it positions the
   ' form from the saved ToolForm1Left and ToolForm1Top values.
   WindowsFormHelper.DefaultLeftOffset = FORM_DEF_X
   WindowsFormHelper.DefaultTopOffset = FORM_DEF_Y
   WindowsFormHelper.SetFormMode(Me, SEApplication, False, _
    MyCommands.CurrentCommand.CmdDefinition.DialogFloating, _
    .ToolForm1Left, .ToolForm1Top)
   ' If the saved value differs from the designer state, setting it raises CheckedChanged, which
   ' hides OK and resizes the form.
   Me.CheckBox1.Checked = .AutoApply
  End With
 End Sub

 Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
  With ToolOptions.PrivateConfig
   ' Saves the current position and auto-apply flag to the private config; VisibleChanged does the
   ' same, so hiding the form also records them.
   WindowsFormHelper.GetCurrentLocation(Me, SEApplication, _
    MyCommands.CurrentCommand.CmdDefinition.DialogFloating, _
    .ToolForm1Left, .ToolForm1Top)
   .AutoApply = Me.CheckBox1.Checked
  End With
 End Sub

 Private Sub Form1_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
  With ToolOptions.PrivateConfig
   WindowsFormHelper.GetCurrentLocation(Me, SEApplication, _
    MyCommands.CurrentCommand.CmdDefinition.DialogFloating, _
    .ToolForm1Left, .ToolForm1Top)
   .AutoApply = Me.CheckBox1.Checked
  End With
 End Sub

 Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
  Dim widthOrig As Integer
  widthOrig = Me.Width
  ' With auto-apply on, the OK button is hidden because picking a language already applies the
  ' choice.
  BtnOK.Visible = Not CheckBox1.Checked
  Me.Width = widthOrig + BtnOK.Width + 10
  ' The final width comes from the Abort button's right edge plus a 10 pixel margin.
  Me.Width = Me.BtnAbort.Left + Me.BtnAbort.Width + 10
 End Sub

 Private Sub CboLanguages_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CboLanguages.SelectedIndexChanged
  ' A selection applies at once only when auto-apply is checked; otherwise the user confirms with
  ' OK.
  If CheckBox1.Checked Then
   MyCommands.CurrentCommand.BehaviorHnd.SwitchState(Behaviors.BehaviorHandler.SwitchTransition.Next, 0)
  End If
 End Sub

#Region "ToolBar methods moving"
 ''' <summary>
 ''' Drag state shared by the three panel mouse handlers: MouseDown sets it, MouseMove uses it and
 ''' MouseUp clears it.
 ''' </summary>
 Private Dragging As Boolean
 Private MouseOffsetX As Integer
 Private MouseOffsetY As Integer

 Private Sub FlowLayoutPanel1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FlowLayoutPanel1.MouseDown
  Dragging = True
  Dim currX As Integer = Cursor.Position.X
  Dim currY As Integer = Cursor.Position.Y
  Dim formLeft As Integer
  Dim formTop As Integer

  If MyCommands.CurrentCommand.CmdDefinition.DialogFloating Then
   'La fenêtre bouge avec la souris.
   'On capte la position relative du point d'accrochage par rapport à la fenêtre.
   MouseOffsetX = currX - Me.Left
   ' The offset is the cursor position minus the form position. For example, cursor X 500 with
   ' Left 300 gives 200, so moving the cursor to 550 puts Left at 350.
   MouseOffsetY = currY - Me.Top
  Else
   'La fenêtre ne bouge pas. Elle reste dockée dans la fenêtre Framework
   'On récupère la position relative de la fenêtre
   WindowsFormHelper.GetCurrentLocation(Me, SEApplication, _
    MyCommands.CurrentCommand.CmdDefinition.DialogFloating, formLeft, formTop)
   'On capte la position relative du point d'accrochage par rapport à la fenêtre.
   MouseOffsetX = currX - Me.Left - WindowsFormHelper.LeftDelta
   ' In the docked case the offset also subtracts WindowsFormHelper's LeftDelta and TopDelta,
   ' which are read after the GetCurrentLocation call.
   MouseOffsetY = currY - Me.Top - WindowsFormHelper.TopDelta
  End If
 End Sub

 Private Sub FlowLayoutPanel1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FlowLayoutPanel1.MouseMove
  If Dragging Then
   Dim pntClientL As System.Drawing.Point
   pntClientL = New System.Drawing.Point(Cursor.Position.X - MouseOffsetX, _
                                         Cursor.Position.Y - MouseOffsetY)
   ' The form follows the cursor by keeping the offset captured on MouseDown constant.
   Me.Location = pntClientL
  End If

 End Sub

 Private Sub FlowLayoutPanel1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FlowLayoutPanel1.MouseUp
  ' Ends the drag so later moves over the panel no longer relocate the form.
  Dragging = False
 End Sub
#End Region
End Class
