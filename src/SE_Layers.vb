' Reads a draft sheet's layers into wrapper objects and controls which "language" layers are
' visible. Whether a layer counts as a language layer depends on its name, using the rules of
' DraftLayer or of the subclass chosen through the generic parameter. ReadLayers builds the
' wrapper list and maps each language to the 1-based index of its first layer. ShowLanguage shows
' one language's layers and hides the others on the sheet, its background and each drawing view's
' sheet. PushLayers saves the active layer and language-layer visibility, and a later PopLayers
' restores them.
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports Microsoft.Win32


Friend Class SE_Layers(Of T As DraftLayer)

    ''' <summary>
    ''' One wrapper per sheet layer, in the sheet's own order, so list position i matches sheet
    ''' layer i + 1.
    ''' </summary>
    Private _DraftLayers As List(Of T)

    Private _ActiveLayerName As String
    ''' <summary>
    ''' Snapshot made by PushLayers; Nothing until PushLayers first runs.
    ''' </summary>
    Private _BackupLayers As List(Of T)
    Private _BackupActiveLayer As String
    ''' <summary>
    ''' Maps each language code to the 1-based sheet index of the first layer with that language;
    ''' later layers with the same language are not added.
    ''' </summary>
    Private _UniqueLanguages As Dictionary(Of String, Integer)

    Public Sub New(ByVal DraftSheet As SolidEdgeDraft_VALRETIA.Sheet)
        ReadLayers(DraftSheet)
    End Sub

    Friend ReadOnly Property ActiveLayer() As String
        Get
            Return _ActiveLayerName
        End Get
    End Property

    Friend ReadOnly Property DraftLayers() As List(Of T)
        Get
            Return _DraftLayers
        End Get
    End Property

    Friend ReadOnly Property LanguageLayers() As List(Of T)
        Get
            Dim returnList As New List(Of T)
            For Each i As Integer In _UniqueLanguages.Values
                ' Values are 1-based sheet indices, hence the minus one into the 0-based list; for
                ' example, index 3 gives list item 2.
                returnList.Add(_DraftLayers.Item(i - 1))
            Next
            Return returnList
        End Get
    End Property

    Friend ReadOnly Property ActiveLanguageNameIndex() As Integer
        Get
            ' Takes the first visible language layer in sheet order and returns the position of
            ' its language in LanguageNames; returns -1 when no language layer is visible.
            For Each daLayer As DraftLayer In _DraftLayers
                If daLayer.IsLanguageLayer And daLayer.Visible Then
                    Return (_UniqueLanguages.Keys.ToList.IndexOf(daLayer.Language))
                End If
            Next
            Return (-1)
        End Get
    End Property

    Friend ReadOnly Property LanguageNames() As List(Of String)
        Get
            Return _UniqueLanguages.Keys.ToList
        End Get
    End Property

    Friend Sub ReadLayers(ByVal DraftSheet As SolidEdgeDraft_VALRETIA.Sheet)
        Dim DraftLayerObject As DraftLayer

        Dim myLayers As SolidEdgeFramework_VALRETIA.Layers = DraftSheet.Layers

        _DraftLayers = New List(Of T)
        _UniqueLanguages = New Dictionary(Of String, Integer)
        _ActiveLayerName = myLayers.ActiveLayer.Name

        For i As Integer = 1 To myLayers.Count
            ' T is created through reflection with a (Layer, Integer) constructor, so any T must
            ' provide one; DraftLayer and MyDraftLayer both do. The sheet's Layers collection is
            ' 1-based.
            DraftLayerObject = Activator.CreateInstance(GetType(T), New Object() {myLayers.Item(i), i})
            _DraftLayers.Add(DraftLayerObject)
            If DraftLayerObject.IsLanguageLayer Then
                If Not _UniqueLanguages.ContainsKey(DraftLayerObject.Language) Then
                    _UniqueLanguages.Add(DraftLayerObject.Language, i)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Copies the item references into a new list. DraftLayer state is read-only and set at
    ''' construction, so the snapshot keeps each layer's Visible value as it was read.
    ''' </summary>
    Friend Sub PushLayers()
        _BackupActiveLayer = _ActiveLayerName
        _BackupLayers = New List(Of T)
        For Each Item As T In _DraftLayers
            _BackupLayers.Add(Item)
        Next
    End Sub

    ''' <summary>
    ''' Requires an earlier PushLayers. Visibility is restored by position, so the sheet must still
    ''' list its layers in the order they were read, and Show is reset only on language layers. The
    ''' backup is cleared afterwards, so a second call reactivates the same layer but restores no
    ''' visibility.
    ''' </summary>
    Public Sub PopLayers(ByVal DraftSheet As SolidEdgeDraft_VALRETIA.Sheet)
        ActivateLayer(DraftSheet, _BackupActiveLayer)

        For i As Integer = 0 To _BackupLayers.Count - 1
            Dim myDraftLayer As DraftLayer

            myDraftLayer = _BackupLayers(i)
            If myDraftLayer.IsLanguageLayer Then
                DraftSheet.Layers.Item(i + 1).Show = _BackupLayers(i).Visible
            End If
            _DraftLayers(i) = _BackupLayers(i)
        Next
        _BackupLayers.Clear()
    End Sub

    Friend Function ActivateLayer(ByVal DraftSheet As SolidEdgeDraft_VALRETIA.Sheet, ByVal LayerName As String) As Boolean
        ' Returns True at once when the name equals the last name read or activated here.
        If _ActiveLayerName = LayerName Then Return True

        ' Looks the layer up by name; when nothing matches, the function returns False and the
        ' cached name stays unchanged.
        Dim daLayer As SolidEdgeFramework_VALRETIA.Layer = _
            DraftSheet.Layers.OfType(Of SolidEdgeFramework_VALRETIA.Layer)().FirstOrDefault(Function(l) l.Name = LayerName)

        If Not daLayer Is Nothing Then
            daLayer.Activate()
            _ActiveLayerName = LayerName
            Return True
        End If
        Return False
    End Function

    Friend Sub ShowLanguage(ByVal DraftSheet As SolidEdgeDraft_VALRETIA.Sheet, _
            ByVal LayerLanguage As String)

        ' The background sheet is handled inside a Try whose errors are ignored, and the main
        ' sheet is handled again afterwards; each drawing view's own sheet then gets the same
        ' treatment.
        ShowLangLayerForSheet(DraftSheet, LayerLanguage)
        Try
            ShowLangLayerForSheet(DraftSheet.Background, LayerLanguage)
        Catch ex As Exception
            ' thid SE function can 'hang' for ever ....
        End Try
        ShowLangLayerForSheet(DraftSheet, LayerLanguage)
        For Each DrawingView As DrawingView In DraftSheet.DrawingViews
            ShowLangLayerForSheet(DrawingView.Sheet, LayerLanguage)
        Next
    End Sub

    Private Sub ShowLangLayerForSheet(ByVal DraftSheet As SolidEdgeDraft_VALRETIA.Sheet, _
                                      ByVal LayerLanguage As String)

        If DraftLayers Is Nothing Then Return

        Dim objEnumerable As IEnumerable(Of SolidEdgeFramework_VALRETIA.Layer) = _
            DraftSheet.Layers.OfType(Of SolidEdgeFramework_VALRETIA.Layer)()
        ' Names come from the layers read in ReadLayers and are matched on the target sheet by
        ' name. Layers missing there are skipped, and non-language layers are left as they are.
        For Each mDraftLayer As DraftLayer In _DraftLayers
            If mDraftLayer.IsLanguageLayer Then
                Dim myLayer As SolidEdgeFramework_VALRETIA.Layer = _
                    objEnumerable.FirstOrDefault(Function(l) l.Name = mDraftLayer.Name)
                If myLayer IsNot Nothing Then
                    ' Language is stored in upper case, so LayerLanguage must be upper case to
                    ' match; for example, "EN" matches a layer named "en", but "en" matches
                    ' nothing.
                    If mDraftLayer.Language = LayerLanguage Then
                        myLayer.ShowInContext(DraftSheet)
                    Else
                        myLayer.HideInContext(DraftSheet)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Searches the cached wrappers from the last ReadLayers, not the live sheet.
    ''' </summary>
    Friend Function LayerNameExists(ByVal LayerName As String) As Boolean
        Dim aDraftLayer As DraftLayer

        aDraftLayer = _DraftLayers.FirstOrDefault(Function(l) l.Name = LayerName)
        Return Not aDraftLayer Is Nothing
    End Function

