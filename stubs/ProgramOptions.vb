' Stand-in for the maker's framework library (can't be had here): option objects kept in XML files.
' Each registered object is written with XmlSerializer as one element under the file's root, and is
' read back into the very instance that was registered.
Imports System.IO
Imports System.Xml.Linq
Imports System.Xml.Serialization

Namespace VALRETIA.Framework.Config

    Public Class ProgramOptions
        Public Enum OptTypePrivate
            XmlFile
        End Enum

        Public Enum OptTypeGlobal
            XmlFile
        End Enum

        Private ReadOnly _Name As String
        Private ReadOnly _PrivateOptions As New List(Of Object)
        Private ReadOnly _GlobalOptions As New List(Of Object)

        Public Property PrivateOptType As OptTypePrivate
        Public Property GlobalOptType As OptTypeGlobal
        ''' <summary>Folder of the private file.</summary>
        Public Property PrivatePath As String = ""
        Public Property GlobalFileName As String = ""
        Public Property GlobalError As String = ""

        Public Sub New(ByVal Name As String)
            _Name = Name
        End Sub

        Public ReadOnly Property PrivateFileName As String
            Get
                Return Path.Combine(PrivatePath, _Name & ".xml")
            End Get
        End Property

        Public Sub AddPrivateOption(ByVal Opt As Object)
            _PrivateOptions.Add(Opt)
        End Sub

        Public Sub RemovePrivateOption(ByVal Opt As Object)
            _PrivateOptions.Remove(Opt)
        End Sub

        Public Sub AddGlobalOption(ByVal Opt As Object)
            _GlobalOptions.Add(Opt)
        End Sub

        Public Sub RemoveGlobalOption(ByVal Opt As Object)
            _GlobalOptions.Remove(Opt)
        End Sub

        Public Function GetGlobalOptionByType(ByVal OptType As Type) As Object
            Return _GlobalOptions.FirstOrDefault(Function(o) o.GetType Is OptType)
        End Function

        ''' <summary>Registered objects keep their defaults when there is no file.</summary>
        Public Sub InitializePrivate()
            ReadUserChanges()
        End Sub

        Public Sub ReadUserChanges()
            If File.Exists(PrivateFileName) Then ReadInto(PrivateFileName, _PrivateOptions)
        End Sub

        Public Sub SaveUserChanges()
            Directory.CreateDirectory(PrivatePath)
            Write(PrivateFileName, _PrivateOptions)
        End Sub

        ''' <summary>False reads the global file (False and GlobalError when it can't); True writes it.</summary>
        Public Function InitializeGlobal(ByVal Create As Boolean) As Boolean
            Try
                If Create Then
                    Write(GlobalFileName, _GlobalOptions)
                Else
                    ReadInto(GlobalFileName, _GlobalOptions)
                End If
                GlobalError = ""
                Return True
            Catch ex As Exception
                GlobalError = ex.Message
                Return False
            End Try
        End Function

        Private Sub Write(ByVal FileName As String, ByVal Options As List(Of Object))
            Dim doc As New XDocument(New XElement(_Name))
            For Each opt As Object In Options
                Dim text As New StringWriter
                Dim ser As New XmlSerializer(opt.GetType)
                ser.Serialize(text, opt)
                doc.Root.Add(XDocument.Parse(text.ToString).Root)
            Next
            doc.Save(FileName)
        End Sub

        ''' <summary>Each element fills the registered object whose type reads it.</summary>
        Private Sub ReadInto(ByVal FileName As String, ByVal Options As List(Of Object))
            Dim doc As XDocument = XDocument.Load(FileName)
            For Each element As XElement In doc.Root.Elements
                For Each opt As Object In Options
                    Dim ser As New XmlSerializer(opt.GetType)
                    If ser.CanDeserialize(element.CreateReader) Then
                        Dim loaded As Object = ser.Deserialize(element.CreateReader)
                        For Each prop As Reflection.PropertyInfo In opt.GetType.GetProperties
                            If prop.CanRead AndAlso prop.CanWrite Then prop.SetValue(opt, prop.GetValue(loaded, Nothing), Nothing)
                        Next
                    End If
                Next
            Next
        End Sub
    End Class

End Namespace
