' Converts between XML string tables and editable text, choosing the direction by each argument's
' extension. An .xml argument is exported: each Key element gives one English text entry, plus
' parallel .idx and .path files holding its ID and ancestor path, in matching order. A .txt
' argument is imported: .idx and .txt lines are paired by position and written back into the
' same-named .xml by ID, so the export must run first. Other arguments are skipped.
Option Strict On
Option Explicit On
Imports Firefly
Imports Firefly.TextEncoding
Imports Firefly.StringDescape
Imports Firefly.Texting
Imports System.IO
Imports TextManipulator.My.Resources
Public Module Main
    Public Sub Main(ByVal argv As String())
        Dim ns As XNamespace = XNamespace.Get("")
        Dim KeyName = ns.GetName("Key")
        Dim EnName = ns.GetName("English")
        For Each fp As String In argv
            Dim dn As String = FileNameHandling.GetFileDirectory(fp)
            Dim fn As String = FileNameHandling.GetFileName(fp)
            If FileNameHandling.IsMatchFileMask(fn, "*.xml") Then
                Dim tfp As String = FileNameHandling.GetPath(dn, FileNameHandling.GetMainFileName(fn) + ".txt")
                Dim txt_xml As String = Txt.ReadFile(fp)
                Dim xe As XDocument = XDocument.Parse(txt_xml)
                Dim lst_path As New List(Of String)
                Dim lst_id As New List(Of String)
                Dim lst_content As New List(Of String)
                For Each x As XElement In xe.Descendants(KeyName).ToArray
                    ' Joins the name attributes of named ancestors, outermost first; ancestors
                    ' named UI then Menu give UI/Menu, and unnamed ones are left out.
                    Dim path As String = String.Join("/", (From x2 In x.Ancestors.Reverse
                                                           Where Not x2.Attribute("name") Is Nothing
                                                           Select x2.Attribute("name").Value).ToArray)
                    Dim id As String = x.Attribute("ID").Value
                    Dim content As String = x.Descendants(EnName).Value
                    path = Formats(Descape("{0}\r\nID:{1}"), path, id)
                    ' Stored <br/> markers become CRLF so entries read as multi-line text; import
                    ' turns CRLF back into <br/>.
                    content = content.Replace("<br/>", ControlChars.CrLf)
                    lst_path.Add(path)
                    lst_id.Add(id)
                    lst_content.Add(content)
                Next
                Agemo.WriteFile(FileNameHandling.ChangeExtension(tfp, "path"), TextEncoding.UTF16, lst_path)
                Agemo.WriteFile(FileNameHandling.ChangeExtension(tfp, "idx"), TextEncoding.UTF16, lst_id)
                Agemo.WriteFile(tfp, TextEncoding.UTF16, lst_content)
            ElseIf FileNameHandling.IsMatchFileMask(fn, "*.txt") Then
                Dim tfp As String = FileNameHandling.GetPath(dn, FileNameHandling.GetMainFileName(fn) + ".txt")
                Dim xfp As String = FileNameHandling.GetPath(dn, FileNameHandling.GetMainFileName(fn) + ".xml")
                Dim txt_xml As String = Txt.ReadFile(xfp)
                Dim xe As XDocument = XDocument.Parse(txt_xml)
                Dim arr_idx As String() = Agemo.ReadFile(FileNameHandling.ChangeExtension(tfp, "idx"))
                Dim arr_content As String() = Agemo.ReadFile(tfp)
                ' Entries pair by position, so differing counts mean the files are out of step.
                If arr_idx.Count <> arr_content.Count Then Throw New InvalidDataException
                ' Duplicate IDs in the index make ToDictionary throw.
                Dim dct As Dictionary(Of String, String) = arr_idx.Select(Function(x, i) New With {.Key = x, .Value = arr_content(i)}).ToDictionary(Function(x2) x2.Key, Function(x2) x2.Value)
                For Each x In xe.Descendants(KeyName).ToArray
                    Dim id As String = x.Attribute("ID").Value
                    ' An ID missing from the index throws KeyNotFoundException.
                    Dim content As String = dct(id)
                    content = content.Replace(ControlChars.CrLf, "<br/>")
                    ' Sets only the first English descendant, the same one export reads.
                    x.Descendants(EnName).Value = content
                Next
                xe.Save(xfp, SaveOptions.DisableFormatting)
                txt_xml = Txt.ReadFile(xfp)
                ' The saved file is reread so CRLF can become LF before rewriting as UTF-8.
                txt_xml = txt_xml.Replace(ControlChars.CrLf, ControlChars.Lf)
                Txt.WriteFile(xfp, TextEncoding.UTF8, txt_xml, True)
            End If
        Next
    End Sub
End Module
