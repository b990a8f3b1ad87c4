''' <summary>
''' XML helpers: structure descriptions of the small databases (diary) and comment lines in XML
''' files.
''' </summary>
Public Module modXML
    ''' <summary>
    ''' Downloads the XML structure of dbName from url, keeps a copy as localFolder &amp; dbName
    ''' &amp; ".xml" and uses that copy when the server cannot be read. Returns one line per
    ''' element, "/" &amp; ancestors as "name:firstattribute=value/" &amp; "name:" &amp; all
    ''' attributes as "a=v/", e.g. "/DiaryDB:/container:index=0/field:type=single/mask=000/",
    ''' closed by an empty line; Nothing when neither source can be read.
    ''' </summary>
    Public Function getDBStructFromServer(ByVal dbName As String, ByVal url As String, ByVal localFolder As String) As String()
        Dim cache As String = localFolder & dbName & ".xml"
        Dim xml As String = ""
        Dim doc As XDocument = Nothing
        Try
            If clsNetwork.GetHttpFile(url, True, xml, 10000, "") <> "" Then
                doc = XDocument.Parse(xml)
                IO.File.WriteAllText(cache, xml)
            End If
        Catch ex As Exception
            WriteLog("modXML.getDBStructFromServer " & url & ": " & ex.Message, logmode, 0, 0, True)
        End Try
        Try
            If doc Is Nothing AndAlso IO.File.Exists(cache) Then doc = XDocument.Load(cache)
            If doc Is Nothing Then Return Nothing
            Dim lines As List(Of String) = doc.Root.DescendantsAndSelf().Select(
                Function(e) "/" & String.Concat(e.Ancestors().Reverse().Select(
                    Function(p) p.Name.LocalName & ":" & String.Concat(p.Attributes().Take(1).Select(Function(a) a.Name.LocalName & "=" & a.Value)) & "/")) &
                    e.Name.LocalName & ":" & String.Concat(e.Attributes().Select(Function(a) a.Name.LocalName & "=" & a.Value & "/"))).ToList()
            lines.Add("")
            Return lines.ToArray()
        Catch ex As Exception
            WriteLog("modXML.getDBStructFromServer " & cache & ": " & ex.Message, logmode, 0, 0, True)
            Return Nothing
        End Try
    End Function

    ''' <summary>Appends the line &lt;!--comment--&gt; to an XML file (after its root element).</summary>
    Public Sub addXMLComment(ByVal file As String, ByVal comment As String)
        Dim txt As String = IO.File.ReadAllText(file).TrimEnd(ChrW(13), ChrW(10))
        IO.File.WriteAllText(file, txt & vbCrLf & "<!--" & comment & "-->" & vbCrLf)
    End Sub
End Module
