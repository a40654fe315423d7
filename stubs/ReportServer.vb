' Plain stand-in for the report server, a whole host program that is not rebuilt here. The three
' web service clients call it in place of their endpoints. The server is a folder: the client's Url
' without its last part (the .asmx name), as a file: URL or a plain path. Every *.rdl file under it
' is a report, whose path is "/" plus its relative path without the extension. Subscriptions are
' kept in subscriptions.xml in that folder, so that another process sees them.
Imports System.IO
Imports System.Text

Namespace NMRCReport

    Friend Module ReportServerStandIn

        ''' <summary>The server's folder; a Url that names no folder fails like an unreachable server.</summary>
        Function Folder(ByVal url As String) As String
            Dim path As String = ""
            If url IsNot Nothing AndAlso url.Contains("/") Then path = url.Substring(0, url.LastIndexOf("/"c))
            If path.StartsWith("file:", StringComparison.OrdinalIgnoreCase) Then path = New Uri(path).LocalPath
            If path = "" OrElse Not Directory.Exists(path) Then
                Throw New System.Net.WebException("The report server at " & url & " can't be reached.")
            End If
            Return path
        End Function

        ''' <summary>The reports and folders under path, as {name, path, is folder}.</summary>
        Function Catalog(ByVal url As String, ByVal path As String, ByVal recursive As Boolean) As List(Of Object())
            Dim root As String = Folder(url)
            Dim start As String = IO.Path.Combine(root, path.Trim("/"c))
            Dim scope = If(recursive, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly)
            Dim items As New List(Of Object())
            ' Only folders and .rdl files are listed, while a real server's catalog also holds
            ' data sources and resources; a missing path throws DirectoryNotFoundException instead
            ' of the server's item-not-found fault.
            For Each entry In Directory.GetDirectories(start, "*", scope).Concat(Directory.GetFiles(start, "*.rdl", scope))
                Dim relative As String = entry.Substring(root.Length).Replace("\"c, "/"c).Trim("/"c)
                Dim isFolder As Boolean = Directory.Exists(entry)
                If Not isFolder Then relative = relative.Substring(0, relative.Length - ".rdl".Length)
                items.Add(New Object() {IO.Path.GetFileName(relative), "/" & relative, isFolder})
            Next
            Return items
        End Function

        Private Function Definition(ByVal url As String, ByVal report As String) As XDocument
            Dim file As String = Path.Combine(Folder(url), report.Trim("/"c) & ".rdl")
            ' A missing report throws a plain Exception here; through the real web service it
            ' would arrive as a SoapException.
            If Not IO.File.Exists(file) Then Throw New Exception("The item '" & report & "' cannot be found on the report server.")
            Return XDocument.Load(file)
        End Function

        Private Function Elements(ByVal doc As XDocument, ByVal name As String) As IEnumerable(Of XElement)
            Return doc.Descendants().Where(Function(e) e.Name.LocalName = name)
        End Function

        Function ParameterNames(ByVal url As String, ByVal report As String) As List(Of String)
            Return Elements(Definition(url, report), "ReportParameter").Select(Function(e) e.@Name).ToList()
        End Function

        ''' <summary>
        ''' A plain renderer: the document is the report's path, the format and each name=value it
        ''' was given, as UTF-8 text. For the HTML formats the embedded images are its streams.
        ''' </summary>
        Function Render(ByVal url As String, ByVal report As String, ByVal format As String, ByVal parameters As IEnumerable, ByRef extension As String, ByRef mimeType As String, ByRef streamIds As String()) As Byte()
            Dim doc As XDocument = Definition(url, report)
            Dim text As New StringBuilder
            text.AppendLine("Report: " & report)
            text.AppendLine("Format: " & format)
            If parameters IsNot Nothing Then
                For Each value In parameters
                    text.AppendLine(value.Name & "=" & value.Value)
                Next
            End If
            Select Case UCase(format)
                Case "PDF" : extension = "pdf" : mimeType = "application/pdf"
                Case "EXCEL" : extension = "xls" : mimeType = "application/vnd.ms-excel"
                Case "CSV" : extension = "csv" : mimeType = "text/csv"
                Case "XML" : extension = "xml" : mimeType = "text/xml"
                Case "IMAGE" : extension = "tif" : mimeType = "image/tiff"
                Case "MHTML" : extension = "mhtml" : mimeType = "multipart/related"
                Case "HTML4.0", "HTML3.2", "HTMLOWC" : extension = "htm" : mimeType = "text/html"
                Case Else : Throw New Exception("The rendering extension '" & format & "' is not supported.")
            End Select
            ' Only embedded images become streams here; the real HTML renderers also give stream
            ' ids for other images such as charts.
            If mimeType = "text/html" Then
                streamIds = Elements(doc, "EmbeddedImage").Select(Function(e) e.@Name).ToArray()
            Else
                streamIds = New String() {}
            End If
            Return Encoding.UTF8.GetBytes(text.ToString())
        End Function

        Function RenderStream(ByVal url As String, ByVal report As String, ByVal streamId As String, ByRef mimeType As String) As Byte()
            Dim image = Elements(Definition(url, report), "EmbeddedImage").FirstOrDefault(Function(e) e.@Name = streamId)
            If image Is Nothing Then Throw New Exception("The stream '" & streamId & "' cannot be found.")
            mimeType = image.Elements().Where(Function(e) e.Name.LocalName = "MIMEType").Select(Function(e) e.Value).FirstOrDefault()
            Return Convert.FromBase64String(image.Elements().First(Function(e) e.Name.LocalName = "ImageData").Value.Trim())
        End Function

        Private Function SubscriptionFile(ByVal url As String) As String
            Return Path.Combine(Folder(url), "subscriptions.xml")
        End Function

        Private Function LoadSubscriptions(ByVal url As String) As XDocument
            Dim file As String = SubscriptionFile(url)
            If IO.File.Exists(file) Then Return XDocument.Load(file)
            Return New XDocument(<Subscriptions/>)
        End Function

        ''' <summary>The stored subscriptions of one report path.</summary>
        Function Subscriptions(ByVal url As String, ByVal report As String) As List(Of XElement)
            Return LoadSubscriptions(url).Root.Elements().Where(Function(e) e.@Report = report).ToList()
        End Function

        Private Function Find(ByVal doc As XDocument, ByVal id As String) As XElement
            Dim found = doc.Root.Elements().FirstOrDefault(Function(e) e.@ID = id)
            If found Is Nothing Then Throw New Exception("The subscription '" & id & "' cannot be found.")
            Return found
        End Function

        Function FindSubscription(ByVal url As String, ByVal id As String) As XElement
            Return Find(LoadSubscriptions(url), id)
        End Function

        Private Sub Fill(ByVal e As XElement, ByVal settings As Object, ByVal description As String, ByVal eventType As String, ByVal matchData As String, ByVal parameters As IEnumerable)
            e.RemoveNodes()
            e.SetAttributeValue("Extension", settings.Extension)
            e.SetAttributeValue("Description", description)
            e.SetAttributeValue("EventType", eventType)
            e.Add(<MatchData><%= matchData %></MatchData>)
            For Each value In If(settings.ParameterValues, New Object() {})
                If value IsNot Nothing Then e.Add(<Setting Name=<%= value.Name %> Value=<%= If(value.Value, "") %>/>)
            Next
            For Each value In If(parameters, New Object() {})
                e.Add(<Parameter Name=<%= value.Name %> Value=<%= If(value.Value, "") %>/>)
            Next
        End Sub

        Function CreateSubscription(ByVal url As String, ByVal report As String, ByVal settings As Object, ByVal description As String, ByVal eventType As String, ByVal matchData As String, ByVal parameters As IEnumerable) As String
            ' Only the report's existence is checked; the real server also validates the delivery
            ' extension settings and the schedule in MatchData.
            Definition(url, report)
            Dim doc As XDocument = LoadSubscriptions(url)
            Dim id As String = Guid.NewGuid().ToString()
            Dim e = <Subscription ID=<%= id %> Report=<%= report %>/>
            Fill(e, settings, description, eventType, matchData, parameters)
            doc.Root.Add(e)
            doc.Save(SubscriptionFile(url))
            Return id
        End Function

        Sub SetSubscription(ByVal url As String, ByVal id As String, ByVal settings As Object, ByVal description As String, ByVal eventType As String, ByVal matchData As String, ByVal parameters As IEnumerable)
            Dim doc As XDocument = LoadSubscriptions(url)
            Fill(Find(doc, id), settings, description, eventType, matchData, parameters)
            doc.Save(SubscriptionFile(url))
        End Sub

        Sub DeleteSubscription(ByVal url As String, ByVal id As String)
            Dim doc As XDocument = LoadSubscriptions(url)
            Find(doc, id).Remove()
            doc.Save(SubscriptionFile(url))
        End Sub

        ''' <summary>The stand-in delivers nothing: LastExecuted is set only where the file says the subscription has run.</summary>
        Function LastExecuted(ByVal e As XElement) As Date?
            If String.IsNullOrEmpty(e.@LastExecuted) Then Return Nothing
            Return Date.Parse(e.@LastExecuted, Globalization.CultureInfo.InvariantCulture)
        End Function

    End Module

End Namespace
