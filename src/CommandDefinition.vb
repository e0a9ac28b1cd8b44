''' <summary>
''' One command of the tool, as ToolCommands fills it: the texts registered with the host, the
''' behaviour that runs it and the dialogs it opens.
''' </summary>
Friend Class CommandDefinition
    Private _Index As Integer

    Friend Sub New(ByVal Index As Integer)
        _Index = Index
    End Sub

    Friend Property CommandText As String
    Friend Property CommandToolTip As String
    Friend Property CommandGroup As String
    Friend Property CommandIcon As String
    Friend Property CommandStyle As Integer
    Friend Property CommandStatusText As String
    Friend Property RunAndTerminate As Boolean
    Friend Property Behavior As Behaviors.StandardCommandBehavior
    Friend Property DoDialog As Boolean
    Friend Property DialogTypes As New List(Of Type)
    Friend Property DialogFloating As Boolean
End Class

''' <summary>
''' The commands of one host environment, named by its lower-case category ID.
''' </summary>
Friend Class EnvCommands
    Friend Property Catid As String
    Friend Property CommandIDs As System.Collections.ObjectModel.Collection(Of Integer)
End Class
