Imports System.IO
Imports System.IO.Compression

''' <summary>
''' GZip compression of a file into a stream and back into a file.
''' </summary>
Public Class cls_Compress

    ''' <summary>
    ''' The GZip stream is built with leaveOpen True, so the caller's destination stream stays open
    ''' after End Using and can still be read or rewound.
    ''' </summary>
    Public Sub Compress(ByVal TheSourceFile As String, ByVal TheDestStream As Stream)
        ' The GZip data is complete only once TheZip is disposed at End Using, because disposal
        ' writes its final block and trailer.
        Using TheSource As New FileStream(TheSourceFile, FileMode.Open, FileAccess.Read),
              TheZip As New GZipStream(TheDestStream, CompressionMode.Compress, True)
            TheSource.CopyTo(TheZip)
        End Using
    End Sub

    ''' <summary>
    ''' FileMode.Create overwrites any existing TheDestFile.
    ''' </summary>
    Public Sub DeCompress(ByVal TheSourceStream As Stream, ByVal TheDestFile As String)
        ' leaveOpen True means the caller keeps ownership of TheSourceStream and must close it.
        Using TheZip As New GZipStream(TheSourceStream, CompressionMode.Decompress, True),
              TheDest As New FileStream(TheDestFile, FileMode.Create, FileAccess.Write)
            TheZip.CopyTo(TheDest)
        End Using
    End Sub

    ''' <summary>
    ''' Opens the file and hands it to the stream overload, so both overloads decompress the same
    ''' way.
    ''' </summary>
    Public Sub DeCompress(ByVal TheSourceFile As String, ByVal TheDestFile As String)
        Using TheSource As New FileStream(TheSourceFile, FileMode.Open, FileAccess.Read)
            DeCompress(TheSource, TheDestFile)
        End Using
    End Sub
End Class
