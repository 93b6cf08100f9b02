' Stand-in for CDO for Exchange (Interop.CDOEX) and the ADO 2.8 Stream (Interop.msado28) as the
' event sink's Forward To branch calls them: a store message's RFC 822 text read, rewritten and
' saved to a file.
Imports System.Runtime.InteropServices

Namespace Interop.CDOEX

    Public Interface IDataSource
        Sub Open(ByVal SourceURL As String)
    End Interface

    Public Class Message
        Implements IDataSource
        Private text As String

        Public ReadOnly Property DataSource As IDataSource
            Get
                Return Me
            End Get
        End Property

        Private Sub Open(ByVal SourceURL As String) Implements IDataSource.Open
            text = IO.File.ReadAllText(Stubs.Store.Resolve(SourceURL).Path)
        End Sub

        ''' <summary>The whole message as a text stream at position 0.</summary>
        Public Function GetStream() As Interop.msado28.Stream
            If text Is Nothing Then Throw New COMException("The message has no data source.", &H80040E21)
            Return New Interop.msado28.Stream(text)
        End Function
    End Class

End Namespace

Namespace Interop.msado28

    Public Class Stream
        Private text As String = ""
        Public Property Position As Integer

        Public Sub New()
        End Sub

        Friend Sub New(ByVal text As String)
            Me.text = text
        End Sub

        ''' <summary>The text from Position to the end; Position moves to the end.</summary>
        Public Function ReadText() As String
            Dim result As String = text.Substring(Position)
            Position = text.Length
            Return result
        End Function

        ''' <summary>Writes over the text from Position on.</summary>
        Public Sub WriteText(ByVal Data As String)
            Dim tail As String = If(Position + Data.Length < text.Length, text.Substring(Position + Data.Length), "")
            text = text.Substring(0, Position) & Data & tail
            Position += Data.Length
        End Sub

        ''' <summary>Fails where the file exists; backslashes in the path are folder
        ''' separators.</summary>
        Public Sub SaveToFile(ByVal FileName As String)
            FileName = FileName.Replace("\"c, IO.Path.DirectorySeparatorChar)
            If IO.File.Exists(FileName) Then Throw New COMException("Write to file failed: " & FileName & " exists.", &H800A0BBC)
            IO.File.WriteAllText(FileName, text, New Text.UTF8Encoding(False))
        End Sub
    End Class

End Namespace
