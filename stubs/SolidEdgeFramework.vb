' Stand-in for the CAD host's framework types (the host can't be had here). It keeps what the
' add-in gives it, so a caller can read it back, and lets a caller raise the host's events.
Namespace SolidEdgeFramework_VALRETIA

    Public Enum DocumentTypeConstants
        igUnknownDocument = 0
        igDraftDocument = 2
    End Enum

    Public Class Application
        ''' <summary>Handle of the host's main window, shown by the caller.</summary>
        Public Property hWnd As Integer
        ''' <summary>0 normal, 1 minimized, 2 maximized.</summary>
        Public Property WindowState As Integer
        Public Property Version As String = ""
        Public Property StatusBar As String = ""
        Public Property ActiveDocument As Object
        ''' <summary>The command that now gets the host's events.</summary>
        Public Property ActiveCommand As Command

        ''' <summary>
        ''' Any document that is not a DraftDocument reads as igUnknownDocument in this stub, while
        ''' the host also reports part, assembly and other document types.
        ''' </summary>
        Public ReadOnly Property ActiveDocumentType As DocumentTypeConstants
            Get
                If TypeOf ActiveDocument Is SolidEdgeDraft_VALRETIA.DraftDocument Then
                    Return DocumentTypeConstants.igDraftDocument
                End If
                Return DocumentTypeConstants.igUnknownDocument
            End Get
        End Property

        Public Function CreateCommand() As Command
            Return New Command(Me)
        End Function
    End Class

    ''' <summary>A command of the add-in, running in the host.</summary>
    Public Class Command
        Private ReadOnly _Application As Application

        Public Event Activate()
        Public Event Deactivate()
        Public Event MouseClick(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, _
                                ByVal dZ As Double, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object)

        Friend Sub New(ByVal app As Application)
            _Application = app
        End Sub

        Public Sub Start()
            _Application.ActiveCommand = Me
        End Sub

        Public Sub Done()
            If _Application.ActiveCommand Is Me Then _Application.ActiveCommand = Nothing
        End Sub

        Public Sub RaiseActivate()
            RaiseEvent Activate()
        End Sub

        Public Sub RaiseDeactivate()
            RaiseEvent Deactivate()
        End Sub

        Public Sub RaiseMouseClick(ByVal sButton As Short, ByVal dX As Double, ByVal dY As Double)
            RaiseEvent MouseClick(sButton, 0, dX, dY, 0, 0, Nothing)
        End Sub
    End Class

    Public Interface ISEAddIn
    End Interface

    Public Interface ISEAddInEx
        Sub AddCommand(ByVal EnvironmentCatID As String, ByVal CommandID As Integer, ByVal CommandText As String, _
                       ByVal ToolTip As String, ByVal Group As String, ByVal Icon As String, ByVal Style As Integer, _
                       ByVal StatusText As String)
    End Interface

    Public Interface ISEAddInEx2
    End Interface

    Public Interface ISolidEdgeBar
    End Interface

    Public Interface ISolidEdgeBarEx
    End Interface

    Public Interface ISolidEdgeBarEx2
    End Interface

    ''' <summary>A command as the add-in registered it.</summary>
    Public Class RegisteredCommand
        Public EnvironmentCatID, CommandText, ToolTip, Group, Icon, StatusText As String
        Public CommandID, Style As Integer
    End Class

    ''' <summary>The host's object for one loaded add-in.</summary>
    Public Class AddIn
        Implements ISEAddIn, ISEAddInEx, ISEAddInEx2, ISolidEdgeBar, ISolidEdgeBarEx, ISolidEdgeBarEx2

        Public ReadOnly Property Application As Object
        Public ReadOnly Property Commands As New List(Of RegisteredCommand)

        Public Sub New(ByVal app As Application)
            Application = app
        End Sub

        Public Sub AddCommand(ByVal EnvironmentCatID As String, ByVal CommandID As Integer, ByVal CommandText As String, _
                              ByVal ToolTip As String, ByVal Group As String, ByVal Icon As String, ByVal Style As Integer, _
                              ByVal StatusText As String) Implements ISEAddInEx.AddCommand
            Commands.Add(New RegisteredCommand With {.EnvironmentCatID = EnvironmentCatID, .CommandID = CommandID, _
                .CommandText = CommandText, .ToolTip = ToolTip, .Group = Group, .Icon = Icon, .Style = Style, _
                .StatusText = StatusText})
        End Sub
    End Class

    ''' <summary>The layers of one sheet, 1-based; the first one added is active until another is.</summary>
    Public Class Layers
        Implements IEnumerable

        Private ReadOnly _Items As New List(Of Layer)

        Public Property ActiveLayer As Layer

        Public ReadOnly Property Count As Integer
            Get
                Return _Items.Count
            End Get
        End Property

        Public Function Item(ByVal Index As Integer) As Layer
            Return _Items(Index - 1)
        End Function

        Public Function Add(ByVal Name As String) As Layer
            Dim newLayer As New Layer(Me, Name)
            _Items.Add(newLayer)
            If ActiveLayer Is Nothing Then ActiveLayer = newLayer
            Return newLayer
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _Items.GetEnumerator()
        End Function
    End Class

    Public Class Layer
        Private ReadOnly _Parent As Layers

        Public ReadOnly Property Name As String
        Public Property Show As Boolean = True

        Friend Sub New(ByVal parent As Layers, ByVal layerName As String)
            _Parent = parent
            Name = layerName
        End Sub

        Public Sub Activate()
            _Parent.ActiveLayer = Me
        End Sub

        ''' <summary>
        ''' ShowInContext and HideInContext ignore Context here, so one Show flag stands for every
        ''' sheet and view, while the host shows or hides the layer only in the context it is given.
        ''' </summary>
        Public Sub ShowInContext(ByVal Context As Object)
            Show = True
        End Sub

        Public Sub HideInContext(ByVal Context As Object)
            Show = False
        End Sub
    End Class

End Namespace
