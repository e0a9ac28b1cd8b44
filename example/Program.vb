' The example plays the two programs that load LngSw and can't be had here: the tools manager,
' which reads the tool's info, and the CAD host, which shows its window with a draft document,
' connects the add-in, enters the draft environment and runs command 0.
Imports System.Windows.Forms
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports VALRETIA.SETool.LngSw

Module Program
    ''' <summary>
    ''' Connect.OnConnectToEnvironment lower-cases the ID it is given before matching it against the
    ''' tool's environments, so this upper-case form still finds the draft commands.
    ''' </summary>
    Private Const DRAFT_ENVIRONMENT As String = "{08244193-B78D-11D2-9216-00C04F79BE98}"

    Sub Main()
        Dim info As New VALRETIAToolInfo
        Console.WriteLine("Tool language: " & info.GetLanguage())
        Console.WriteLine("Tool name: " & info.GetToolName())
        Console.WriteLine("Tool description: " & info.GetToolDescription())

        Dim hostWindow As New Form With {.Text = "CAD host", .Width = 800, .Height = 600}
        hostWindow.Show()
        ' The handle of the shown form goes in as a 32-bit integer, because the Application stub
        ' keeps hWnd as an Integer.
        Dim host As New SolidEdgeFramework_VALRETIA.Application With {.hWnd = hostWindow.Handle.ToInt32, .Version = "1.0.0"}
        Dim doc As New DraftDocument
        host.ActiveDocument = doc
        Dim sheet As Sheet = doc.ActiveSheet
        ' The sheet, its background and the first drawing view's own sheet each have a separate
        ' layer list, so the dictionary gathers three sheets to set up and report.
        sheet.Background = New Sheet
        sheet.DrawingViews.Add(New DrawingView)
        Dim sheets As New Dictionary(Of String, Sheet) From {
            {"Sheet", sheet}, {"Background", sheet.Background}, {"Drawing view", sheet.DrawingViews(0).Sheet}}
        For Each s As Sheet In sheets.Values
            For Each name As String In {"Default", "EN", "DE", "FR", "EN_Notes"}
                ' Each sheet gets the same five layers, with DE and FR starting hidden and the
                ' other three shown.
                s.Layers.Add(name).Show = Not (name = "DE" Or name = "FR")
            Next
        Next

        Dim addIn As New AddIn(host)
        Dim start As New Connect
        start.OnConnection(addIn)
        start.OnConnectToEnvironment(DRAFT_ENVIRONMENT)
        For Each cmd As RegisteredCommand In addIn.Commands
            Console.WriteLine("Command {0}: {1} ({2}), enabled: {3}", cmd.CommandID, cmd.CommandText, cmd.Group,
                              start.OnCommandUpdateUI(cmd.CommandID))
        Next
        start.OnCommand(0)

        ' On closing, the printed layer states show what the command left on each sheet.
        ' OnDisconnection then ends any running command and saves the user's options.
        AddHandler hostWindow.FormClosing,
            Sub()
                For Each s As KeyValuePair(Of String, Sheet) In sheets
                    For Each layer As Layer In s.Value.Layers
                        Console.WriteLine("{0}: {1} {2}", s.Key, layer.Name, If(layer.Show, "shown", "hidden"))
                    Next
                Next
                start.OnDisconnection()
            End Sub
        ' Run keeps the message loop going until the host window closes, which keeps the add-in's
        ' forms working.
        System.Windows.Forms.Application.Run(hostWindow)
    End Sub
End Module
