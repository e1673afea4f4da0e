' A stand-in for the Firefly library, which no package registry serves, written from the calls that
' TextManipulator's Main.vb makes: whole text files, and the numbered text files that translators edit.

Namespace Texting
    Public Module Txt
        ''' <summary>The byte-order mark tells the encoding, UTF-8 where there is none; the mark is not returned.</summary>
        Public Function ReadFile(ByVal FilePath As String) As String
            Return File.ReadAllText(FilePath)
        End Function

        Public Sub WriteFile(ByVal FilePath As String, ByVal Encoding As Encoding, ByVal Text As String, ByVal WithoutByteOrderMark As Boolean)
            If WithoutByteOrderMark Then File.WriteAllBytes(FilePath, Encoding.GetBytes(Text)) Else File.WriteAllText(FilePath, Text, Encoding)
        End Sub
    End Module

    ''' <summary>
    ''' A text file of entries, each under a header line "#### n ####" that numbers it from 1, its lines
    ''' after it as lines of the file.
    ''' </summary>
    Public Module Agemo
        Private ReadOnly Header As New Regex("^#### \d+ ####$")

        Public Sub WriteFile(ByVal FilePath As String, ByVal Encoding As Encoding, ByVal Texts As IEnumerable(Of String))
            File.WriteAllText(FilePath, String.Concat(Texts.Select(Function(t, i) String.Format("#### {0} ####{1}{2}{1}", i + 1, vbCrLf, t))), Encoding)
        End Sub

        ''' <summary>The lines of an entry come back joined by CRLF, whatever line ending the file has.</summary>
        Public Function ReadFile(ByVal FilePath As String) As String()
            Dim Entries As New List(Of List(Of String))
            For Each Line In File.ReadAllLines(FilePath)
                If Header.IsMatch(Line) Then
                    Entries.Add(New List(Of String))
                ElseIf Entries.Count > 0 Then
                    Entries.Last.Add(Line)
                End If
            Next
            Return Entries.Select(Function(e) String.Join(vbCrLf, e)).ToArray
        End Function
    End Module
End Namespace
