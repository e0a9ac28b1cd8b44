' Per-user settings: the tool form's floating state and position, and whether a selected list
' element is applied at once. The Category, Description and DisplayName attributes group and label
' the properties for display, such as in a property grid. Save and Load turn the object into XML
' text and back with XmlSerializer, which covers all four public read/write properties.
Imports System.xml
Imports System.Xml.Serialization
Imports System.IO

Public Class ToolPrivateOptions

    Public Sub New()
    End Sub

    Private _ToolForm1Floating As Boolean
    Private _ToolForm1Top As Integer
    Private _ToolForm1Left As Integer
    Private _AutoApply As Boolean

    <System.ComponentModel.Category("CmdBar"), _
             System.ComponentModel.Description("Form floating or bound"), _
             System.ComponentModel.DisplayName("FormFloating")> _
    Public Property ToolForm1Floating() As Boolean
        Get
            Return _ToolForm1Floating
        End Get
        Set(ByVal value As Boolean)
            _ToolForm1Floating = value
        End Set
    End Property

    <System.ComponentModel.Category("CmdBar"), _
        System.ComponentModel.Description("Form top position"), _
        System.ComponentModel.DisplayName("FormTop")> _
    Public Property ToolForm1Top() As Integer
        Get
            Return _ToolForm1Top
        End Get
        Set(ByVal value As Integer)
            _ToolForm1Top = value
        End Set
    End Property

    <System.ComponentModel.Category("CmdBar"), _
        System.ComponentModel.Description("Form left position"), _
        System.ComponentModel.DisplayName("FormLeft")> _
    Public Property ToolForm1Left() As Integer
        Get
            Return _ToolForm1Left
        End Get
        Set(ByVal value As Integer)
            _ToolForm1Left = value
        End Set
    End Property

    <System.ComponentModel.DisplayName("AutoApply"), _
            System.ComponentModel.Description("Auto apply selected list element"), _
            System.ComponentModel.Category("CmdBar")> _
    Public Property AutoApply() As Boolean
        Get
            Return _AutoApply
        End Get
        Set(ByVal value As Boolean)
            Me._AutoApply = value
        End Set
    End Property

    ''' <summary>
    ''' MemberwiseClone is enough here because every field is a Boolean or Integer value, so the
    ''' copy shares nothing with the original.
    ''' </summary>
    Public Function ShallowCopy() As ToolPrivateOptions
        Return Me.MemberwiseClone()
    End Function

    Public Function Save() As String
        Dim ser As New XmlSerializer(GetType(ToolPrivateOptions))
        Dim serialString As New StringWriter
        ser.Serialize(serialString, Me)
        serialString.Close()
        ' Closing the StringWriter first still leaves its text readable through ToString.
        Save = serialString.ToString
    End Function

    ''' <summary>
    ''' Does not change this instance; it returns a new object. An empty string gives defaults,
    ''' which are False flags and a position of 0, 0. Deserialize errors are not caught here.
    ''' </summary>
    Overloads Function Load(ByVal serialString As String) As ToolPrivateOptions
        Dim ser As New XmlSerializer(GetType(ToolPrivateOptions))
        If serialString = "" Then
            Return New ToolPrivateOptions
        End If
        Dim serialStringr As New StringReader(serialString)
        Dim MyPrivateOpt As ToolPrivateOptions
        MyPrivateOpt = CType(ser.Deserialize(serialStringr), ToolPrivateOptions)
        serialStringr.Close()
        Return MyPrivateOpt
    End Function
 

End Class
