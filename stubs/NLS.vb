' Stand-in for the maker's framework library (can't be had here): the language texts of a tool.
' A language file is <LangFilePath>\<AppName>.<culture>.txt, one "key=value" a line.
Imports System.IO

Namespace VALRETIA.Framework.Text

    Public Class NLS
        Private _Language As String = ""
        Private _Texts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Property AppName As String = ""
        Public Property LangFilePath As String = ""
        ''' <summary>"" after a good load, else what went wrong.</summary>
        Public Property LastError As String = ""

        ''' <summary>Setting it loads that culture's file; a failed load keeps the texts before it.</summary>
        Public Property Language As String
            Get
                Return _Language
            End Get
            Set(ByVal value As String)
                Dim fileName As String = Path.Combine(LangFilePath, AppName & "." & value & ".txt")
                If Not File.Exists(fileName) Then
                    LastError = "File not found: " & fileName
                    Return
                End If
                Dim texts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                For Each line As String In File.ReadAllLines(fileName)
                    Dim pos As Integer = line.IndexOf("="c)
                    If pos > 0 Then texts(line.Substring(0, pos).Trim) = line.Substring(pos + 1)
                Next
                _Texts = texts
                _Language = value
                LastError = ""
            End Set
        End Property

        ''' <summary>ErrorCode: 0 found, 1 key not found, 2 the values can't be put in.</summary>
        Public Function GetNLString(ByVal Key As String, ByRef ErrorCode As Integer, ByVal ParamArray Values() As Object) As String
            Dim text As String = ""
            If Not _Texts.TryGetValue(Key, text) Then
                ErrorCode = 1
                Return ""
            End If
            ErrorCode = 0
            If Values.Length = 0 Then Return text
            Try
                Return String.Format(text, Values)
            Catch ex As FormatException
                ErrorCode = 2
                Return text
            End Try
        End Function

        ''' <summary>ErrorCode as GetNLString, or 3 when the text is not an integer.</summary>
        Public Function GetNLInt(ByVal Key As String, ByRef ErrorCode As Integer) As Integer
            Dim result As Integer
            Dim text As String = GetNLString(Key, ErrorCode)
            If ErrorCode = 0 AndAlso Not Integer.TryParse(text, result) Then ErrorCode = 3
            Return result
        End Function
    End Class

End Namespace
