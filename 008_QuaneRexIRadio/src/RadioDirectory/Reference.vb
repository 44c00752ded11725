' Implements a SOAP client for a radio station directory service, along with the two data classes
' its responses are read into. RadioService inherits SoapHttpClientProtocol. Each directory
' operation has a blocking method that calls Invoke and a Begin/End pair that calls BeginInvoke
' and EndInvoke. Every method packs its arguments into an object array in the same order as its
' parameters. XmlSerializer turns each reply into a String array for genres or a radioStation
' array for station queries, and each station holds a nested radioProvider. The endpoint is fixed
' in the constructor, so every call on an instance goes to that Url unless a caller changes it
' afterwards.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace RadioDirectory
    
    ''' <summary>
    ''' The binding attribute sets the binding name and XML namespace for the SOAP messages this
    ''' proxy sends. DesignerCategory "code" stops the designer from opening the class as a
    ''' component, and DebuggerStepThrough makes the debugger step over these members.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="RadioServicePortBinding", [Namespace]:="http://radio.evvelio.com/")>  _
    Public Class RadioService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Sub New()
            MyBase.New
            ' This default is assigned first so that the environment check below can overwrite it,
            ' because the last assignment to Url is the one that counts.
            Me.Url = "http://www.evvelio.ro:8080/InternetRadio/RadioService"
            ' The setting PRONTO_RADIO_DIRECTORY_URL (environment) points the proxy at another
            ' service, e.g. the local stand-in; without it the default above stays.
            If Not String.IsNullOrEmpty(Environment.GetEnvironmentVariable("PRONTO_RADIO_DIRECTORY_URL")) Then Me.Url = Environment.GetEnvironmentVariable("PRONTO_RADIO_DIRECTORY_URL")
        End Sub
        
        ''' <summary>
        ''' An empty SOAPAction is sent. Literal use with Wrapped style places the parameters,
        ''' unencoded, inside one element named after the operation in the request namespace. The
        ''' reply is read from an unqualified element called "return".
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://radio.evvelio.com/", ResponseNamespace:="http://radio.evvelio.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetGenres() As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> String()
            ' New Object(-1) {} has upper bound -1, so it is an empty array because GetGenres
            ' takes no arguments. Invoke returns the reply's values with the operation's return
            ' value at index 0.
            Dim results() As Object = Me.Invoke("GetGenres", New Object(-1) {})
            ' The cast only succeeds if index 0 holds a String array. Any other type raises an
            ' InvalidCastException here.
            Return CType(results(0),String())
        End Function
        
        ''' <summary>
        ''' Starts the same request without blocking the caller. The callback runs when the reply
        ''' arrives, and asyncState can be read back from the returned IAsyncResult's AsyncState.
        ''' </summary>
        Public Function BeginGetGenres(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetGenres", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndGetGenres(ByVal asyncResult As System.IAsyncResult) As String()
            ' EndInvoke waits until the call started by BeginGetGenres finishes and then throws
            ' any fault it received. Pass it the IAsyncResult from that Begin call, not one from
            ' another operation.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String())
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://radio.evvelio.com/", ResponseNamespace:="http://radio.evvelio.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetStationsWithName(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal name As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal startRow As Integer, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rows As Integer) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> radioStation()
            ' Array order must match the parameter order in the signature, because the serializer
            ' maps values by position. For example, GetStationsWithName("jazz", 20, 10) sends name
            ' "jazz", startRow 20 and rows 10. The proxy passes both numbers through unchanged and
            ' does no range checks, so zero or negative values reach the server as given.
            Dim results() As Object = Me.Invoke("GetStationsWithName", New Object() {name, startRow, rows})
            Return CType(results(0),radioStation())
        End Function
        
        Public Function BeginGetStationsWithName(ByVal name As String, ByVal startRow As Integer, ByVal rows As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Uses the same argument order as the blocking call. Change both together if the
            ' operation's parameters change, or the asynchronous request will send a different
            ' element layout.
            Return Me.BeginInvoke("GetStationsWithName", New Object() {name, startRow, rows}, callback, asyncState)
        End Function
        
        Public Function EndGetStationsWithName(ByVal asyncResult As System.IAsyncResult) As radioStation()
            ' Returns the station array for the call that produced asyncResult, using the same
            ' cast as GetStationsWithName.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),radioStation())
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://radio.evvelio.com/", ResponseNamespace:="http://radio.evvelio.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetStationsByGenre(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal genre As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal startRow As Integer, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rows As Integer) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> radioStation()
            ' Genre goes first here, then the two paging values, matching the GetStationsByGenre
            ' signature above.
            Dim results() As Object = Me.Invoke("GetStationsByGenre", New Object() {genre, startRow, rows})
            Return CType(results(0),radioStation())
        End Function
        
        Public Function BeginGetStationsByGenre(ByVal genre As String, ByVal startRow As Integer, ByVal rows As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Mirrors GetStationsByGenre's array. The callback and state travel separately and are
            ' not part of the SOAP body.
            Return Me.BeginInvoke("GetStationsByGenre", New Object() {genre, startRow, rows}, callback, asyncState)
        End Function
        
        Public Function EndGetStationsByGenre(ByVal asyncResult As System.IAsyncResult) As radioStation()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),radioStation())
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://radio.evvelio.com/", ResponseNamespace:="http://radio.evvelio.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetStations(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal startRow As Integer, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rows As Integer) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> radioStation()
            ' This operation has no filter, so the array holds just the two paging integers.
            Dim results() As Object = Me.Invoke("GetStations", New Object() {startRow, rows})
            Return CType(results(0),radioStation())
        End Function
        
        Public Function BeginGetStations(ByVal startRow As Integer, ByVal rows As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetStations", New Object() {startRow, rows}, callback, asyncState)
        End Function
        
        Public Function EndGetStations(ByVal asyncResult As System.IAsyncResult) As radioStation()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),radioStation())
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://radio.evvelio.com/", ResponseNamespace:="http://radio.evvelio.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetStationsByBitrate(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal bitrate As Integer, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal startRow As Integer, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rows As Integer) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> radioStation()
            ' The Integer bitrate is boxed into the object array along with the paging values. The
            ' serializer writes it as an unqualified bitrate element.
            Dim results() As Object = Me.Invoke("GetStationsByBitrate", New Object() {bitrate, startRow, rows})
            Return CType(results(0),radioStation())
        End Function
        
        Public Function BeginGetStationsByBitrate(ByVal bitrate As Integer, ByVal startRow As Integer, ByVal rows As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetStationsByBitrate", New Object() {bitrate, startRow, rows}, callback, asyncState)
        End Function
        
        Public Function EndGetStationsByBitrate(ByVal asyncResult As System.IAsyncResult) As radioStation()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),radioStation())
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://radio.evvelio.com/", ResponseNamespace:="http://radio.evvelio.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetStationsWithNameByBitrateAndGenre(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal name As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal genre As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal bitrate As Integer, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal startRow As Integer, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rows As Integer) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> radioStation()
            ' This is the longest call, with five values in order name, genre, bitrate, startRow,
            ' rows. Swapping name and genre would still compile, because both are strings, but the
            ' server would get the wrong filters.
            Dim results() As Object = Me.Invoke("GetStationsWithNameByBitrateAndGenre", New Object() {name, genre, bitrate, startRow, rows})
            Return CType(results(0),radioStation())
        End Function
        
        Public Function BeginGetStationsWithNameByBitrateAndGenre(ByVal name As String, ByVal genre As String, ByVal bitrate As Integer, ByVal startRow As Integer, ByVal rows As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Keep this array identical in order to the one in
            ' GetStationsWithNameByBitrateAndGenre.
            Return Me.BeginInvoke("GetStationsWithNameByBitrateAndGenre", New Object() {name, genre, bitrate, startRow, rows}, callback, asyncState)
        End Function
        
        Public Function EndGetStationsWithNameByBitrateAndGenre(ByVal asyncResult As System.IAsyncResult) As radioStation()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),radioStation())
        End Function
    End Class
    
    ''' <summary>
    ''' Holds one station entry as it appears in a reply. Each property maps to an unqualified child
    ''' element in the given namespace, and no setter validates or converts its value.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://radio.evvelio.com/"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class radioStation
        
        ''' <summary>
        ''' If the reply has no bitrate element, this keeps the Integer default of 0, so a missing
        ''' bitrate cannot be told apart from a zero one.
        ''' </summary>
        Private bitrateField As Integer
        
        Private encodingField As String
        
        Private genreField As String
        
        Private nameField As String
        
        ''' <summary>
        ''' Despite its name, this field holds a whole radioProvider object read from the providerID
        ''' element, not a numeric key.
        ''' </summary>
        Private providerIDField As radioProvider
        
        Private urlField As String
        
        <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New()
            MyBase.New
        End Sub
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property bitrate() As Integer
            Get
                Return Me.bitrateField
            End Get
            Set
                Me.bitrateField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property encoding() As String
            Get
                Return Me.encodingField
            End Get
            Set
                Me.encodingField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property genre() As String
            Get
                Return Me.genreField
            End Get
            Set
                Me.genreField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property providerID() As radioProvider
            Get
                Return Me.providerIDField
            End Get
            Set
                Me.providerIDField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property url() As String
            Get
                Return Me.urlField
            End Get
            Set
                Me.urlField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Describes the provider nested inside each station entry. Its id is paired with a presence
    ''' flag so that callers can tell a missing id from one equal to zero.
    ''' </summary>
    <System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://radio.evvelio.com/")>  _
    Public Class radioProvider
        
        ''' <summary>
        ''' Defaults to 0 when the element is absent. Check idSpecified before trusting a 0 here.
        ''' </summary>
        Private idField As Integer
        
        ''' <summary>
        ''' XmlSerializer's Specified pattern links this flag to id by name. When serializing, id is
        ''' written only if the flag is True, and when deserializing the flag is set True if the id
        ''' element was present.
        ''' </summary>
        Private idFieldSpecified As Boolean
        
        Private nameField As String
        
        <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New()
            MyBase.New
        End Sub
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property id() As Integer
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
        
        ''' <summary>
        ''' XmlIgnore keeps the flag out of the XML itself. The serializer uses it only to decide
        ''' whether the id element is present.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property idSpecified() As Boolean
            Get
                Return Me.idFieldSpecified
            End Get
            Set
                Me.idFieldSpecified = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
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
