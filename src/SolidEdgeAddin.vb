' Holds the Solid Edge application and add-in objects and exposes version numbers parsed from the
' application's version string. It can be built from an add-in, taking the application from it, or
' from an application alone. In the second case every add-in and edge bar property returns
' Nothing. Those properties cast the single add-in object to the requested interface and give
' Nothing when it does not implement it.
Imports SolidEdgeFramework_VALRETIA

Friend Class SolidEdgeAddin
    Private _application As SolidEdgeFramework_VALRETIA.Application = Nothing
    Private _addInInstance As SolidEdgeFramework_VALRETIA.AddIn = Nothing

    ''' <summary>
    ''' A Nothing add-in leaves the application Nothing too, so the version properties then throw.
    ''' </summary>
    Friend Sub New(ByVal SEAddin As SolidEdgeFramework_VALRETIA.AddIn)
        _addInInstance = SEAddin
        If Not SEAddin Is Nothing Then
            _application = CType(SEAddin.Application, SolidEdgeFramework_VALRETIA.Application)
        End If
    End Sub

    Friend Sub New(ByVal SEApplication As SolidEdgeFramework_VALRETIA.Application)
        _addInInstance = Nothing
        _application = SEApplication
    End Sub

    ''' <summary>
    ''' Returns the full path to the native resources DLL
    ''' </summary>
    Friend Overridable ReadOnly Property NativeResourcesDllPath() As String
        Get
            ' the current assembly
            Return Me.GetType.Assembly.Location
        End Get
    End Property


    Public ReadOnly Property Application() As SolidEdgeFramework_VALRETIA.Application
        Get
            Return _application
        End Get
    End Property


    ''' <summary>
    ''' Takes the first dot-separated part; for example, "10.2.3" gives 10. A non-numeric part gives
    ''' -1.
    ''' </summary>
    Public ReadOnly Property SolidEdgeMainVersion() As Integer
        Get
            If _application Is Nothing Then
                Throw New InvalidOperationException("Application is null.")
            End If
            Dim result As Integer
            Dim tokens() As String = _application.Version.Split(New Char() {"."c})
            If tokens.Length >= 0 Then
                Try
                    result = CInt(tokens(0))
                Catch ex As Exception
                    ' unknown
                    result = -1
                End Try
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Takes the third part; for example, "10.2.3" gives 3. With fewer than three parts the result
    ''' stays 0, and a non-numeric part gives -1.
    ''' </summary>
    Public ReadOnly Property SolidEdgeMaintenancePack() As Integer
        Get
            If _application Is Nothing Then
                Throw New InvalidOperationException("Application is null.")
            End If
            Dim result As Integer
            Dim tokens() As String = _application.Version.Split(New Char() {"."c})
            If tokens.Length >= 3 Then
                Try
                    result = CInt(tokens(2))
                Catch ex As Exception
                    ' unknown
                    result = -1
                End Try
            End If
            Return result
        End Get
    End Property

    Public ReadOnly Property AddIn() As SolidEdgeFramework_VALRETIA.ISEAddIn
        Get
            Return TryCast(_addInInstance, SolidEdgeFramework_VALRETIA.ISEAddIn)
        End Get
    End Property

    Public ReadOnly Property AddInEx() As SolidEdgeFramework_VALRETIA.ISEAddInEx
        Get
            Return TryCast(_addInInstance, SolidEdgeFramework_VALRETIA.ISEAddInEx)
        End Get
    End Property

    Public ReadOnly Property AddInEx2() As SolidEdgeFramework_VALRETIA.ISEAddInEx2
        Get
            Return TryCast(_addInInstance, SolidEdgeFramework_VALRETIA.ISEAddInEx2)
        End Get
    End Property

    Public ReadOnly Property EdgeBar() As SolidEdgeFramework_VALRETIA.ISolidEdgeBar
        Get
            Return TryCast(_addInInstance, SolidEdgeFramework_VALRETIA.ISolidEdgeBar)
        End Get
    End Property

    Public ReadOnly Property EdgeBarEx() As SolidEdgeFramework_VALRETIA.ISolidEdgeBarEx
        Get
            Return TryCast(_addInInstance, SolidEdgeFramework_VALRETIA.ISolidEdgeBarEx)
        End Get
    End Property

    Public ReadOnly Property EdgeBarEx2() As SolidEdgeFramework_VALRETIA.ISolidEdgeBarEx2
        Get
            Return TryCast(_addInInstance, SolidEdgeFramework_VALRETIA.ISolidEdgeBarEx2)
        End Get
    End Property


End Class
