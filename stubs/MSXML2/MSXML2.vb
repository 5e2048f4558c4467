' Stand-in for the parts of Microsoft's MSXML COM library that NTS calls (there is no COM here).
' The work is handed on to System.Xml and System.Net; loads and requests are always synchronous.
Imports System.IO
Imports System.Net
Imports System.Xml

Public Class DOMDocument
    Private mDocument As New XmlDocument
    Public async As Boolean = True
    Public ReadOnly parseError As New IXMLDOMParseError

    ''' <summary>Loads from an address or a file; as in MSXML a failure does not throw but sets parseError.reason.</summary>
    Public Function load(ByVal url As String) As Boolean
        Return Parse(Sub(document) document.Load(url))
    End Function

    ''' <summary>Loads from a string of XML; a failure sets parseError.reason.</summary>
    Public Function loadXML(ByVal bstrXML As String) As Boolean
        Return Parse(Sub(document) document.LoadXml(bstrXML))
    End Function

    Private Function Parse(ByVal reader As Action(Of XmlDocument)) As Boolean
        Try
            Dim document As New XmlDocument
            reader(document)
            mDocument = document
            parseError.reason = ""
            Return True
        Catch ex As Exception
            parseError.reason = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>The first node that the XPath finds, or Nothing.</summary>
    Public Function selectSingleNode(ByVal queryString As String) As IXMLDOMNode
        Dim node As XmlNode = mDocument.SelectSingleNode(queryString)
        If node Is Nothing Then Return Nothing
        Return New IXMLDOMNode(node)
    End Function

    Public Sub save(ByVal destination As String)
        mDocument.Save(destination)
    End Sub
End Class

Public Class IXMLDOMParseError
    Public reason As String = ""
End Class

Public Class IXMLDOMNode
    Private ReadOnly mNode As XmlNode

    Friend Sub New(ByVal node As XmlNode)
        mNode = node
    End Sub

    Public Property text() As String
        Get
            Return mNode.InnerText
        End Get
        Set(ByVal value As String)
            mNode.InnerText = value
        End Set
    End Property
End Class

Public Class XMLHTTP
    Private mRequest As HttpWebRequest
    Public status As Integer
    Public responseXML As DOMDocument
    Public responseText As String

    Public Sub open(ByVal bstrMethod As String, ByVal bstrUrl As String, Optional ByVal varAsync As Object = False, Optional ByVal bstrUser As String = Nothing, Optional ByVal bstrPassword As String = Nothing)
        mRequest = CType(WebRequest.Create(bstrUrl), HttpWebRequest)
        mRequest.Method = bstrMethod
        If bstrUser <> "" Then mRequest.Credentials = New NetworkCredential(bstrUser, bstrPassword)
    End Sub

    ''' <summary>Sends the request; status, responseText and responseXML then hold the answer, an error status among them.</summary>
    Public Sub send()
        Dim response As HttpWebResponse
        Try
            response = CType(mRequest.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            response = CType(ex.Response, HttpWebResponse)
        End Try
        Using reader As New StreamReader(response.GetResponseStream())
            status = CInt(response.StatusCode)
            responseText = reader.ReadToEnd()
            responseXML = New DOMDocument
            responseXML.loadXML(responseText)
        End Using
        response.Close()
    End Sub
End Class
