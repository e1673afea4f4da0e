' A stand-in for the Firefly library, which no package registry serves, written from the calls that
' TextManipulator's Main.vb makes: file names, text encodings and string escapes.

Public Module FileNameHandling
    Public Function GetFileDirectory(ByVal FilePath As String) As String
        Return Path.GetDirectoryName(FilePath)
    End Function

    Public Function GetFileName(ByVal FilePath As String) As String
        Return Path.GetFileName(FilePath)
    End Function

    Public Function GetMainFileName(ByVal FileName As String) As String
        Return Path.GetFileNameWithoutExtension(FileName)
    End Function

    ''' <summary>The extension is given without its dot.</summary>
    Public Function ChangeExtension(ByVal FilePath As String, ByVal Extension As String) As String
        Return Path.ChangeExtension(FilePath, Extension)
    End Function

    Public Function GetPath(ByVal Directory As String, ByVal FileName As String) As String
        Return Path.Combine(Directory, FileName)
    End Function

    ''' <summary>In the mask, * stands for any run of characters and ? for one; case is ignored.</summary>
    Public Function IsMatchFileMask(ByVal FileName As String, ByVal Mask As String) As Boolean
        Dim Pattern = "^" & Regex.Escape(Mask).Replace("\*", ".*").Replace("\?", ".") & "$"
        Return Regex.IsMatch(FileName, Pattern, RegexOptions.IgnoreCase)
    End Function
End Module

Public Module TextEncoding
    Public ReadOnly UTF16 As Encoding = Encoding.Unicode
    Public ReadOnly UTF8 As Encoding = Encoding.UTF8
End Module

Public Module StringDescape
    ''' <summary>Turns backslash escapes such as \r, \n, \t and \\ into the characters they stand for.</summary>
    Public Function Descape(ByVal Text As String) As String
        Return Regex.Unescape(Text)
    End Function

    Public Function Formats(ByVal Format As String, ByVal ParamArray Args As Object()) As String
        Return String.Format(Format, Args)
    End Function
End Module
