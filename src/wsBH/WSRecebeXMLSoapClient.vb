' Gives the program blocking and Task-based calls to the WSRecebeXMLSoap service over WCF. The
' client below is built from configuration or an explicit binding and address, and each operation
' forwards its XmlNode argument to the channel ClientBase creates, returning the service's XmlNode
' reply untouched. A client whose channel has faulted cannot be reused, so a new one is needed
' after an error.
Option Strict On
Option Explicit On

Imports System
Imports System.Diagnostics
Imports System.Xml.Serialization
Imports System.ServiceModel


Namespace wsBH
    
    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these members, so stepping into a call goes
    ''' past this class.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class WSRecebeXMLSoapClient
        Inherits System.ServiceModel.ClientBase(Of ZendaRia.wsBH.WSRecebeXMLSoap)
        Implements ZendaRia.wsBH.WSRecebeXMLSoap
        
        ''' <summary>
        ''' Requires exactly one endpoint for this contract in the configuration file, otherwise
        ''' construction throws.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Keeps the named endpoint's binding but targets remoteAddress, which must be an absolute
        ''' URI.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Builds the client entirely in code, with no configuration entry needed.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Sync call; the thread waits until the reply arrives or the binding's timeout expires.
        ''' </summary>
        Public Function HelloWorld() As String Implements ZendaRia.wsBH.WSRecebeXMLSoap.HelloWorld
            Return MyBase.Channel.HelloWorld
        End Function
        
        Public Function HelloWorldAsync() As System.Threading.Tasks.Task(Of String) Implements ZendaRia.wsBH.WSRecebeXMLSoap.HelloWorldAsync
            Return MyBase.Channel.HelloWorldAsync
        End Function
        
        ''' <summary>
        ''' The node is serialized into the request as is and is not checked on this side.
        ''' </summary>
        Public Function EnviaDocXML(ByVal varXML As System.Xml.XmlNode) As System.Xml.XmlNode Implements ZendaRia.wsBH.WSRecebeXMLSoap.EnviaDocXML
            Return MyBase.Channel.EnviaDocXML(varXML)
        End Function
        
        Public Function EnviaDocXMLAsync(ByVal varXML As System.Xml.XmlNode) As System.Threading.Tasks.Task(Of System.Xml.XmlNode) Implements ZendaRia.wsBH.WSRecebeXMLSoap.EnviaDocXMLAsync
            Return MyBase.Channel.EnviaDocXMLAsync(varXML)
        End Function
        
        Public Function EnviaDocXMLBHACBr(ByVal varXMLMigr As System.Xml.XmlNode) As System.Xml.XmlNode Implements ZendaRia.wsBH.WSRecebeXMLSoap.EnviaDocXMLBHACBr
            Return MyBase.Channel.EnviaDocXMLBHACBr(varXMLMigr)
        End Function
        
        Public Function EnviaDocXMLBHACBrAsync(ByVal varXMLMigr As System.Xml.XmlNode) As System.Threading.Tasks.Task(Of System.Xml.XmlNode) Implements ZendaRia.wsBH.WSRecebeXMLSoap.EnviaDocXMLBHACBrAsync
            Return MyBase.Channel.EnviaDocXMLBHACBrAsync(varXMLMigr)
        End Function
        
        ''' <summary>
        ''' Cancellation and query take the XML document the same way, and their outcome must be
        ''' read from the returned node.
        ''' </summary>
        Public Function CancelDocXML(ByVal varXML As System.Xml.XmlNode) As System.Xml.XmlNode Implements ZendaRia.wsBH.WSRecebeXMLSoap.CancelDocXML
            Return MyBase.Channel.CancelDocXML(varXML)
        End Function
        
        Public Function CancelDocXMLAsync(ByVal varXML As System.Xml.XmlNode) As System.Threading.Tasks.Task(Of System.Xml.XmlNode) Implements ZendaRia.wsBH.WSRecebeXMLSoap.CancelDocXMLAsync
            Return MyBase.Channel.CancelDocXMLAsync(varXML)
        End Function
        
        Public Function ConsultaDocXML(ByVal varXML As System.Xml.XmlNode) As System.Xml.XmlNode Implements ZendaRia.wsBH.WSRecebeXMLSoap.ConsultaDocXML
            Return MyBase.Channel.ConsultaDocXML(varXML)
        End Function
        
        ''' <summary>
        ''' A fault or communication error is raised when the Task is awaited rather than when this
        ''' method returns.
        ''' </summary>
        Public Function ConsultaDocXMLAsync(ByVal varXML As System.Xml.XmlNode) As System.Threading.Tasks.Task(Of System.Xml.XmlNode) Implements ZendaRia.wsBH.WSRecebeXMLSoap.ConsultaDocXMLAsync
            Return MyBase.Channel.ConsultaDocXMLAsync(varXML)
        End Function
    End Class
    
End Namespace