End Class

''' <summary>
''' Read-only snapshot of one sheet layer: its name, its visibility at read time, its 1-based index
''' and a language code derived from the name.
''' </summary>
Friend Class DraftLayer
    Private _Visible As Boolean
    Private _Name As String
    Private _Lang As String
    Private _Index As Integer

    Private Sub New()
    End Sub

    Public Sub New(ByVal theLayer As SolidEdgeFramework_VALRETIA.Layer, ByVal Index As Integer)
        _Name = theLayer.Name
        ' GetLanguageFromName is overridable and runs inside this constructor, so a subclass's
        ' rules already decide the language here.
        _Lang = Me.GetLanguageFromName(_Name)
        _Index = Index
        _Visible = theLayer.Show
    End Sub

    Public ReadOnly Property Visible() As Boolean
        Get
            Return _Visible
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property

    Public ReadOnly Property Language() As String
        Get
            Return _Lang
        End Get
    End Property

    Public ReadOnly Property IsLanguageLayer() As Boolean
        Get
            Return Me.IsLanguageLayerName(_Name)
        End Get
    End Property

    ''' <summary>
    ''' For example, "EN" and "de" give True, while "E1", "ENG" and "" give False; Char.IsLetter
    ''' also accepts non-Latin letters.
    ''' </summary>
    Public Overridable Function IsLanguageLayerName(ByVal Name As String) As Boolean

        ' valid language :
        ' exactly two letters
        ' no non-letter in it
        If Name.Length = 2 Then
            Dim iChars() As Char = Name.ToCharArray
            If Char.IsLetter(iChars(0)) And Char.IsLetter(iChars(1)) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Upper-cases a valid name ("de" gives "DE"); any other name gives an empty string, which is
    ''' the Language every non-language layer carries.
    ''' </summary>
    Public Overridable Function GetLanguageFromName(Name As String) As String
        If Me.IsLanguageLayerName(Name) Then
            Return Name.ToUpper
        Else
            Return ""
        End If
    End Function

