' Declares the client-side WCF contract for a SOAP service, registered under the configuration
' name CalsaRex.CalsaRexSoap. A channel factory or generated client turns this contract into
' calls. Each operation appears twice: once as a blocking member and once as a Task-returning
' member. Both members of a pair carry the same Action, so they address one SOAP operation.
' Messages are serialized with XmlSerializer. Several operations exchange raw XmlNode values,
' which leaves building the request XML and reading the reply XML to the caller.
Namespace CalsaRex
    
    ''' <summary>
    ''' GeneratedCode marks the interface as tool-produced code, and code-analysis tools use that
    ''' mark to skip these declarations.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    <System.ServiceModel.ServiceContractAttribute(ConfigurationName:="CalsaRex.CalsaRexSoap")>  _
    Public Interface CalsaRexSoap
        
        ''' <summary>
        ''' The Action URI is sent as the SOAP action of the request and must be the one the service
        ''' expects for this operation. SupportFaults makes XmlSerializer handle faults declared for
        ''' the operation as well as normal messages.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ZeraVariaveisEsperando", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function ZeraVariaveisEsperando() As String
        
        ''' <summary>
        ''' This Task form repeats the Action of the blocking member above, so WCF treats the two as
        ''' one operation and sends the same message whether the caller blocks or awaits.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ZeraVariaveisEsperando", ReplyAction:="*")>  _
        Function ZeraVariaveisEsperandoAsync() As System.Threading.Tasks.Task(Of String)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/MostraVariaveisEsperando", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function MostraVariaveisEsperando() As String
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/MostraVariaveisEsperando", ReplyAction:="*")>  _
        Function MostraVariaveisEsperandoAsync() As System.Threading.Tasks.Task(Of String)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/HelloWorld_EnvioNFCe", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function HelloWorld_EnvioNFCe() As String
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/HelloWorld_EnvioNFCe", ReplyAction:="*")>  _
        Function HelloWorld_EnvioNFCeAsync() As System.Threading.Tasks.Task(Of String)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/TestarEspera", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function TestarEspera() As String
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/TestarEspera", ReplyAction:="*")>  _
        Function TestarEsperaAsync() As System.Threading.Tasks.Task(Of String)
        
        ''' <summary>
        ''' A Sub still maps to a request-reply operation, because it is not marked one-way. The
        ''' caller therefore waits for the reply, and service faults reach it. For the same reason
        ''' the Async twin returns a plain Task rather than nothing.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Recebe_Log", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Sub Recebe_Log(ByVal varCNPJ As String, ByVal varLogTXT As String)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Recebe_Log", ReplyAction:="*")>  _
        Function Recebe_LogAsync(ByVal varCNPJ As String, ByVal varLogTXT As String) As System.Threading.Tasks.Task
        
        ''' <summary>
        ''' ConsultaCEP and ConsultaCEPxml take the same single string. This one returns the reply
        ''' as a String, while the xml variant returns it as an XmlNode the caller must navigate.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ConsultaCEP", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function ConsultaCEP(ByVal varCEP As String) As String
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ConsultaCEP", ReplyAction:="*")>  _
        Function ConsultaCEPAsync(ByVal varCEP As String) As System.Threading.Tasks.Task(Of String)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ConsultaCEPxml", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function ConsultaCEPxml(ByVal varCEP As String) As System.Xml.XmlNode
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ConsultaCEPxml", ReplyAction:="*")>  _
        Function ConsultaCEPxmlAsync(ByVal varCEP As String) As System.Threading.Tasks.Task(Of System.Xml.XmlNode)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ConsultaNFe_Chave", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function ConsultaNFe_Chave(ByVal varChave As String) As System.Xml.XmlNode
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ConsultaNFe_Chave", ReplyAction:="*")>  _
        Function ConsultaNFe_ChaveAsync(ByVal varChave As String) As System.Threading.Tasks.Task(Of System.Xml.XmlNode)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/DFe_XML", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function DFe_XML(ByVal varChave As String) As System.Xml.XmlNode
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/DFe_XML", ReplyAction:="*")>  _
        Function DFe_XMLAsync(ByVal varChave As String) As System.Threading.Tasks.Task(Of System.Xml.XmlNode)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/CancelaNFe_Chave", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function CancelaNFe_Chave(ByVal varChave As String) As System.Xml.XmlNode
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/CancelaNFe_Chave", ReplyAction:="*")>  _
        Function CancelaNFe_ChaveAsync(ByVal varChave As String) As System.Threading.Tasks.Task(Of System.Xml.XmlNode)
        
        ''' <summary>
        ''' With XmlSerializer, the parameter name (here varXMLMigr) becomes the element name in the
        ''' SOAP body. It must match what the service expects and cannot be renamed freely.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/EnviaDocXMLPNACBr", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function EnviaDocXMLPNACBr(ByVal varXMLMigr As System.Xml.XmlNode) As System.Xml.XmlNode
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/EnviaDocXMLPNACBr", ReplyAction:="*")>  _
        Function EnviaDocXMLPNACBrAsync(ByVal varXMLMigr As System.Xml.XmlNode) As System.Threading.Tasks.Task(Of System.Xml.XmlNode)
        
        ''' <summary>
        ''' Both strings are sent in declared order, varINIACBr first and varCNPJEmitente second.
        ''' Their names and order fix the element names and order in the request body.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/CriarEnviarNFe", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function CriarEnviarNFe(ByVal varINIACBr As String, ByVal varCNPJEmitente As String) As System.Xml.XmlNode
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/CriarEnviarNFe", ReplyAction:="*")>  _
        Function CriarEnviarNFeAsync(ByVal varINIACBr As String, ByVal varCNPJEmitente As String) As System.Threading.Tasks.Task(Of System.Xml.XmlNode)
        
    End Interface
    
End Namespace
