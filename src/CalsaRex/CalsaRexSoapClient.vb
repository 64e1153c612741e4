' Exposes the CalsaRex SOAP operations to the program as ordinary method calls through WCF. The
' class below is built from a configured or a supplied endpoint, and ClientBase creates the
' channel for the CalsaRexSoap contract that every operation hands its arguments to. Each
' operation comes as a blocking call and an Async twin over the same contract method. String
' arguments such as CEP, CNPJ and keys go out unchecked, so any validation belongs to the caller
' or the service.
Option Strict On
Option Explicit On

Imports System
Imports System.Diagnostics
Imports System.Xml.Serialization
Imports System.ServiceModel


Namespace CalsaRex
    
    ''' <summary>
    ''' Client for the CalsaRexSoap contract. Each method only forwards to the channel with no local
    ''' logic. Sync calls block until the reply arrives, and Async calls return a Task. After a
    ''' fault the client cannot be reused, so create a new one.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class CalsaRexSoapClient
        Inherits System.ServiceModel.ClientBase(Of ZendaRia.CalsaRex.CalsaRexSoap)
        Implements ZendaRia.CalsaRex.CalsaRexSoap
        
        ''' <summary>
        ''' Reads the one endpoint declared for this contract in the application configuration; if
        ''' none or several are declared, WCF throws when the client is built.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Selects the configured endpoint whose name equals endpointConfigurationName; an unknown
        ''' name makes construction fail.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Uses the binding of the named endpoint but sends to remoteAddress instead of its
        ''' configured address; the string must be an absolute URI.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Same as the string overload, with the address already parsed into an EndpointAddress.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Needs no configuration entry at all, since binding and address both come from the
        ''' caller.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Blocks the calling thread until the reply arrives or the binding's timeout expires; on a
        ''' form's thread the window stops redrawing meanwhile.
        ''' </summary>
        Public Function ZeraVariaveisEsperando() As String Implements ZendaRia.CalsaRex.CalsaRexSoap.ZeraVariaveisEsperando
            Return MyBase.Channel.ZeraVariaveisEsperando
        End Function
        
        ''' <summary>
        ''' Returns at once; a communication error or SOAP fault shows up when the Task is awaited.
        ''' </summary>
        Public Function ZeraVariaveisEsperandoAsync() As System.Threading.Tasks.Task(Of String) Implements ZendaRia.CalsaRex.CalsaRexSoap.ZeraVariaveisEsperandoAsync
            Return MyBase.Channel.ZeraVariaveisEsperandoAsync
        End Function
        
        Public Function MostraVariaveisEsperando() As String Implements ZendaRia.CalsaRex.CalsaRexSoap.MostraVariaveisEsperando
            Return MyBase.Channel.MostraVariaveisEsperando
        End Function
        
        Public Function MostraVariaveisEsperandoAsync() As System.Threading.Tasks.Task(Of String) Implements ZendaRia.CalsaRex.CalsaRexSoap.MostraVariaveisEsperandoAsync
            Return MyBase.Channel.MostraVariaveisEsperandoAsync
        End Function
        
        Public Function HelloWorld_EnvioNFCe() As String Implements ZendaRia.CalsaRex.CalsaRexSoap.HelloWorld_EnvioNFCe
            Return MyBase.Channel.HelloWorld_EnvioNFCe
        End Function
        
        Public Function HelloWorld_EnvioNFCeAsync() As System.Threading.Tasks.Task(Of String) Implements ZendaRia.CalsaRex.CalsaRexSoap.HelloWorld_EnvioNFCeAsync
            Return MyBase.Channel.HelloWorld_EnvioNFCeAsync
        End Function
        
        Public Function TestarEspera() As String Implements ZendaRia.CalsaRex.CalsaRexSoap.TestarEspera
            Return MyBase.Channel.TestarEspera
        End Function
        
        Public Function TestarEsperaAsync() As System.Threading.Tasks.Task(Of String) Implements ZendaRia.CalsaRex.CalsaRexSoap.TestarEsperaAsync
            Return MyBase.Channel.TestarEsperaAsync
        End Function
        
        ''' <summary>
        ''' Has no reply value, so the only signal the caller gets is an exception from the channel.
        ''' </summary>
        Public Sub Recebe_Log(ByVal varCNPJ As String, ByVal varLogTXT As String) Implements ZendaRia.CalsaRex.CalsaRexSoap.Recebe_Log
            MyBase.Channel.Recebe_Log(varCNPJ, varLogTXT)
        End Sub
        
        ''' <summary>
        ''' Await the plain Task to observe completion or an error, since it carries no result.
        ''' </summary>
        Public Function Recebe_LogAsync(ByVal varCNPJ As String, ByVal varLogTXT As String) As System.Threading.Tasks.Task Implements ZendaRia.CalsaRex.CalsaRexSoap.Recebe_LogAsync
            Return MyBase.Channel.Recebe_LogAsync(varCNPJ, varLogTXT)
        End Function
        
        Public Function ConsultaCEP(ByVal varCEP As String) As String Implements ZendaRia.CalsaRex.CalsaRexSoap.ConsultaCEP
            Return MyBase.Channel.ConsultaCEP(varCEP)
        End Function
        
        Public Function ConsultaCEPAsync(ByVal varCEP As String) As System.Threading.Tasks.Task(Of String) Implements ZendaRia.CalsaRex.CalsaRexSoap.ConsultaCEPAsync
            Return MyBase.Channel.ConsultaCEPAsync(varCEP)
        End Function
        
        ''' <summary>
        ''' Takes the same CEP argument as ConsultaCEP but hands back the reply as an XmlNode, which
        ''' the caller must navigate itself.
        ''' </summary>
        Public Function ConsultaCEPxml(ByVal varCEP As String) As System.Xml.XmlNode Implements ZendaRia.CalsaRex.CalsaRexSoap.ConsultaCEPxml
            Return MyBase.Channel.ConsultaCEPxml(varCEP)
        End Function
        
        Public Function ConsultaCEPxmlAsync(ByVal varCEP As String) As System.Threading.Tasks.Task(Of System.Xml.XmlNode) Implements ZendaRia.CalsaRex.CalsaRexSoap.ConsultaCEPxmlAsync
            Return MyBase.Channel.ConsultaCEPxmlAsync(varCEP)
        End Function
        
        ''' <summary>
        ''' The key is sent as given, with no length or digit check on this side.
        ''' </summary>
        Public Function ConsultaNFe_Chave(ByVal varChave As String) As System.Xml.XmlNode Implements ZendaRia.CalsaRex.CalsaRexSoap.ConsultaNFe_Chave
            Return MyBase.Channel.ConsultaNFe_Chave(varChave)
        End Function
        
        Public Function ConsultaNFe_ChaveAsync(ByVal varChave As String) As System.Threading.Tasks.Task(Of System.Xml.XmlNode) Implements ZendaRia.CalsaRex.CalsaRexSoap.ConsultaNFe_ChaveAsync
            Return MyBase.Channel.ConsultaNFe_ChaveAsync(varChave)
        End Function
        
        Public Function DFe_XML(ByVal varChave As String) As System.Xml.XmlNode Implements ZendaRia.CalsaRex.CalsaRexSoap.DFe_XML
            Return MyBase.Channel.DFe_XML(varChave)
        End Function
        
        Public Function DFe_XMLAsync(ByVal varChave As String) As System.Threading.Tasks.Task(Of System.Xml.XmlNode) Implements ZendaRia.CalsaRex.CalsaRexSoap.DFe_XMLAsync
            Return MyBase.Channel.DFe_XMLAsync(varChave)
        End Function
        
        ''' <summary>
        ''' Returns the service's XML reply, and the caller has to read the outcome from that node.
        ''' </summary>
        Public Function CancelaNFe_Chave(ByVal varChave As String) As System.Xml.XmlNode Implements ZendaRia.CalsaRex.CalsaRexSoap.CancelaNFe_Chave
            Return MyBase.Channel.CancelaNFe_Chave(varChave)
        End Function
        
        Public Function CancelaNFe_ChaveAsync(ByVal varChave As String) As System.Threading.Tasks.Task(Of System.Xml.XmlNode) Implements ZendaRia.CalsaRex.CalsaRexSoap.CancelaNFe_ChaveAsync
            Return MyBase.Channel.CancelaNFe_ChaveAsync(varChave)
        End Function
        
        ''' <summary>
        ''' The XmlNode is serialized into the request body as is, so it must already hold the
        ''' document the service expects.
        ''' </summary>
        Public Function EnviaDocXMLPNACBr(ByVal varXMLMigr As System.Xml.XmlNode) As System.Xml.XmlNode Implements ZendaRia.CalsaRex.CalsaRexSoap.EnviaDocXMLPNACBr
            Return MyBase.Channel.EnviaDocXMLPNACBr(varXMLMigr)
        End Function
        
        Public Function EnviaDocXMLPNACBrAsync(ByVal varXMLMigr As System.Xml.XmlNode) As System.Threading.Tasks.Task(Of System.Xml.XmlNode) Implements ZendaRia.CalsaRex.CalsaRexSoap.EnviaDocXMLPNACBrAsync
            Return MyBase.Channel.EnviaDocXMLPNACBrAsync(varXMLMigr)
        End Function
        
        ''' <summary>
        ''' Both strings, the INI text and the emitter CNPJ, go out unchanged, and the reply comes
        ''' back as an XmlNode.
        ''' </summary>
        Public Function CriarEnviarNFe(ByVal varINIACBr As String, ByVal varCNPJEmitente As String) As System.Xml.XmlNode Implements ZendaRia.CalsaRex.CalsaRexSoap.CriarEnviarNFe
            Return MyBase.Channel.CriarEnviarNFe(varINIACBr, varCNPJEmitente)
        End Function
        
        ''' <summary>
        ''' Async form of CriarEnviarNFe; the same two strings are sent and the Task yields the
        ''' XmlNode.
        ''' </summary>
        Public Function CriarEnviarNFeAsync(ByVal varINIACBr As String, ByVal varCNPJEmitente As String) As System.Threading.Tasks.Task(Of System.Xml.XmlNode) Implements ZendaRia.CalsaRex.CalsaRexSoap.CriarEnviarNFeAsync
            Return MyBase.Channel.CriarEnviarNFeAsync(varINIACBr, varCNPJEmitente)
        End Function
    End Class
    
End Namespace
