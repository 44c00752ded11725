' SOAP client proxy for a remote translation service, plus the provider record that its provider
' query returns. Each operation has a blocking form and a Begin/End pair. The blocking form calls
' Invoke and casts the first element of the result array. Begin starts the same call through
' BeginInvoke, and End takes its IAsyncResult and unwraps the result the same way. Calls are
' document/literal wrapped with qualified elements, so parameter names become XML element names
' and must match the service.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace EVVELIOTranslator

    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="APIPortBinding", [Namespace]:="http://pronto.evvelio.com/")>  _
    Public Class API
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' The endpoint is chosen only here. The environment variable is read once per instance, an
        ''' empty value counts as unset, and changing the variable later does not affect proxies
        ''' that already exist.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = "https://translator.example:8443/ProntoTranslator/API"
            ' The setting PRONTO_TRANSLATOR_URL (environment) points the proxy at another
            ' service, e.g. the local stand-in; without it the default above stays.
            If Not String.IsNullOrEmpty(Environment.GetEnvironmentVariable("PRONTO_TRANSLATOR_URL")) Then Me.Url = Environment.GetEnvironmentVariable("PRONTO_TRANSLATOR_URL")
        End Sub

        ''' <summary>
        ''' The name passed to Invoke must equal this method's name, because the base class finds
        ''' the attributed method by that name to learn how to serialize. The empty first argument
        ''' sends an empty SOAPAction.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://pronto.evvelio.com/", ResponseNamespace:="http://pronto.evvelio.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetProviders(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> ByVal userToken As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> provider()
            ' The wrapped response carries one "return" element, so its value is always at index
            ' 0. A SOAP fault from the service is raised here as a SoapException rather than
            ' returned.
            Dim results() As Object = Me.Invoke("GetProviders", New Object() {userToken})
            Return CType(results(0),provider())
        End Function

        ''' <summary>
        ''' The call starts without blocking, and the callback runs when it completes. The returned
        ''' IAsyncResult must be passed to EndGetProviders, which waits if the call is still running
        ''' and rethrows any failure.
        ''' </summary>
        Public Function BeginGetProviders(ByVal userToken As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetProviders", New Object() {userToken}, callback, asyncState)
        End Function

        Public Function EndGetProviders(ByVal asyncResult As System.IAsyncResult) As provider()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),provider())
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://pronto.evvelio.com/", ResponseNamespace:="http://pronto.evvelio.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TranslateTo(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> ByVal userToken As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> ByVal text As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> ByVal toLang As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> String
            Dim results() As Object = Me.Invoke("TranslateTo", New Object() {userToken, text, toLang})
            Return CType(results(0),String)
        End Function

        Public Function BeginTranslateTo(ByVal userToken As String, ByVal text As String, ByVal toLang As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("TranslateTo", New Object() {userToken, text, toLang}, callback, asyncState)
        End Function

        Public Function EndTranslateTo(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://pronto.evvelio.com/", ResponseNamespace:="http://pronto.evvelio.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TranslateFromTo(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> ByVal userToken As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> ByVal text As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> ByVal fromLang As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> ByVal toLang As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> String
            Dim results() As Object = Me.Invoke("TranslateFromTo", New Object() {userToken, text, fromLang, toLang})
            Return CType(results(0),String)
        End Function

        Public Function BeginTranslateFromTo(ByVal userToken As String, ByVal text As String, ByVal fromLang As String, ByVal toLang As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("TranslateFromTo", New Object() {userToken, text, fromLang, toLang}, callback, asyncState)
        End Function

        Public Function EndTranslateFromTo(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://pronto.evvelio.com/")>  _
    Public Class provider

        ''' <summary>
        ''' One entry per language code reported by the service for this provider.
        ''' TranslationProvider turns each entry into a Language.
        ''' </summary>
        Private languagesField() As String

        Private nameField As String

        <System.Xml.Serialization.XmlElementAttribute("languages", Form:=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable:=true)>  _
        Public Property languages() As String()
            Get
                Return Me.languagesField
            End Get
            Set
                Me.languagesField = value
            End Set
        End Property

        ''' <summary>
        ''' Provider display name, which TranslationProvider.ToString returns for list controls.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)>  _
        Public Property name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
    End Class
End Namespace
