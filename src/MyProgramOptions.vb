' Manages the tool's two sets of settings through one framework ProgramOptions instance: per-user
' private options stored as XML under the user's application-data folder, and shared global
' options read from an XML file in a folder given to the constructor. The constructor sets both
' stores to XML and runs InitProfiles. InitProfiles always loads the private options, but loads
' the global ones only when a folder is given and the file exists. When the global file's version
' differs from the tool's, the global options are dropped and UpgradeGlobalPrefs tells the user
' about the upgrade folder. SaveToUserUpgradePath writes new global options into that folder and
' keeps a backup of any file already there.
Imports System.Windows.Forms
Imports System.IO
Imports System.Xml

Friend Class MyProgramOptions

    ''' <summary>
    ''' Logger named after the declaring type, which is found through reflection at runtime.
    ''' </summary>
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' Holds both the private and the global option objects; every read, save and error text below
    ''' goes through this instance.
    ''' </summary>
    Dim _Options As New Framework.Config.ProgramOptions(MY_SHORT_NAME)
    Private _PrivateConfig As ToolPrivateOptions
    Private _GlobalConfig As ToolGlobalOptions
    ''' <summary>
    ''' Set only when the global file exists and its stored version matches the tool's; a version
    ''' mismatch clears it again.
    ''' </summary>
    Private _GlobalPrefFound As Boolean = False
    ''' <summary>
    ''' True when InitializeGlobal reported failure for an existing global file.
    ''' </summary>
    Private _GlobalPrefError As Boolean = False
    Private _GlobalPath As String

    ''' <summary>
    ''' Same file name as the private file; the two are kept apart by folder, with the global file
    ''' under GlobalPath and the private one under the application-data subfolder.
    ''' </summary>
    Friend Const GLOBAL_CONFIG_FILE_NAME As String = MY_SHORT_NAME & ".xml"

    Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "VALRETIA\VALRETIA_Tools"
    Private Const PRIVATE_CONFIG_FILE_NAME As String = MY_SHORT_NAME & ".xml"

    Friend Property GlobalPath() As String
        Get
            Return _GlobalPath
        End Get
        Set(ByVal Value As String)
            _GlobalPath = Value
        End Set
    End Property

    Friend Property PrivateConfig() As ToolPrivateOptions
        Get
            Return _PrivateConfig
        End Get
        Set(ByVal value As ToolPrivateOptions)
            ' Keeps the old object so its registration in _Options can be swapped for the new one;
            ' a Nothing value is stored but not registered.
            Dim OldValue As ToolPrivateOptions = _PrivateConfig
            _PrivateConfig = value
            If Not _Options Is Nothing And Not _PrivateConfig Is Nothing Then
                _Options.RemovePrivateOption(OldValue)
                _Options.AddPrivateOption(_PrivateConfig)
            End If
        End Set
    End Property

    Friend ReadOnly Property GlobalConfig() As ToolGlobalOptions
        Get
            Return _GlobalConfig
        End Get
    End Property

    Friend ReadOnly Property HasGlobalPrefs() As Boolean
        Get
            Return Me._GlobalPrefFound
        End Get
    End Property

    Friend ReadOnly Property GlobalPrefsError() As String
        Get
            ' Error text takes precedence. The not-found text also covers an empty GlobalPath and
            ' a version mismatch, since both leave the found flag False. Only a loaded, matching
            ' file yields an empty string.
            If Me._GlobalPrefError Then
                Return _Options.GlobalError
            End If
            If Not Me._GlobalPrefFound Then
                Return "File not found: " & vbCrLf & _Options.GlobalFileName
            End If
            Return ""
        End Get
    End Property

    Friend ReadOnly Property GlobalPrefsFilename() As String
        Get
            Return _Options.GlobalFileName
        End Get
    End Property
    Friend ReadOnly Property PrivatePrefsFilename() As String
        Get
            Return _Options.PrivateFileName
        End Get
    End Property

    ''' <summary>
    ''' returns Path to Upgrade path of Preferences.
    ''' </summary>
    ''' <remarks>
    ''' @AppData\VALRETIA\VALRETIA_Tools\upgrade
    ''' </remarks>
    Friend ReadOnly Property GlobalPrefsUserPath() As String
        Get
            Dim strAppProposed As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)

            strAppProposed = Path.Combine(strAppProposed, PRIVATE_CONFIG_FILE_SUB_PATH)
            Return Path.Combine(strAppProposed, "Upgrade")
        End Get
    End Property

    Public ReadOnly Property GlobalConfigFilename() As String
        Get
            Return GLOBAL_CONFIG_FILE_NAME
        End Get
    End Property

    ''' <summary>
    ''' GlobalPath must be assigned before InitProfiles runs, because InitProfiles reads it to
    ''' decide whether to load global options at all; an empty GPath means no global options.
    ''' </summary>
    Public Sub New(ByVal GPath As String)
        _Options.GlobalOptType = Framework.Config.ProgramOptions.OptTypeGlobal.XmlFile
        _Options.PrivateOptType = Framework.Config.ProgramOptions.OptTypePrivate.XmlFile
        Me.GlobalPath = GPath

        ' Init Config files
        InitProfiles()
    End Sub

    Public Sub ReadMyUserChanges()
        Me._Options.ReadUserChanges()
    End Sub
    Public Sub SaveMyUserChanges()
        Me._Options.SaveUserChanges()
    End Sub

    ''' <summary>
    ''' Writes NewOpt as a global file into the user upgrade folder. Stops with a message when that
    ''' folder cannot be created.
    ''' </summary>
    Public Sub SaveToUserUpgradePath(ByVal NewOpt As ToolGlobalOptions, ByVal NewVersion As Integer)
        Dim UsrUpgradePath As String = ""
        Dim myOpt As Framework.Config.ProgramOptions

        UsrUpgradePath = GlobalPrefsUserPath

        If Not System.IO.Directory.Exists(UsrUpgradePath) Then
            Try
                System.IO.Directory.CreateDirectory(UsrUpgradePath)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                Exit Sub
            End Try
        End If

        myOpt = New Framework.Config.ProgramOptions(MY_SHORT_NAME)
        ' Uses the same store type as the loaded options, so the written file has the same XML
        ' form that InitProfiles reads.
        myOpt.GlobalOptType = _Options.GlobalOptType
        myOpt.GlobalFileName = Path.Combine(UsrUpgradePath, GlobalConfigFilename)
        myOpt.AddGlobalOption(NewOpt)
        If File.Exists(myOpt.GlobalFileName) Then
            Dim bakFile As String = myOpt.GlobalFileName & ".Bak" & NewVersion.ToString
            If File.Exists(bakFile) Then
                File.Delete(bakFile)
            End If
            File.Move(myOpt.GlobalFileName, bakFile)
        End If

        ' A separate ProgramOptions instance is used, so the global options already loaded in
        ' _Options stay unchanged. A failed write is told, as a failed folder is above.
        If Not myOpt.InitializeGlobal(True) Then MsgBox(myOpt.GlobalError, MsgBoxStyle.Exclamation)
    End Sub

    ''' <summary>
    ''' Runs once from the constructor. When GlobalPath is empty or the file is missing,
    ''' _GlobalConfig stays Nothing and the found flag stays False.
    ''' </summary>
    Private Sub InitProfiles()

        ' ---make sure private path and options are set---
        Me._PrivateConfig = New ToolPrivateOptions()
        ' The private folder is the application-data folder plus the fixed sub-path, the same base
        ' that GlobalPrefsUserPath extends with "Upgrade".
        _Options.PrivatePath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) _
                & "\" & PRIVATE_CONFIG_FILE_SUB_PATH

        ' The option object is registered before InitializePrivate runs, so the initialisation has
        ' it to fill.
        _Options.AddPrivateOption(Me._PrivateConfig)
        _Options.InitializePrivate()

        If GlobalPath <> "" Then
            ' ---make sure global path and options are set---
            _Options.GlobalFileName = GlobalPath & "\" & GLOBAL_CONFIG_FILE_NAME
            If File.Exists(_Options.GlobalFileName) Then
                Me._GlobalConfig = New ToolGlobalOptions()
                _Options.AddGlobalOption(Me._GlobalConfig)
                Me._GlobalPrefFound = True
                ' InitializeGlobal returns True on success; its negation becomes the error flag
                ' that GlobalPrefsError reads.
                Me._GlobalPrefError = Not Me._Options.InitializeGlobal(False)
                If Me._GlobalPrefFound Then
                    ' ToolPrefsVersion is fixed in ToolGlobalOptions while FilePrefsVersion comes
                    ' from the file. Any file whose stored version differs is treated as outdated:
                    ' the found flag is cleared and the object is unregistered before the upgrade
                    ' message.
                    If Me._GlobalConfig.FilePrefsVersion <> Me._GlobalConfig.ToolPrefsVersion Then
                        Me._GlobalPrefFound = False
                        Me._Options.RemoveGlobalOption(Me._GlobalConfig)
                        If Me.UpgradeGlobalPrefs(Me._GlobalConfig.FilePrefsVersion, Me._GlobalConfig.ToolPrefsVersion) Then
                            ' UpgradeGlobalPrefs returns True unless the upgrade folder could not
                            ' be created; the global option is then fetched again by type from
                            ' _Options.
                            Me._GlobalConfig = Me._Options.GetGlobalOptionByType(GetType(ToolGlobalOptions))
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Converts nothing. It makes sure the upgrade folder exists, builds the file path inside it,
    ''' and shows the localized wrong-version message with that path and the folder of the current
    ''' global file. Returns False only when the folder cannot be created.
    ''' </summary>
    Private Function UpgradeGlobalPrefs(ByVal FromVersion As Integer, ByVal ToVersion As Integer) As Boolean
        Dim myEnglishNLSIndex As Integer
        Dim UsrUpgradePath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)
        Dim myGlobalPrefFilename As String = ""
        Dim myGlobalopt As ToolGlobalOptions = Nothing

        ' nothing done yet in function, just message to inform user.
        '  calling function can reload global preferences. 
        UpgradeGlobalPrefs = False

        UsrUpgradePath = Path.Combine(UsrUpgradePath, PRIVATE_CONFIG_FILE_SUB_PATH)
        UsrUpgradePath = Path.Combine(UsrUpgradePath, "Upgrade")
        If Not System.IO.Directory.Exists(UsrUpgradePath) Then
            Try
                System.IO.Directory.CreateDirectory(UsrUpgradePath)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                Exit Function
            End Try
        End If
        UsrUpgradePath = Path.Combine(UsrUpgradePath, GlobalConfigFilename)

        myGlobalPrefFilename = _Options.GlobalFileName
        If Not myGlobalopt Is Nothing Then
            _Options.AddGlobalOption(myGlobalopt)
        End If

        ' ----- display error message ---
        MsgBox(VALRETIATool.ToolNls.GetNLString("MessageText.WrongPreferenceVersion", myEnglishNLSIndex, _
                  UsrUpgradePath, System.IO.Path.GetDirectoryName(myGlobalPrefFilename)), MsgBoxStyle.Exclamation)

        Return True
    End Function

End Class
