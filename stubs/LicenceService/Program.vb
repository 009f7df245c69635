' Stand-in for the vendor's licence web service, which cannot be had here. It is a licence
' server, so it always refuses: every activation call fails with the product key of the
' request named as not registered, the product is never active, and the queries give empty
' tables. It answers the SOAP 1.1 requests of ObberenWeb.PalladWebWPF on 127.0.0.1 only.
' Start: mono LicenceService.exe PORT
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml.Serialization

Module Program
    Private Const ServiceNamespace As String = "http://tempuri.org/"
    Private Const SoapNamespace As String = "http://schemas.xmlsoap.org/soap/envelope/"

    Sub Main(ByVal Args() As String)
        Dim oListener As New HttpListener
        oListener.Prefixes.Add("http://127.0.0.1:" & CInt(Args(0)) & "/")
        oListener.Start()
        Console.WriteLine("Licence service stand-in listening on 127.0.0.1:" & Args(0))
        Do
            Dim oContext As HttpListenerContext = oListener.GetContext()
            Try
                Answer(oContext)
            Catch ex As Exception
                Console.Error.WriteLine(ex.Message)
            End Try
            oContext.Response.Close()
        Loop
    End Sub

    Private Sub Answer(ByVal oContext As HttpListenerContext)
        Dim oRequest As New XmlDocument
        oRequest.Load(oContext.Request.InputStream)
        Dim oNames As New XmlNamespaceManager(oRequest.NameTable)
        oNames.AddNamespace("soap", SoapNamespace)
        Dim oCall As XmlElement = CType(oRequest.SelectSingleNode("/soap:Envelope/soap:Body/*", oNames), XmlElement)
        Dim Method As String = oCall.LocalName
        Dim oKey As XmlNode = oCall.Item("InstallKey", ServiceNamespace)
        Dim InstallKey As String = If(oKey Is Nothing, "", oKey.InnerText)
        Console.WriteLine(Method & " " & InstallKey)

        Dim oBody As New MemoryStream
        Using oWriter As XmlWriter = XmlWriter.Create(oBody, New XmlWriterSettings With {.Encoding = New UTF8Encoding(False)})
            oWriter.WriteStartElement("soap", "Envelope", SoapNamespace)
            oWriter.WriteStartElement("Body", SoapNamespace)
            Select Case Method
                Case "ActivateOnly", "Register", "RegisterUsingPrevRelease", "ReActivation", "DeActivation", "ChangeActPassword"
                    WriteResult(oWriter, Method)
                    oWriter.WriteElementString("Success", ServiceNamespace, "false")
                    oWriter.WriteElementString("ErrorMessage", ServiceNamespace, "Product key " & InstallKey & " is not registered.")
                Case "ReturnProductActiveFlag"
                    WriteResult(oWriter, Method)
                    oWriter.WriteString("false")
                Case "GetUsersCount", "GetExpirationDate"
                    WriteResult(oWriter, Method)
                    CType(New DataTable(Method), IXmlSerializable).WriteXml(oWriter)
                Case "FindAccountants"
                    WriteResult(oWriter, Method)
                    CType(New DataSet(Method), IXmlSerializable).WriteXml(oWriter)
                Case Else
                    oContext.Response.StatusCode = 500
                    oWriter.WriteStartElement("Fault", SoapNamespace)
                    oWriter.WriteElementString("faultcode", "", "soap:Client")
                    oWriter.WriteElementString("faultstring", "", "Unknown method " & Method & ".")
            End Select
            oWriter.WriteEndDocument()
        End Using

        oContext.Response.ContentType = "text/xml; charset=utf-8"
        oContext.Response.ContentLength64 = oBody.Length
        oBody.WriteTo(oContext.Response.OutputStream)
    End Sub

    Private Sub WriteResult(ByVal oWriter As XmlWriter, ByVal Method As String)
        oWriter.WriteStartElement(Method & "Response", ServiceNamespace)
        oWriter.WriteStartElement(Method & "Result", ServiceNamespace)
    End Sub
End Module
