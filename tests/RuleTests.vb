Imports System.IO
Imports System.Windows.Forms
Imports SolidEdgeDraft_VALRETIA
Imports Xunit

''' <summary>The rules, branches and error paths that the jobs rest on.</summary>
Public Class RuleTests

    ''' <summary>
    ''' Builds a sheet whose layers carry the given names in order, each hidden, so a test decides
    ''' which layer is shown.
    ''' </summary>
    Private Shared Function SheetWith(ParamArray names As String()) As Sheet
        Dim result As New Sheet
        For Each name As String In names
            result.Layers.Add(name).Show = False
        Next
        Return result
    End Function

    ''' <summary>
    ''' Two letters in any case give their upper-case language, and a two-letter name followed by an
    ''' underscore and more also counts. Digits, a third letter, a hyphen, or an underscore with
    ''' nothing after it give "".
    ''' </summary>
    <Theory>
    <InlineData("EN", "EN")>
    <InlineData("de", "DE")>
    <InlineData("EN_Notes", "EN")>
    <InlineData("E1", "")>
    <InlineData("ENG", "")>
    <InlineData("EN-x", "")>
    <InlineData("E_", "")>
    Public Sub LayerName_GivesItsLanguage(ByVal name As String, ByVal language As String)
        Dim layer As New MyDraftLayer(SheetWith(name).Layers.Item(1), 1)
        Assert.Equal(language, layer.Language)
        ' A layer is a language layer exactly when its language is not empty.
        Assert.Equal(language <> "", layer.IsLanguageLayer)
    End Sub

    <Fact>
    Public Sub LayerName_WithUnderscoreIsNoLanguageForThePlainRule()
        ' The plain DraftLayer rule rejects "EN_Notes", which MyDraftLayer accepts.
        Assert.False(New DraftLayer(SheetWith("EN_Notes").Layers.Item(1), 1).IsLanguageLayer)
    End Sub

    <Fact>
    Public Sub Layers_ListLanguagesInSheetOrderAndTheVisibleOne()
        ' "fr_x" repeats FR and is not listed, so the expected lists show only the first layer of
        ' each language. "Default" is not a language layer.
        Dim sheet As Sheet = SheetWith("Default", "FR", "en", "fr_x", "DE")
        Dim layers As New SE_Layers(Of MyDraftLayer)(sheet)
        Assert.Equal({"FR", "EN", "DE"}, layers.LanguageNames)
        Assert.Equal({"FR", "en", "DE"}, layers.LanguageLayers.Select(Function(l) l.Name))
        ' With no language layer shown, the index is -1.
        Assert.Equal(-1, layers.ActiveLanguageNameIndex)
        ' Layer 5 is "DE", at index 2 of the language names. ReadLayers must run again before the
        ' index sees the change.
        sheet.Layers.Item(5).Show = True
        layers.ReadLayers(sheet)
        Assert.Equal(2, layers.ActiveLanguageNameIndex)
    End Sub

    <Fact>
    Public Sub ShowLanguage_GoesOnWithoutBackgroundAndSkipsMissingLayers()
        ' The sheet's Background is never set, and the view's sheet lacks an "EN" layer. Switching
        ' must still go ahead.
        Dim sheet As Sheet = SheetWith("EN", "DE")
        sheet.Layers.Item(1).Show = True
        Dim view As New DrawingView
        view.Sheet.Layers.Add("DE").Show = False
        sheet.DrawingViews.Add(view)
        Call New SE_Layers(Of MyDraftLayer)(sheet).ShowLanguage(sheet, "DE")
        ' EN is hidden, and DE is shown on both the sheet and the view's sheet.
        Assert.Equal({False, True, True}, {sheet.Layers.Item(1).Show, sheet.Layers.Item(2).Show, view.Sheet.Layers.Item(1).Show})
    End Sub

    ''' <summary>
    ''' A start folder named Tools, in any case, is replaced by its sibling Languages. Any other
    ''' folder gets Languages appended after a backslash.
    ''' </summary>
    <Theory>
    <InlineData("/opt/cad/Tools", "/opt/cad\Languages")>
    <InlineData("/opt/cad/tOOLS", "/opt/cad\Languages")>
    <InlineData("/opt/cad/Bin", "/opt/cad/Bin\Languages")>
    Public Sub LanguageSource_IsBesideTheToolsFolder(ByVal start As String, ByVal expected As String)
        Assert.Equal(expected, GetLanguageSource(start))
    End Sub

    ''' <summary>
    ''' The first part gives the main version and the third the maintenance pack. An unreadable part
    ''' gives -1, and a missing third part gives 0.
    ''' </summary>
    <Theory>
    <InlineData("x.2.3", -1, 3)>
    <InlineData("10.2", 10, 0)>
    <InlineData("10.2.x", 10, -1)>
    Public Sub Version_OddPartsGiveMinusOneOrZero(ByVal version As String, ByVal main As Integer, ByVal pack As Integer)
        Dim addin As New SolidEdgeAddin(New SolidEdgeFramework_VALRETIA.Application With {.Version = version})
        Assert.Equal({main, pack}, {addin.SolidEdgeMainVersion, addin.SolidEdgeMaintenancePack})
    End Sub

    <Fact>
    Public Sub Version_WithoutApplicationThrows()
        Dim addin As New SolidEdgeAddin(CType(Nothing, SolidEdgeFramework_VALRETIA.AddIn))
        Assert.Throws(Of InvalidOperationException)(Function() addin.SolidEdgeMainVersion)
    End Sub

    <Fact>
    Public Sub UnknownCommand_ShowsAMessageAndStartsNothing()
        Using host As New TestHost
            ' Closed shuts each message box as it appears and returns its text, so the test does
            ' not block.
            Assert.Equal({"command not implemented 3"}, MessageBoxes.Closed(Sub() host.Start.OnCommand(3)))
            Assert.Null(MyCommands.CurrentCommand)
        End Using
    End Sub

    <Fact>
    Public Sub Escape_HidesTheDialogAndEndsTheCommand()
        Using host As New TestHost
            Dim dialog As LngSelect = host.OpenDialog()
            ' Character 27 is the Escape key, raised through the form's protected OnKeyPress.
            TestHost.Raise(dialog, "OnKeyPress", New KeyPressEventArgs(ChrW(27)))
            Assert.False(dialog.Visible)
            Assert.Null(MyCommands.CurrentCommand)
        End Using
    End Sub

    <Fact>
    Public Sub GlobalPreferences_MissingOrUnreadableFile()
        Using host As New TestHost
            Dim folder As String = TestHost.NewFolder()
            Dim options As New MyProgramOptions(folder)
            Assert.False(options.HasGlobalPrefs)
            ' A folder without LngSw.xml reports the missing file.
            Assert.StartsWith("File not found: ", options.GlobalPrefsError)
            ' Truncated XML counts as present, but it yields a read error of another kind.
            File.WriteAllText(Path.Combine(folder, "LngSw.xml"), "<LngSw><ToolProperties0>")
            options = New MyProgramOptions(folder)
            Assert.True(options.HasGlobalPrefs)
            Assert.NotEqual("", options.GlobalPrefsError)
            Assert.DoesNotContain("File not found", options.GlobalPrefsError)
        End Using
    End Sub

End Class
