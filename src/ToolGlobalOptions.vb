' Shared settings kept in the global XML file and serialized with XmlSerializer under the root
' element "ToolProperties0". FilePrefsVersion is read and written with the file. ToolPrefsVersion
' has no setter, so XmlSerializer leaves it out and it keeps its built-in value. MyProgramOptions
' compares the two to detect an outdated file.
Imports System.ComponentModel
Imports System.Xml.Serialization


<XmlRoot("ToolProperties0")> _
Public Class ToolGlobalOptions

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Fixed at 0 with no way to change it, so any file whose FilePrefsVersion is not 0 counts as
    ''' outdated.
    ''' </summary>
    Private _ToolPrefsVersion As Integer = 0

    Private _FilePrefsVersion As Integer = 0
    <DisplayName("FilePrefsVersion"), Description("Version of these preferences = 1, do NOT change"), Category("Class")> _
    Public Property FilePrefsVersion() As Integer
        Get
            Return _FilePrefsVersion
        End Get
        Set(ByVal Value As Integer)
            _FilePrefsVersion = Value
        End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property ToolPrefsVersion() As Integer
        Get
            Return _ToolPrefsVersion
        End Get
    End Property

    Friend Function ShallowCopy() As ToolGlobalOptions
        Return Me.MemberwiseClone
    End Function

    ''' <summary>
    ''' Serialization errors are shown in a message box, and the function then returns Nothing.
    ''' </summary>
    Private Function ToXmlString() As String
        Dim ser As XmlSerializer
        Dim serialString As System.IO.StringWriter

        Try
            ser = New XmlSerializer(GetType(ToolGlobalOptions))
            serialString = New System.IO.StringWriter
            ser.Serialize(serialString, Me)
            serialString.Close()
            Return serialString.ToString
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, "Error xml serializer")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' An empty string yields a new default object; malformed XML raises an error from Deserialize,
    ''' since nothing here catches it.
    ''' </summary>
    Friend Overloads Shared Function FromXmlString(ByVal serialString As String) As ToolGlobalOptions
        Dim ser As New XmlSerializer(GetType(ToolGlobalOptions))
        Dim serialStringr As System.IO.StringReader
        Dim MyGlobalOpt As ToolGlobalOptions
        If serialString = "" Then
            Return New ToolGlobalOptions
        End If
        serialStringr = New System.IO.StringReader(serialString)
        MyGlobalOpt = CType(ser.Deserialize(serialStringr), ToolGlobalOptions)
        serialStringr.Close()
        Return MyGlobalOpt
    End Function

End Class
