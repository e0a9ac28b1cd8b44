Imports System.IO
Imports System.Windows.Forms
Imports SolidEdgeDraft_VALRETIA
Imports Xunit

''' <summary>
''' Plays the CAD host as the example does: a shown host window, a draft document whose sheet, its
''' background and a drawing view's sheet hold the layers Default and the given ones (EN and EN_...
''' visible), and the add-in connected through its start class. Each host gets a new user folder
''' unless it is given one.
''' </summary>
Friend Class TestHost
    Implements IDisposable

    Friend Const DRAFT_ENVIRONMENT As String = "{08244193-B78D-11D2-9216-00C04F79BE98}"

    Friend ReadOnly Window As New Form With {.Width = 800, .Height = 600}
    Friend ReadOnly App As SolidEdgeFramework_VALRETIA.Application
    Friend ReadOnly AddIn As SolidEdgeFramework_VALRETIA.AddIn
    Friend ReadOnly Start As New Connect
    Friend ReadOnly Draft As New DraftDocument
    Friend ReadOnly UserFolder As String

    Friend Sub New(Optional ByVal UserFolder As String = Nothing, Optional ByVal LayerNames As String() = Nothing)
        Me.UserFolder = If(UserFolder, NewFolder())
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Me.UserFolder)
        Window.Show()
        App = New SolidEdgeFramework_VALRETIA.Application With {.hWnd = Window.Handle.ToInt32, .ActiveDocument = Draft}
        Draft.ActiveSheet.Background = New Sheet
        Draft.ActiveSheet.DrawingViews.Add(New DrawingView)
        For Each s As Sheet In Sheets
            For Each name As String In {"Default"}.Concat(If(LayerNames, {"EN", "DE", "FR_Notes"}))
                s.Layers.Add(name).Show = name = "Default" Or name.StartsWith("EN")
            Next
        Next
        AddIn = New SolidEdgeFramework_VALRETIA.AddIn(App)
        Start.OnConnection(AddIn)
    End Sub

    Friend Shared Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath, Path.GetRandomFileName)
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Friend ReadOnly Property Sheets As Sheet()
        Get
            Return {Draft.ActiveSheet, Draft.ActiveSheet.Background, Draft.ActiveSheet.DrawingViews(0).Sheet}
        End Get
    End Property

    ''' <summary>The layers shown on every sheet, or Nothing when the sheets differ.</summary>
    Friend Function ShownLayers() As String
        Dim shown = Sheets.Select(Function(s) String.Join(",", s.Layers.Cast(Of SolidEdgeFramework_VALRETIA.Layer) _
            .Where(Function(l) l.Show).Select(Function(l) l.Name))).Distinct.ToList
        Return If(shown.Count = 1, shown(0), Nothing)
    End Function

    ''' <summary>Raises a control's event as Windows Forms does, through its protected On... method.</summary>
    Friend Shared Sub Raise(ByVal target As Control, ByVal method As String, ByVal args As EventArgs)
        GetType(Control).GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(target, {args})
    End Sub

    ''' <summary>Runs command 0 as the host does and gives its dialog.</summary>
    Friend Function OpenDialog() As LngSelect
        Start.OnCommand(0)
        Application.DoEvents()
        Return CType(MyCommands.CurrentCommand.ActiveDialog, LngSelect)
    End Function

    Friend Sub Dispose() Implements IDisposable.Dispose
        MyCommands.TerminateCommand()
        Window.Dispose()
    End Sub
End Class

Friend Module MessageBoxes
    ''' <summary>Runs the action, closing each message box it shows; gives their texts.</summary>
    Friend Function Closed(ByVal action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType.Name = "MessageBoxForm").ToArray
                        texts.Add(CStr(box.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or _
                            Reflection.BindingFlags.Instance).GetValue(box)))
                        box.Close()
                    Next
                End Sub
            timer.Start()
            action()
        End Using
        Return texts
    End Function
End Module
