''' <summary>
''' Each test runs Main.Main as if a file were dropped on the program: it first exports a small game
''' XML into its own temporary directory, then checks the numbered files written beside it, or edits
''' them and imports them back. Import is expected to rewrite the XML as UTF-8 and to refuse texts
''' that disagree with the stored IDs.
''' </summary>
Public Class MainTests
    ' Exports a game XML, as when it is dropped on the program, and gives the path it would have
    ' without its extension.
    Private Shared Function Export() As String
        Dim Name = Path.Combine(Directory.CreateTempSubdirectory().FullName, "Game")
        File.WriteAllText(Name & ".xml",
            "<?xml version=""1.0"" encoding=""utf-8""?>" & vbLf &
            "<Texts name=""ui"">" & vbLf &
            "  <List><Group name=""menu"">" & vbLf &
            "    <Key ID=""7""><English>Start</English></Key>" & vbLf &
            "    <Key ID=""9""><English>Line one&lt;br/&gt;Line two</English></Key>" & vbLf &
            "  </Group></List>" & vbLf &
            "</Texts>" & vbLf)
        Main.Main({Name & ".xml"})
        Return Name
    End Function

    <Fact>
    Public Sub ExportWritesTextsIdsAndPaths()
        Dim Name = Export()
        ' The XML's escaped <br/> comes back as a CRLF line break inside the entry.
        Assert.Equal({"Start", "Line one" & vbCrLf & "Line two"}, Agemo.ReadFile(Name & ".txt"))
        Assert.Equal({"7", "9"}, Agemo.ReadFile(Name & ".idx"))
        ' Each path entry holds the group path on one line and the key's ID on the next.
        Assert.Equal({"ui/menu" & vbCrLf & "ID:7", "ui/menu" & vbCrLf & "ID:9"}, Agemo.ReadFile(Name & ".path"))
    End Sub

    <Fact>
    Public Sub ImportWritesEditedTextsBackAsUtf8WithoutCr()
        Dim Name = Export()
        ' The translator's editor saved the texts as UTF-8 with LF line endings.
        File.WriteAllText(Name & ".txt", "#### 1 ####" & vbLf & "Début" & vbLf & "#### 2 ####" & vbLf & "Ligne un" & vbLf & "Ligne deux" & vbLf)
        Main.Main({Name & ".txt"})
        Dim Bytes = File.ReadAllBytes(Name & ".xml")
        ' A first byte of '<' shows that no byte-order mark was written.
        Assert.Equal(AscW("<"c), CInt(Bytes(0)))
        Assert.DoesNotContain(CByte(13), Bytes)
        Dim Keys = XDocument.Parse(Text.Encoding.UTF8.GetString(Bytes)).Descendants("Key")
        Assert.Equal({"7", "9"}, Keys.Select(Function(k) k.Attribute("ID").Value))
        ' The LF-separated lines of an edited entry are joined back with <br/>.
        Assert.Equal({"Début", "Ligne un<br/>Ligne deux"}, Keys.Select(Function(k) k.Element("English").Value))
    End Sub

    <Fact>
    Public Sub ImportRefusesTextsThatDoNotFitTheIds()
        Dim Name = Export()
        Agemo.WriteFile(Name & ".idx", Text.Encoding.Unicode, {"7"})
        ' The ID file now has one entry while the texts still have two.
        Assert.Throws(Of InvalidDataException)(Sub() Main.Main({Name & ".txt"}))
        Agemo.WriteFile(Name & ".txt", Text.Encoding.Unicode, {"Start"})
        ' Even with one text for one ID, the import is expected to throw KeyNotFoundException.
        Assert.Throws(Of KeyNotFoundException)(Sub() Main.Main({Name & ".txt"}))
    End Sub
End Class
