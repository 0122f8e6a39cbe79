' Stand-in for the Scripting Runtime's FileSystemObject, a Windows COM class, which ErrHnd makes
' with CreateObject("Scripting.FileSystemObject"). It holds just the members ErrHnd calls and
' hands on to System.IO; the StreamWriter that OpenTextFile gives does WriteLine and Close.
Option Strict Off
Option Explicit On

<System.Runtime.InteropServices.ProgId("Scripting.FileSystemObject")>
Public Class FileSystemObject

    Public Function FileExists(ByVal FileSpec As String) As Boolean
        Return IO.File.Exists(FileSpec)
    End Function

    ' IOMode 8 appends to the file, 2 writes it anew; Create only matters for a missing file,
    ' which StreamWriter makes in both modes.
    Public Function OpenTextFile(ByVal FileName As String, Optional ByVal IOMode As Integer = 1, Optional ByVal Create As Boolean = False) As IO.StreamWriter
        Return New IO.StreamWriter(FileName, IOMode = 8)
    End Function

End Class