End Class

''' <summary>
''' Extends the naming rule to names made of two letters, an underscore and any suffix.
''' </summary>
Friend Class MyDraftLayer
    Inherits DraftLayer

    Public Sub New(ByVal theLayer As SolidEdgeFramework_VALRETIA.Layer, _
                    ByVal Index As Integer)
        MyBase.New(theLayer, Index)
    End Sub

    ''' <summary>
    ''' "en_Notes" checks "en" and gives True; "ena" gives False because its third character is not
    ''' an underscore; names of two or fewer characters fall back to the base rule.
    ''' </summary>
    Public Overrides Function IsLanguageLayerName(Name As String) As Boolean
        If Name.Length > 2 Then
            If Name.Chars(2) = "_"c Then
                Return MyBase.IsLanguageLayerName(Name.Substring(0, 2))
            Else
                Return False
            End If
        Else
            Return MyBase.IsLanguageLayerName(Name)
        End If
    End Function

    ''' <summary>
    ''' "en_Notes" gives "EN". A name failing this rule goes to the base method, which re-checks it
    ''' through this override and so returns "".
    ''' </summary>
    Public Overrides Function GetLanguageFromName(Name As String) As String
        If Me.IsLanguageLayerName(Name) Then
            Return Name.Substring(0, 2).ToUpper
        Else
            Return MyBase.GetLanguageFromName(Name)
        End If
    End Function

End Class
