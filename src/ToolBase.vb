' Holds the constants that identify the tool, its single command and its language defaults,
' together with small helpers used by the other files. The status bar helpers wrap host access in
' Try blocks so that callers never see an exception. GetLanguageSource turns the application
' folder into the Languages folder path that the language loader reads. GetSEObjectCOMType reads a
' COM property by late binding, and ReleaseCOM frees a COM reference. DummyLogging provides the
' logging calls with empty bodies.
Option Strict On
Option Explicit On
Imports VALRETIA.Framework.Text
Imports System.Runtime.InteropServices

Friend Module ToolBase
    ''' <summary>
    ''' Used both in the RegistryPath string and as the value returned by GetToolSEVersion.
    ''' </summary>
    Public Const MY_SE_VERSION As Integer = 0
    Public Const MY_TOOL_INDEX As Integer = 0
    ''' <summary>
    ''' Serves as the registry leaf, as the language application name and as the title of the
    ''' language error message boxes.
    ''' </summary>
    Public Const MY_SHORT_NAME As String = "LngSw"
    Public Const MY_NAME As String = "Language Switch"
    Public Const MY_DESC As String = "Switches layer for different languages"
    Public Const MY_TOOL_UID As String = "{3D9C09B3-D326-4CE2-9C27-347159DF5CDB}"

    Friend g_logging As DummyLogging = New DummyLogging() 'must be initialized even if logging not implemented!

    Friend Const GLOBAL_PREF_CLASS_CAT As String = "VALRETIAToolGlobalPreferences"

    ''' <summary>
    ''' The fallback culture that SetMyLanguage tries when the requested culture cannot be loaded.
    ''' </summary>
    Public Const MY_TOOL_DEFAULT_LANGUAGE As String = "en-US"

    'Commands
    Public Enum CommandId
        ''' <summary>
        ''' Doubles as the index into the command definition list, so its value must equal the
        ''' position of that definition in the list.
        ''' </summary>
        CmdSwitchLayer = 0
    End Enum


    Public Const LOG_FILE_NAME As String = "LngSw.log"

    Public Const MY_TOOL_NEEDS_GLOBAL_PREFS As Boolean = False

    ''' <summary>
    ''' Sets how many definitions InitCommandList creates and how many Cmd&lt;n&gt; language key
    ''' groups it reads.
    ''' </summary>
    Public Const MY_TOOL_COMMAND_COUNT As Integer = 1

    Public Const FORM_DEF_X As Integer = 10
    Public Const FORM_DEF_Y As Integer = 120

    Private Const PRIVATE_REG_SUB_PATH As String = "Software\VALRETIA\SE Tools\Tools"

    Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "VALRETIA\VALRETIA_Tools"

    'Needed for logging
    Friend Class DummyLogging
        Friend LoggingModule As String
        ''' <summary>
        ''' Every member of this class has an empty body, so logging calls made through g_logging
        ''' have no effect.
        ''' </summary>
        Friend Sub IndentLog()
        End Sub

        Friend Sub UnindentLog()
        End Sub
        Friend Sub WriteLog(ByVal msg As String)
        End Sub
        Friend Sub WriteLog(ByVal m As String, ByVal l As Integer, ByVal msg As String)
        End Sub
        Friend Sub WriteLog(ByVal l As Integer, ByVal msg As String)
        End Sub
    End Class


    ' SetStatusBar
    '
    ' This function sets the text in the status bar.
    '
    Friend Sub SetStatusBar(ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal text As String)
        ' Any exception raised while setting the host status bar is discarded, so the caller gets
        ' no sign that the call failed.
        Try
            SEAppl.StatusBar = text
        Catch ex As Exception
        End Try
    End Sub

    ' 
    'This function returns the status bar text.
    '
    Friend Function GetStatusBar(ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application) As String
        ' Starts as an empty string, which is what the caller receives if reading the status bar
        ' throws.
        Dim text As String = ""
        Try
            text = SEAppl.StatusBar
        Catch ex As Exception
        End Try
        Return text
    End Function

    Friend Function GetLanguageSource(ByVal Startpath As String) As String
        'returns the language source path
        '
        Dim retval As String = ""
        Dim CurDirInfo As IO.DirectoryInfo
        Dim Path As String

        CurDirInfo = New IO.DirectoryInfo(Startpath)

        ' A start folder named "tools" in any letter case is replaced by its parent. For example,
        ' C:\A\Tools gives C:\A\Languages, while C:\A\Bin gives C:\A\Bin\Languages.
        If CurDirInfo.Name.ToLower = "tools" Then
            'we are in the tools path
            Path = CurDirInfo.Parent.FullName
        Else
            Path = CurDirInfo.FullName
        End If

        Path = Path & "\Languages"

        retval = Path

        CurDirInfo = Nothing

        Return retval
    End Function
    '
    'Build the Registry path and key
    '
    Friend Function RegistryPath() As String
        ' Only a string is built here and no registry key is opened. The result has no hive
        ' prefix.
        Dim s As String

        ' With MY_SE_VERSION = 0 this yields "VALRETIA\SE Tools\Version 0\Tools\LngSw".
        s = "VALRETIA\SE Tools" & "\" & "Version " & MY_SE_VERSION & "\" & "Tools" & "\" & MY_SHORT_NAME

        Return s

    End Function
    'Return the value of the SolidEdge Object Property Type
    Friend Function GetSEObjectCOMType(ByRef SEObject As Object) As Integer
        Dim RC As Integer
        Try
            ' Reads a property called "Type" by reflection with GetProperty, so it works on any
            ' late-bound object that exposes that property.
            RC = CInt(SEObject.GetType.InvokeMember("Type", Reflection.BindingFlags.GetProperty, Nothing, SEObject, Nothing))
        Catch ex As Exception
            'in this case probably the COM is already released
            RC = 0
        End Try

        ' A return value of 0 stands for both a failed read and a real Type of 0, so callers
        ' cannot tell the two apart.
        Return RC
    End Function

    Friend Sub ReleaseCOM(ByVal this As Object)
        If this Is Nothing Then
            Return
        End If
        ' Decrements the reference count of the runtime wrapper. The parameter is ByVal, so the
        ' caller's own variable still points at the wrapper and the caller must clear it.
        Marshal.ReleaseComObject(this)
        this = Nothing
    End Sub

End Module
