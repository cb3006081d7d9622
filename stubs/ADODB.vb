' Stand-in for ADODB.Stream, which Form1 makes with CreateObject("ADODB.Stream") to write the OFX
' file. There is no COM here: this class does that work for the members Form1 calls, and writes the
' text in the charset it was given, as the real stream does (UTF-8 with its byte-order mark).
Imports System.IO
Imports System.Text

Namespace ADODB

    Public Class Stream
        Private ReadOnly text As New StringBuilder()

        Public Property Charset As String = "Unicode"
        ''' <summary>-1 is CR LF, 13 is CR, 10 is LF.</summary>
        Public Property LineSeparator As Integer = -1
        ''' <summary>2 is text; only text is written here.</summary>
        Public Property Type As Integer = 2

        Public Sub Open()
            text.Clear()
        End Sub

        ''' <summary>Options 1 appends the line separator after the text.</summary>
        Public Sub WriteText(Data As String, Optional Options As Integer = 0)
            text.Append(Data)
            If Options = 1 Then text.Append(If(LineSeparator = 13, vbCr, If(LineSeparator = 10, vbLf, vbCrLf)))
        End Sub

        ''' <summary>Options 1 writes only a new file, 2 overwrites one that is there.</summary>
        Public Sub SaveToFile(FileName As String, Optional Options As Integer = 1)
            If Options <> 2 AndAlso File.Exists(FileName) Then Throw New IOException("File already exists: " & FileName)
            File.WriteAllText(FileName, text.ToString(), Encoding.GetEncoding(Charset))
        End Sub

        Public Sub Close()
            text.Clear()
        End Sub
    End Class

End Namespace
