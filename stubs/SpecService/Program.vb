' Stand-in for the specification web service (SpecDocExport) that the add-in's
' MKSvr.SpecDocExportClient calls. It serves the four operations of the contract, SOAP 1.1 over
' HTTP on 127.0.0.1, from one XML file per specification in its data folder. Any non-empty user
' name and password signs in (a plain sign-in stand-in), and the licence answer is always a
' refusal (a licence-server stand-in that never grants a licence).
'
' Usage: SpecService.exe [port] [dataFolder]   (defaults: 8733 and the data folder beside the exe)
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml.Linq

Module Program

    ReadOnly soapNs As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    ReadOnly svcNs As XNamespace = "http://specservice.example/svc"
    Dim dataFolder As String

    Sub Main(ByVal args() As String)
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 8733)
        dataFolder = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data"))
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Console.WriteLine("SpecService listening on http://127.0.0.1:" & port & "/SpecDocExport, data " & dataFolder)
        Console.Out.Flush()
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Try
                Serve(ctx)
            Catch ex As Exception
                Console.Error.WriteLine(ex.ToString)
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Answers one SOAP request: the SOAPAction header names the operation, the body's elements
    ''' are its arguments. The reply wraps the operation's XML in &lt;op&gt;Response/&lt;op&gt;Result.
    ''' </summary>
    Sub Serve(ByVal ctx As HttpListenerContext)
        Dim op As String = ""
        Dim reply As XElement
        Dim status As Integer = 200
        Try
            op = ctx.Request.Headers("SOAPAction").Trim(""""c)
            op = op.Substring(op.LastIndexOf("/"c) + 1)
            Dim body As XElement = XDocument.Load(ctx.Request.InputStream).Root.Element(soapNs + "Body").Elements.First
            Dim a As New Dictionary(Of String, String)
            For Each el In body.Elements
                a(el.Name.LocalName) = el.Value
            Next
            SignIn(a("Username"), a("Password"))
            Dim result As XElement
            Select Case op
                Case "GetSpecDocList" : result = GetSpecDocList(a("Username"), a("SpecGUID"))
                Case "GetSpecDoc" : result = LoadSpec(a("SpecGUID")).Root
                Case "GetSpecDoc2" : result = LoadSpec(a("SpecGUID")).Root
                Case "SynchKeynoteUp" : result = SynchKeynoteUp(a)
                Case Else : Throw New InvalidOperationException("Unknown operation " & op)
            End Select
            reply = New XElement(svcNs + (op & "Response"), New XElement(svcNs + (op & "Result"), result))
        Catch ex As Exception
            status = 500
            reply = New XElement(soapNs + "Fault",
                                 New XElement("faultcode", "s:Client"),
                                 New XElement("faultstring", ex.Message))
        End Try
        Console.WriteLine(op & " => " & status)
        Dim env As New XElement(soapNs + "Envelope", New XAttribute(XNamespace.Xmlns + "s", soapNs.NamespaceName), New XElement(soapNs + "Body", reply))
        Dim bytes() As Byte = Encoding.UTF8.GetBytes(env.ToString(SaveOptions.DisableFormatting))
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = "text/xml; charset=utf-8"
        ctx.Response.ContentLength64 = bytes.Length
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        ctx.Response.Close()
    End Sub

    ''' <summary>
    ''' Any non-empty user name and password signs in.
    ''' </summary>
    Sub SignIn(ByVal user As String, ByVal password As String)
        If String.IsNullOrEmpty(user) Or String.IsNullOrEmpty(password) Then
            Throw New UnauthorizedAccessException("Sign-in refused: user name and password are required.")
        End If
    End Sub

    ''' <summary>
    ''' The account's person GUID, the same for the same user name.
    ''' </summary>
    Function PeopleGUID(ByVal user As String) As String
        Using md5 As MD5 = MD5.Create()
            Return New Guid(md5.ComputeHash(Encoding.UTF8.GetBytes(user.ToLowerInvariant))).ToString
        End Using
    End Function

    Function SpecFile(ByVal specGUID As String) As String
        Return Path.Combine(dataFolder, specGUID & ".xml")
    End Function

    Function LoadSpec(ByVal specGUID As String) As XDocument
        If specGUID = "" Or Not File.Exists(SpecFile(specGUID)) Then
            Throw New FileNotFoundException("Specification " & specGUID & " not found.")
        End If
        Return XDocument.Load(SpecFile(specGUID))
    End Function

    ''' <summary>
    ''' The account's specifications (all of them, or only SpecGUID's when given), its person GUID
    ''' and the licence answer, which is always a refusal.
    ''' </summary>
    Function GetSpecDocList(ByVal user As String, ByVal specGUID As String) As XElement
        Dim specData As New XElement("SpecData")
        For Each f In Directory.GetFiles(dataFolder, "*.xml").OrderBy(Function(p) p)
            Dim spec As XElement = XDocument.Load(f).Root
            If specGUID = "" Or spec.Element("SpecGUID").Value = specGUID Then
                specData.Add(New XElement("Spec",
                                          spec.Element("SpecGUID"), spec.Element("ProjectName"), spec.Element("ProjectGUID"),
                                          spec.Element("SpecName"), spec.Element("Status"), spec.Element("DateUpdated")))
            End If
        Next
        Return New XElement("SpecDataResponse",
                            New XElement("PeopleGUID", PeopleGUID(user)),
                            New XElement("Licensed", "false"),
                            specData)
    End Function

    ''' <summary>
    ''' Adds or changes one keynote: a clause keynote (IsClauseKeynote, numbered by the service when
    ''' new) or a project keynote. Stamps DateUpdated, saves the specification and answers with it.
    ''' </summary>
    Function SynchKeynoteUp(ByVal a As Dictionary(Of String, String)) As XElement
        Dim doc As XDocument = LoadSpec(a("SpecGUID"))
        Dim spec As XElement = doc.Root
        Dim now As String = DateTime.Now.ToString("o")
        Dim person As String = a("PeopleGUID_UpdatedBy")
        Dim isDeleted As String = a("IsDeleted").ToLowerInvariant
        If Not spec.Element("People").Elements("Person").Any(Function(p) p.Element("PeopleGUID").Value = person) Then
            spec.Element("People").Add(New XElement("Person", New XElement("PeopleGUID", person), New XElement("Name", a("Username"))))
        End If
        If a("IsClauseKeynote").ToLowerInvariant = "true" Then
            Dim clause As XElement = spec.Descendants("Clause").FirstOrDefault(Function(c) c.Element("ClauseGUID").Value = a("ClauseGUID"))
            If clause Is Nothing Then Throw New ArgumentException("Clause " & a("ClauseGUID") & " not found.")
            Dim kns As XElement = clause.Element("Keynotes")
            Dim kn As XElement = kns.Elements("Keynote").FirstOrDefault(Function(k) k.Element("KeynoteGUID").Value = a("KeynoteGUID"))
            If kn Is Nothing Then
                kn = New XElement("Keynote",
                                  New XElement("KeynoteGUID", a("KeynoteGUID")),
                                  New XElement("KeynoteID_Masterspec", clause.Element("ClauseNo").Value & "." & (kns.Elements("Keynote").Count + 1)),
                                  New XElement("KeynoteText"), New XElement("IsDeleted"), New XElement("DateLastUpdated"), New XElement("PeopleGUID_UpdatedBy"))
                kns.Add(kn)
            End If
            kn.SetElementValue("KeynoteText", a("KeynoteText"))
            kn.SetElementValue("IsDeleted", isDeleted)
            kn.SetElementValue("DateLastUpdated", now)
            kn.SetElementValue("PeopleGUID_UpdatedBy", person)
        Else
            Dim kns As XElement = spec.Element("Keynotes_Custom")
            Dim kn As XElement = kns.Elements("Keynote_Custom").FirstOrDefault(Function(k) k.Element("KeynoteGUID_Custom").Value = a("KeynoteGUID"))
            If kn Is Nothing Then
                kn = New XElement("Keynote_Custom",
                                  New XElement("KeynoteID_Custom"), New XElement("KeynoteGUID_Custom", a("KeynoteGUID")),
                                  New XElement("KeynoteText_Custom"), New XElement("IsDeleted_Custom"),
                                  New XElement("PeopleGUID_UpdatedBy_Custom"), New XElement("DateLastUpdated_Custom"))
                kns.Add(kn)
            End If
            kn.SetElementValue("KeynoteID_Custom", a("KeynoteID_Custom"))
            kn.SetElementValue("KeynoteText_Custom", a("KeynoteText"))
            kn.SetElementValue("IsDeleted_Custom", isDeleted)
            kn.SetElementValue("PeopleGUID_UpdatedBy_Custom", person)
            kn.SetElementValue("DateLastUpdated_Custom", now)
        End If
        spec.SetElementValue("DateUpdated", now)
        doc.Save(SpecFile(a("SpecGUID")))
        Return New XElement("SynchKeynotesUpResponse", New XElement("SynchKeynotesUp", spec, spec.Element("Keynotes_Custom")))
    End Function

End Module
