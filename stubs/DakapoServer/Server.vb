' Stand-in for the Dakapo web service (Transfer, SOAP 1.1 document/literal), whose server can't
' be had: answers the program's requests from the master data in an XML file and appends every
' upload to Uploads.log beside that file.
' Start: mono DakapoServer.exe <port> <data file>
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml

Public Module Server

    Private Const cnstNamespace As String = "http://tempuri.org/dorverex/Dakapo"
    Private Const cnstSoap As String = "http://schemas.xmlsoap.org/soap/envelope/"

    Private xmlStore As New XmlDocument
    Private strUploads As String

    Public Sub Main(ByVal Args() As String)
        xmlStore.Load(Args(1))
        strUploads = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(Args(1))), "Uploads.log")
        Dim objListener As New HttpListener
        objListener.Prefixes.Add("http://127.0.0.1:" & Args(0) & "/")
        objListener.Start()
        Console.WriteLine("Dakapo server on port " & Args(0))
        Do
            Dim objContext As HttpListenerContext = objListener.GetContext()
            Try
                Dim xmlRequest As New XmlDocument
                xmlRequest.Load(objContext.Request.InputStream)
                Dim strAnswer As String = Transfer(xmlRequest.GetElementsByTagName("strXML", cnstNamespace)(0).InnerText)
                Reply(objContext, Envelope(strAnswer))
            Catch ex As Exception
                objContext.Response.StatusCode = 500
                Reply(objContext, ex.Message)
            End Try
        Loop
    End Sub

    Private Sub Reply(ByVal Context As HttpListenerContext, ByVal Text As String)
        Dim arrBytes() As Byte = Encoding.UTF8.GetBytes(Text)
        Context.Response.ContentType = "text/xml; charset=utf-8"
        Context.Response.ContentLength64 = arrBytes.Length
        Context.Response.OutputStream.Write(arrBytes, 0, arrBytes.Length)
        Context.Response.Close()
    End Sub

    Private Function Envelope(ByVal Result As String) As String
        Dim xmlAnswer As New XmlDocument
        Dim xmlBody As XmlElement = xmlAnswer.CreateElement("soap", "Body", cnstSoap)
        xmlAnswer.AppendChild(xmlAnswer.CreateElement("soap", "Envelope", cnstSoap)).AppendChild(xmlBody)
        Dim xmlResponse As XmlElement = xmlAnswer.CreateElement("TransferResponse", cnstNamespace)
        xmlBody.AppendChild(xmlResponse)
        xmlResponse.AppendChild(xmlAnswer.CreateElement("TransferResult", cnstNamespace)).InnerText = Result
        Return xmlAnswer.OuterXml
    End Function

    ''' <summary>The answer to one request document: the request itself with its Antwort filled.</summary>
    Public Function Transfer(ByVal Text As String) As String
        Dim xmlMessage As New XmlDocument
        Try
            xmlMessage.LoadXml(Text)
        Catch ex As XmlException
            ' The connection test sends "Test, Version ..." and gets it back.
            Return Text
        End Try
        Dim xmlUser As XmlElement = CType(xmlMessage.DocumentElement("Benutzer"), XmlElement)
        Dim xmlRequest As XmlElement = CType(xmlMessage.DocumentElement("Anfrage"), XmlElement)
        Dim xmlAnswer As XmlElement = CType(xmlMessage.DocumentElement("Antwort"), XmlElement)
        Dim xmlData As XmlElement = CType(xmlRequest("Daten"), XmlElement)
        Dim strType As String = xmlRequest.GetAttribute("Typ") & "/" & xmlData.GetAttribute("Typ")

        If strType = "Download/Benutzer" Then
            xmlAnswer.AppendChild(Items(xmlMessage, "Benutzer", xmlStore.DocumentElement.SelectNodes("Benutzer")))
            xmlAnswer.SetAttribute("Status", "Erfolgreich")
            Return xmlMessage.OuterXml
        End If

        Dim xmlAccount As XmlElement = Nothing
        For Each xmlKnown As XmlElement In xmlStore.DocumentElement.SelectNodes("Benutzer")
            If xmlKnown.GetAttribute("Login").ToUpper = xmlUser.GetAttribute("Login").ToUpper Then xmlAccount = xmlKnown
        Next
        If xmlAccount Is Nothing Then
            xmlAnswer.SetAttribute("Status", "Unbekannter Benutzer")
        ElseIf xmlAccount.GetAttribute("Passwort") <> xmlUser.GetAttribute("Passwort") Then
            xmlAnswer.SetAttribute("Status", "Falsches Passwort")
        Else
            xmlAnswer.SetAttribute("Status", "Erfolgreich")
            Dim xmlRecord As XmlElement = CType(xmlData("Datensatz"), XmlElement)
            Select Case strType
                Case "Download/Projektliste"
                    xmlAnswer.AppendChild(Items(xmlMessage, "Projektliste", xmlStore.DocumentElement.SelectNodes("Projekt"), False))
                Case "Download/Projekt"
                    Dim xmlProject As XmlElement = Find("Projekt[@Nr='" & xmlRecord.GetAttribute("Nr") & "']")
                    Dim xmlDaten As XmlElement = Items(xmlMessage, "Projekt", Nothing)
                    xmlDaten.SetAttribute("Title", xmlProject.GetAttribute("Text"))
                    Dim xmlSites As XmlElement = Items(xmlMessage, "Fundorte", xmlProject.SelectNodes("Fundort"))
                    xmlDaten.AppendChild(xmlMessage.CreateElement("Projekt")).AppendChild(xmlSites)
                    xmlAnswer.AppendChild(xmlDaten)
                Case "Download/Gruppenliste"
                    xmlAnswer.AppendChild(Items(xmlMessage, "Gruppenliste", xmlStore.DocumentElement.SelectNodes("Gruppe"), False))
                Case "Download/Gruppe"
                    Dim xmlGroup As XmlElement = Find("Gruppe[@Name='" & xmlRecord.GetAttribute("Name") & "']")
                    Dim xmlGroups As XmlElement = Items(xmlMessage, "Gruppe", Nothing)
                    CType(xmlGroups.AppendChild(xmlMessage.CreateElement("Gruppe")), XmlElement).SetAttribute("Name", xmlGroup.GetAttribute("Name"))
                    xmlAnswer.AppendChild(Items(xmlMessage, "Art", xmlGroup.SelectNodes("Art")))
                    xmlAnswer.AppendChild(xmlGroups)
                    Dim xmlUnits As XmlElement = Items(xmlMessage, "SE", xmlGroup.SelectNodes("SE"))
                    For Each xmlUnit As XmlElement In xmlUnits.ChildNodes
                        xmlUnit.SetAttribute("Gruppe", xmlGroup.GetAttribute("Name"))
                    Next
                    xmlAnswer.AppendChild(xmlUnits)
                    xmlAnswer.AppendChild(Items(xmlMessage, "Stadium_Verhalten", xmlGroup.SelectNodes("Stadium_Verhalten")))
                    xmlAnswer.AppendChild(Items(xmlMessage, "Synonym", xmlGroup.SelectNodes("Synonym")))
                    xmlAnswer.AppendChild(Items(xmlMessage, "Synonymtyp", xmlStore.DocumentElement.SelectNodes("Synonymtyp")))
                Case "Upload/Kartierbogen"
                    xmlRecord.SetAttribute("Login", xmlAccount.GetAttribute("Login"))
                    File.AppendAllText(strUploads, xmlRecord.OuterXml & Environment.NewLine)
                Case Else
                    xmlAnswer.SetAttribute("Status", "Unbekannte Anfrage")
            End Select
        End If
        Return xmlMessage.OuterXml
    End Function

    Private Function Find(ByVal Path As String) As XmlElement
        Return CType(xmlStore.DocumentElement.SelectSingleNode(Path), XmlElement)
    End Function

    ' A Daten element of the given Typ holding copies of the stored items; a list takes them
    ' without their children.
    Private Function Items(ByVal Message As XmlDocument, ByVal Type As String, ByVal Nodes As XmlNodeList, Optional ByVal Deep As Boolean = True) As XmlElement
        Dim xmlDaten As XmlElement = Message.CreateElement("Daten")
        xmlDaten.SetAttribute("Typ", Type)
        If Nodes IsNot Nothing Then
            For Each xmlNode As XmlNode In Nodes
                xmlDaten.AppendChild(Message.ImportNode(xmlNode, Deep))
            Next
        End If
        Return xmlDaten
    End Function

End Module
