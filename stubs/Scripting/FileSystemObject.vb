' Stand-in for Windows' Scripting Runtime, which this machine lacks. CreateObject("Scripting.FileSystemObject")
' finds this class by its full name in the program's folder. It holds only the members that DalroLor calls,
' and works on real files.
Namespace Scripting

    Public Class FileSystemObject

        Public Function FileExists(ByVal path As String) As Boolean
            Return IO.File.Exists(path)
        End Function

        Public Function GetFile(ByVal path As String) As File
            Return New File(path)
        End Function

        ' Mode 1 reads; mode 8 appends, and create allows a missing file to be made.
        Public Function OpenTextFile(ByVal path As String, ByVal iomode As Integer, Optional ByVal create As Boolean = False) As TextStream
            If iomode = 1 Then Return New TextStream(New IO.StreamReader(path))
            If Not create AndAlso Not IO.File.Exists(path) Then Throw New IO.FileNotFoundException("File not found", path)
            Return New TextStream(New IO.StreamWriter(path, True))
        End Function

        Public Function CreateTextFile(ByVal path As String) As TextStream
            Return New TextStream(New IO.StreamWriter(path, False))
        End Function

        Public Sub DeleteFile(ByVal path As String)
            IO.File.Delete(path)
        End Sub

    End Class

    Public Class File

        Private ReadOnly path As String

        Public Sub New(ByVal path As String)
            Me.path = path
        End Sub

        Public ReadOnly Property Size As Long
            Get
                Return New IO.FileInfo(path).Length
            End Get
        End Property

        ' Format -2 is the system default text format; only reading (mode 1) is called.
        Public Function OpenAsTextStream(ByVal iomode As Integer, ByVal format As Integer) As TextStream
            Return New FileSystemObject().OpenTextFile(path, iomode)
        End Function

    End Class

    Public Class TextStream

        Private ReadOnly reader As IO.StreamReader
        Private ReadOnly writer As IO.StreamWriter

        Friend Sub New(ByVal reader As IO.StreamReader)
            Me.reader = reader
        End Sub

        Friend Sub New(ByVal writer As IO.StreamWriter)
            Me.writer = writer
        End Sub

        Public ReadOnly Property AtEndOfStream As Boolean
            Get
                Return reader.Peek() < 0
            End Get
        End Property

        ' Takes a line ended by CRLF or LF.
        Public Function ReadLine() As String
            Return reader.ReadLine()
        End Function

        Public Function ReadAll() As String
            Return reader.ReadToEnd()
        End Function

        Public Sub Write(ByVal text As String)
            writer.Write(text)
        End Sub

        ' Ends the line with CRLF, as Windows does.
        Public Sub WriteLine(ByVal text As String)
            writer.Write(text & vbCrLf)
        End Sub

        Public Sub Close()
            If reader IsNot Nothing Then reader.Close()
            If writer IsNot Nothing Then writer.Close()
        End Sub

    End Class

End Namespace
