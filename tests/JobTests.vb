Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports SolidEdgeDraft_VALRETIA
Imports Xunit

''' <summary>One test for each job of the tool, through the start class as the host joins it.</summary>
Public Class JobTests

    <Fact>
    Public Sub Load_KeepsHostAndLoadsLanguageOptionsAndCommands()
        Using host As New TestHost
            ' Connect.OnConnection takes the host application through MyAddin, so the global must
            ' be the very object the test host made.
            Assert.Same(host.App, SEApplication)
            Assert.Equal("en-US", ToolNls.Language)
            Assert.False(ToolOptions.PrivateConfig.AutoApply)
            Assert.Equal("Language Switch", MyCommands.CommandDefinitions(0).CommandText)
        End Using
    End Sub

    <Fact>
    Public Sub Register_GivesEachCommandOfTheEnvironmentItsTexts()
        Using host As New TestHost
            ' An environment that no EnvCommands entry lists adds nothing. Only the draft
            ' environment then registers the tool's single command.
            host.Start.OnConnectToEnvironment("{00000000-0000-0000-0000-000000000000}")
            Assert.Empty(host.AddIn.Commands)
            host.Start.OnConnectToEnvironment(TestHost.DRAFT_ENVIRONMENT)
            Dim cmd As SolidEdgeFramework_VALRETIA.RegisteredCommand = Assert.Single(host.AddIn.Commands)
            Assert.Equal({"0", "Language Switch", "Switch language", "VALRETIA Tools", "Language", "0"},
                         {cmd.CommandID.ToString, cmd.CommandText, cmd.ToolTip, cmd.Group, cmd.Icon, cmd.Style.ToString})
            Assert.StartsWith("Shows the layers of the selected language", cmd.StatusText)
        End Using
    End Sub

    <Fact>
    Public Sub Enable_OnlyCommandZero()
        Using host As New TestHost
            ' OnCommandUpdateUI passes the host to ToolCommands.GetActivation, and any command ID
            ' other than 0 comes back grayed out.
            Assert.Equal(1, host.Start.OnCommandUpdateUI(0))
            Assert.Equal(0, host.Start.OnCommandUpdateUI(1))
        End Using
    End Sub

    <Fact>
    Public Sub Open_DocksTheDialogWithTheSheetsLanguages()
        Using host As New TestHost
            Dim dialog As LngSelect = host.OpenDialog()
            Assert.True(dialog.Visible)
            Dim inHost As Rectangle = WindowsFormHelper.GetWindowRectangle(dialog.Handle.ToInt32)
            Dim hostRect As Rectangle = WindowsFormHelper.GetWindowRectangle(host.App.hWnd)
            ' The dialog's place is checked relative to the host window's rectangle, so the
            ' expected offset holds wherever the host window is.
            Assert.Equal(New Point(10, 120), New Point(inHost.X - hostRect.X, inHost.Y - hostRect.Y))
            Assert.Equal({"Apply", "Close"}, {dialog.BtnOK.Text, dialog.BtnAbort.Text})
            Assert.Equal("Show the selected language", dialog.ToolTip1.GetToolTip(dialog.BtnOK))
            Assert.Equal({"EN", "DE", "FR"}, dialog.CboLanguages.Items.Cast(Of String))
            Assert.Equal("EN", dialog.CboLanguages.SelectedItem)
        End Using
    End Sub

    <Fact>
    Public Sub Apply_ShowsThePickedLanguageOnEverySheetAndKeepsTheDialog()
        Using host As New TestHost
            Dim dialog As LngSelect = host.OpenDialog()
            dialog.CboLanguages.SelectedItem = "DE"
            dialog.BtnOK.PerformClick()
            ' After a second apply only the newly picked language is listed, so applying replaces
            ' the shown set rather than adding to it.
            Assert.Equal("Default,DE", host.ShownLayers)
            Assert.True(dialog.Visible)
            ' Apply leaves the command running with the same dialog active, unlike Close.
            Assert.Same(dialog, MyCommands.CurrentCommand.ActiveDialog)
            dialog.CboLanguages.SelectedItem = "FR"
            dialog.BtnOK.PerformClick()
            Assert.Equal("Default,FR_Notes", host.ShownLayers)
        End Using
    End Sub

    <Fact>
    Public Sub AutoApply_HidesOkAndAppliesEachSelection()
        Using host As New TestHost
            Dim dialog As LngSelect = host.OpenDialog()
            ' Checking the box hides OK, and from then on a change of selection applies at once
            ' without a click.
            dialog.CheckBox1.Checked = True
            Assert.False(dialog.BtnOK.Visible)
            dialog.CboLanguages.SelectedItem = "FR"
            Assert.Equal("Default,FR_Notes", host.ShownLayers)
        End Using
    End Sub

    <Fact>
    Public Sub Cancel_EndsTheCommandAndTheOptionsComeBackOnTheNextLoad()
        Dim folder As String
        Using host As New TestHost
            folder = host.UserFolder
            Dim dialog As LngSelect = host.OpenDialog()
            dialog.Location = New Point(50, 200)
            dialog.CheckBox1.Checked = True
            dialog.BtnAbort.PerformClick()
            Assert.False(dialog.Visible)
            Assert.Null(MyCommands.CurrentCommand)
            ' OnDisconnection calls ToolOptions.SaveMyUserChanges. Without it the second TestHost
            ' on the same folder would read no saved location or check state and would fall back
            ' to the defaults.
            host.Start.OnDisconnection()
        End Using
        Using host As New TestHost(folder)
            Dim dialog As LngSelect = host.OpenDialog()
            Assert.Equal(New Point(50, 200), dialog.Location)
            Assert.True(dialog.CheckBox1.Checked)
        End Using
    End Sub

    <Fact>
    Public Sub NotADraft_EndsWithNoDialog()
        Using host As New TestHost
            ' A plain Object is not a DraftDocument, so the stub reports igUnknownDocument, and
            ' the command ends without leaving a running command or an open dialog.
            host.App.ActiveDocument = New Object
            host.Start.OnCommand(0)
            Assert.Null(MyCommands.CurrentCommand)
            Assert.Empty(Application.OpenForms.OfType(Of LngSelect))
        End Using
    End Sub

    <Fact>
    Public Sub Restart_EndsTheRunningCommandAndItsDialog()
        Using host As New TestHost
            Dim first As LngSelect = host.OpenDialog()
            ' The first handler is kept here because opening the dialog again makes CurrentCommand
            ' point to the new command.
            Dim firstCommand As CommandHandler = MyCommands.CurrentCommand
            Dim second As LngSelect = host.OpenDialog()
            Assert.True(first.IsDisposed)
            Assert.False(firstCommand.IsStarted)
            Assert.True(second.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub HostEvents_ReachTheBehaviour()
        Using host As New TestHost
            host.OpenDialog()
            host.App.StatusBar = "other prompt"
            ' Deactivation leaves the status bar as another command set it, and reactivation
            ' clears it to an empty text.
            host.App.ActiveCommand.RaiseDeactivate()
            Assert.Equal("other prompt", host.App.StatusBar)
            host.App.ActiveCommand.RaiseActivate()
            Assert.Equal("", host.App.StatusBar)
            ' A click must make MouseClickFunction return Continue. Any other result makes
            ' CommandHandler call TerminateCommand, which would leave CurrentCommand empty.
            host.App.ActiveCommand.RaiseMouseClick(1, 10, 20)
            Assert.NotNull(MyCommands.CurrentCommand)
            MyCommands.TerminateCommand()
            ' TerminateCommand calls Command.Done, and the stub clears ActiveCommand only while
            ' that command is still the active one.
            Assert.Null(host.App.ActiveCommand)
        End Using
    End Sub

    <Fact>
    Public Sub Drag_MovesTheDialogWithTheMouse()
        Using host As New TestHost
            Dim dialog As LngSelect = host.OpenDialog()
            Dim start As Point = dialog.Location
            Dim args As New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)
            Cursor.Position = New Point(300, 300)
            TestHost.Raise(dialog.FlowLayoutPanel1, "OnMouseDown", args)
            Cursor.Position = New Point(340, 330)
            TestHost.Raise(dialog.FlowLayoutPanel1, "OnMouseMove", args)
            TestHost.Raise(dialog.FlowLayoutPanel1, "OnMouseUp", args)
            Cursor.Position = New Point(400, 400)
            TestHost.Raise(dialog.FlowLayoutPanel1, "OnMouseMove", args)
            ' Only the move made with the button down counts: the cursor went from (300,300) to
            ' (340,330), so the dialog shifts by (40,30). The move to (400,400) after mouse-up
            ' leaves it there.
            Assert.Equal(New Point(start.X + 40, start.Y + 30), dialog.Location)
        End Using
    End Sub

    <Fact>
    Public Sub ToolInfo_GivesTheToolAndFallsBackToEnglish()
        Dim info As New VALRETIAToolInfo
        Assert.Equal("en-US", info.GetLanguage())
        Assert.Equal({"Language Switch", "LngSw", "0", MY_TOOL_UID, "0"},
                     {info.GetToolName(), info.GetToolShortName(), info.GetToolIndex.ToString, info.GetToolKey(), info.GetToolSEVersion.ToString})
        Assert.StartsWith("Shows the layers of one language", info.GetToolDescription())
        ' The stub NLS finds no file for that culture, so it sets LastError and keeps the loaded
        ' language. The tool shows that error as one message and stays on en-US.
        Dim texts As List(Of String) = MessageBoxes.Closed(Sub() info.SetLanguage("xx-XX"))
        Assert.StartsWith("Language file error: File not found:", Assert.Single(texts))
        Assert.Equal("en-US", info.GetLanguage())
    End Sub

    <Fact>
    Public Sub GlobalPreferences_ReadFromTheFolderAndUpgradeMessage()
        Using host As New TestHost
            Dim upgradeFolder As String = ToolOptions.GlobalPrefsUserPath
            ' Saving with version 0 writes a global file that a new MyProgramOptions on that
            ' folder then reads with no error.
            ToolOptions.SaveToUserUpgradePath(New ToolGlobalOptions, 0)
            Dim options As New MyProgramOptions(upgradeFolder)
            Assert.True(options.HasGlobalPrefs)
            Assert.Equal("", options.GlobalPrefsError)

            options.SaveToUserUpgradePath(New ToolGlobalOptions With {.FilePrefsVersion = 1}, 1)
            Assert.True(File.Exists(Path.Combine(upgradeFolder, "LngSw.xml.Bak1")))
            ' A global file saved with another version leaves the new options without global
            ' preferences and gives one message that names the file's path.
            Dim texts As List(Of String) = MessageBoxes.Closed(Sub() options = New MyProgramOptions(upgradeFolder))
            Assert.StartsWith("The global preferences have another version", Assert.Single(texts))
            Assert.Contains(Path.Combine(upgradeFolder, "LngSw.xml"), texts(0))
            Assert.False(options.HasGlobalPrefs)

            File.Delete(Path.Combine(upgradeFolder, "LngSw.xml"))
            ' A folder now stands where the file was, so writing the file fails, and the save
            ' reports that in a single message.
            Directory.CreateDirectory(Path.Combine(upgradeFolder, "LngSw.xml"))
            Assert.Single(MessageBoxes.Closed(Sub() options.SaveToUserUpgradePath(New ToolGlobalOptions, 2)))
        End Using
    End Sub

    <Fact>
    Public Sub Version_ReadsMainVersionAndMaintenancePack()
        Dim app As New SolidEdgeFramework_VALRETIA.Application With {.Version = "224.0.5.12"}
        Dim addin As New MyAddin(New SolidEdgeFramework_VALRETIA.AddIn(app))
        Assert.Equal(224, addin.SolidEdgeMainVersion)
        Assert.Equal(5, addin.SolidEdgeMaintenancePack)
    End Sub

    <Fact>
    Public Sub LanguageErrors_ShowTheMissingKeyAndGoOn()
        Using host As New TestHost
            Dim folder As String = TestHost.NewFolder()
            File.WriteAllLines(Path.Combine(folder, "LngSw.en-US.txt"),
                File.ReadAllLines(Path.Combine(ToolNls.LangFilePath, "LngSw.en-US.txt")).Where(Function(l) Not l.StartsWith("Cmd1.CmdIcon")))
            ' The stub loads texts only when Language is set, so after the path changes the
            ' language must be set again to read the trimmed file.
            ToolNls.LangFilePath = folder
            ToolNls.Language = "en-US"
            Dim commands As ToolCommands = Nothing
            ' The missing key gives GetNLString error code 1. ToolCommands reports that key in one
            ' message and still fills the command's other texts, such as the tooltip.
            Dim texts As List(Of String) = MessageBoxes.Closed(Sub() commands = New ToolCommands)
            Assert.Equal({"Key: Cmd1.CmdIcon not found"}, texts)
            Assert.Equal("Switch language", commands.CommandDefinitions(0).CommandToolTip)
        End Using
    End Sub

End Class
