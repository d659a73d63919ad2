Imports System.Data.Common
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel

#Region "tracing"
Public Class ClassTraceListener
    Inherits TraceListener

    ''' <summary>
    ''' Write and WriteLine both end here, so every message goes out the same way, with the fixed
    ''' first argument "TraceListener", and a line ending makes no difference.
    ''' </summary>
    Private Sub TraceMessage(ByVal Message As String)
        TraceInformation("TraceListener", Message)
    End Sub

    Public Overrides Sub Write(ByVal message As String)
        TraceMessage(message)
    End Sub

    Public Overrides Sub WriteLine(ByVal message As String)
        TraceMessage(message)
    End Sub


End Class
#End Region

#Region "utils"
''' <summary>
''' Pairs display text with any object, so a list control that shows ToString can hold the object
''' while the user sees the text.
''' </summary>
Public Class ClassListItemLink

    Dim strText As String
    Dim objLink As Object

    Public Property LinkedObject() As Object
        Get
            LinkedObject = objLink
        End Get
        Set(ByVal Value As Object)
            objLink = Value
        End Set
    End Property

    Public Sub New(ByVal Text As String, ByVal Link As Object)
        strText = Text
        objLink = Link
    End Sub

    ''' <summary>
    ''' Returns only the text given to the constructor, whatever LinkedObject later points to.
    ''' </summary>
    Public Overrides Function ToString() As String
        ToString = strText
    End Function
End Class
#End Region

#Region "exceptions"
''' <summary>
''' Derived exceptions must supply a UserMessage that is separate from the Message meant for logs or
''' developers.
''' </summary>
Public MustInherit Class ClassException

    Inherits Exception

    Public MustOverride ReadOnly Property UserMessage() As String

End Class

Public Class ClassExceptionApplication

    Inherits ClassException

    Dim strMessage As String = String.Empty
    Dim strUserMessage As String = String.Empty

    ''' <summary>
    ''' Returns the constructor's Message argument from the class's own field, not through the base
    ''' Exception constructor.
    ''' </summary>
    Public Overrides ReadOnly Property Message() As String
        Get
            Message = strMessage
        End Get
    End Property

    Public Overrides ReadOnly Property UserMessage() As String
        Get
            UserMessage = strUserMessage
        End Get
    End Property

    Public Sub New(ByVal Message As String, ByVal MessageUser As String)
        strMessage = Message
        strUserMessage = MessageUser
    End Sub

End Class
#End Region

Public Class ClassEncryption
    Dim strEncryptionKey As String


    ''' <summary>
    ''' XORs each character's UTF-16 code with one key character, reusing the key in a cycle. It
    ''' runs the same steps as Encode, so Decode(Encode(s)) gives back s when both use the same key.
    ''' </summary>
    Public Function Decode(ByVal strSource As String) As String
        Dim i As Integer
        Dim j As Integer = 0
        Dim charNext, charEncryptKey, charStringEncrypted As Integer
        Dim strTemp As String = ""
        For i = 0 To strSource.Length - 1
            ' j steps through the key on its own counter, so a 3-character key used on a
            ' 5-character source takes key positions 0, 1, 2, 0, 1. An empty key throws here
            ' unless the source is also empty.
            charEncryptKey = AscW(strEncryptionKey.Chars(j))
            charStringEncrypted = AscW(strSource.Chars(i))
            charNext = charStringEncrypted Xor charEncryptKey
            strTemp = strTemp & ChrW(charNext)
            j = j + 1
            ' Resetting j keeps it a valid key index for sources longer than the key.
            If j >= strEncryptionKey.Length Then j = 0
        Next
        Return strTemp
    End Function


    ''' <summary>
    ''' Gives output of the same length as strSource. Its characters may include control characters.
    ''' </summary>
    Public Function Encode(ByVal strSource As String) As String
        Dim i As Integer
        Dim j As Integer = 0
        Dim charNext, charEncryptKey, charStringEncrypted As Integer
        Dim strTemp As String = ""

        For i = 0 To strSource.Length - 1
            charEncryptKey = AscW(strEncryptionKey.Chars(j))
            charStringEncrypted = AscW(strSource.Chars(i))
            charNext = charStringEncrypted Xor charEncryptKey
            strTemp = strTemp & ChrW(charNext)
            j = j + 1
            If j >= strEncryptionKey.Length Then j = 0
        Next
        Return strTemp

    End Function

    Public Sub New(ByVal strKey As String)
        strEncryptionKey = strKey
    End Sub

End Class

Namespace WebServiceDakapo

''' <summary>
''' Client proxy for a SOAP web service with one operation, Transfer, which sends an XML string and
''' gets a string back.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Web.Services.WebServiceBindingAttribute(Name:="DakapoSoap", [Namespace]:="http://tempuri.org/dorverex/Dakapo")> _
Public Class Dakapo
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

    Public Sub New()
        MyBase.New()
        ' A default endpoint. Callers can set Url to another address after construction.
        Me.Url = "http://dakapo-server.example/dorverex/dakapo.asmx"
    End Sub

    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/dorverex/Dakapo/Transfer", RequestNamespace:="http://tempuri.org/dorverex/Dakapo", ResponseNamespace:="http://tempuri.org/dorverex/Dakapo", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
    Public Function Transfer(ByVal strXML As String) As String
        ' Invoke returns the response parts as an array, and element 0 holds the operation's
        ' return value.
        Dim results() As Object = Me.Invoke("Transfer", New Object() {strXML})
        Return CType(results(0), String)
    End Function

    ''' <summary>
    ''' Starts the same call without blocking. The IAsyncResult it returns must go to EndTransfer to
    ''' get the result.
    ''' </summary>
    Public Function BeginTransfer(ByVal strXML As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("Transfer", New Object() {strXML}, callback, asyncState)
    End Function

    Public Function EndTransfer(ByVal asyncResult As System.IAsyncResult) As String
        ' Waits for the call begun by BeginTransfer if it has not finished yet, then unpacks the
        ' result the same way Transfer does.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0), String)
    End Function
End Class

End Namespace
