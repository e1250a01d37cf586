' Stand-in for the Windows Script Runtime's FileSystemObject and TextStream, with only the members
' that V3Capture calls. It does real file I/O and writes text as UTF-8.
Namespace Scripting
    <ProgId("Scripting.FileSystemObject")>
    Public Class FileSystemObject
        ''' <summary>Creates the file, or empties it where it exists.</summary>
        Public Function CreateTextFile(ByVal FileName As String, Optional ByVal Overwrite As Boolean = True, Optional ByVal Unicode As Boolean = False) As TextStream
            Return New TextStream(FileName, False)
        End Function

        ''' <summary>Appends for IOMode 8 (ForAppending), else writes anew; a missing file is created only where Create is True.</summary>
        Public Function OpenTextFile(ByVal FileName As String, ByVal IOMode As Integer, ByVal Create As Boolean, ByVal Format As Integer) As TextStream
            If Not Create AndAlso Not File.Exists(FileName) Then Throw New FileNotFoundException("File not found", FileName)
            Return New TextStream(FileName, IOMode = 8)
        End Function

        Public Sub DeleteFile(ByVal FileSpec As String)
            File.Delete(FileSpec)
        End Sub
    End Class

    Public Class TextStream
        Private ReadOnly writer As StreamWriter

        Friend Sub New(ByVal FileName As String, ByVal append As Boolean)
            writer = New StreamWriter(FileName, append) With {.AutoFlush = True}
        End Sub

        Public Sub Write(ByVal Text As String)
            writer.Write(Text)
        End Sub

        Public Sub WriteLine(ByVal Text As String)
            writer.Write(Text & vbCrLf)
        End Sub

        Public Sub Close()
            writer.Close()
        End Sub
    End Class
End Namespace
