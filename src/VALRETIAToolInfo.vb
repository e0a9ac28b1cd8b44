' Reports the tool's identity and manages its interface language for the host tool framework. The
' short name, index, key and version come straight from ToolBase constants. The name and
' description start as those constants and are replaced by localized text whenever a language is
' applied. Both language methods create the NLS object on first use. SetMyLanguage points it at
' the Languages folder, applies the culture with a fallback to the default, and reloads the name
' and description.
Imports VALRETIA.Framework.Text
Imports VALRETIATool.VALRETIAToolInterfaces1

Public Class VALRETIAToolInfo
    Implements IPBUToolInfo

    ''' <summary>
    ''' These hold the constant texts until SetMyLanguage loads localized ones.
    ''' </summary>
    Private _ToolName As String = MY_NAME
    Private _ToolDescription As String = MY_DESC

    Private _NLS As NLS
    Private _culture As String

#Region "IPBUToolInfo Implementation"
    Public Function GetLanguage() As String Implements IPBUToolInfo.GetLanguage

        ' The default language is applied only when no NLS object exists yet, so later calls
        ' return the cached culture. If SetLanguage ran first, its result is returned here.
        If _NLS Is Nothing Then
            _NLS = New NLS
            _culture = SetMyLanguage(MY_TOOL_DEFAULT_LANGUAGE)
        End If

        Return _culture
    End Function

    Public Sub SetLanguage(ByVal Language As String) Implements IPBUToolInfo.SetLanguage
        'Language="" is the default tool language at tool creation
        If _NLS Is Nothing Then
            _NLS = New NLS
        End If
        ' Unlike GetLanguage, this re-applies the language on every call.
        _culture = SetMyLanguage(Language)
    End Sub

    Public Function GetToolShortName() As String Implements IPBUToolInfo.GetToolShortName
        Return ToolBase.MY_SHORT_NAME
    End Function

    Public Function GetToolName() As String Implements IPBUToolInfo.GetToolName
        Return _ToolName
    End Function

    Public Function GetToolDescription() As String Implements IPBUToolInfo.GetToolDescription
        Return _ToolDescription
    End Function

    Public Function GetToolIndex() As Integer Implements IPBUToolInfo.GetToolIndex
        Return ToolBase.MY_TOOL_INDEX
    End Function

    Public Function GetToolKey() As String Implements IPBUToolInfo.GetToolKey
        Return ToolBase.MY_TOOL_UID
    End Function

    Public Function GetToolSEVersion() As Integer Implements IPBUToolInfo.GetToolSEVersion
        Return ToolBase.MY_SE_VERSION
    End Function

#End Region

    Private Function SetMyLanguage(ByVal Culture As String) As String
        _NLS.LangFilePath = ""
        _NLS.AppName = ToolBase.MY_SHORT_NAME

        ' Derived from the application folder. For example, ...\X\Tools becomes ...\X\Languages.
        _NLS.LangFilePath = GetLanguageSource(My.Application.Info.DirectoryPath)
        _NLS.Language = Culture
        Dim errorCode As Integer
        ' The result is what NLS reports after the assignment, which may differ from the requested
        ' culture.
        Dim ret As String = _NLS.Language
        If Not _NLS.LastError = "" Then
            MsgBox("Language file error: " & _NLS.LastError, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, MY_NAME)
            ' For example, if "de-DE" fails, en-US is tried next. The result becomes en-US if that
            ' loads, or an empty string if it fails too. A failure of the default culture itself
            ' is not retried.
            If Not Culture = MY_TOOL_DEFAULT_LANGUAGE Then
                _NLS.Language = MY_TOOL_DEFAULT_LANGUAGE
                If Not _NLS.LastError = "" Then
                    MsgBox("Language file error: " & _NLS.LastError, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, MY_NAME)
                    ret = ""
                Else
                    ret = MY_TOOL_DEFAULT_LANGUAGE
                End If
            End If
        End If
        'read version language dependent stuff
        _ToolName = _NLS.GetNLString("VALRETIATool.ToolName", errorCode)
        If errorCode > 0 Then
            _ToolName = MY_NAME
        End If

        _ToolDescription = _NLS.GetNLString("VALRETIATool.ToolDesc", errorCode)
        If errorCode > 0 Then
            _ToolDescription = MY_DESC
        End If
        Return ret
    End Function

    Private Sub ShowLangFileError(ByVal RC As Integer, ByVal Tip As String, ByRef FoundError As Boolean)
        Dim ErrMsg As String = ""
        If RC <> 0 Then
            If RC = 1 Then
                ErrMsg = "Key: " & Tip & " not found"
            Else
                If RC = 2 Then
                    ErrMsg = "Substitute error: " & Tip
                Else
                    If RC = 3 Then
                        ErrMsg = "Value error: " & Tip
                    End If
                End If
            End If
            MsgBox(ErrMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, ToolBase.MY_NAME)
            FoundError = True
        End If

    End Sub

End Class
