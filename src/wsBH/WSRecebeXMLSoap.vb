' Declares the client-side WCF contract for a second SOAP service, configured as
' wsBH.WSRecebeXMLSoap. Each operation has a blocking and a Task-returning form that share one
' Action. HelloWorld returns a String. Every other operation sends one XmlNode and gets one
' XmlNode back, leaving construction of the request document and parsing of the reply to the
' caller.
Namespace wsBH
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    <System.ServiceModel.ServiceContractAttribute(ConfigurationName:="wsBH.WSRecebeXMLSoap")>  _
    Public Interface WSRecebeXMLSoap
        
        ''' <summary>
        ''' HelloWorld takes no input and returns text, so calling it exercises the endpoint and
        ''' binding without any document.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/HelloWorld", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function HelloWorld() As String
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/HelloWorld", ReplyAction:="*")>  _
        Function HelloWorldAsync() As System.Threading.Tasks.Task(Of String)
        
        ''' <summary>
        ''' EnviaDocXML and EnviaDocXMLBHACBr differ in Action and in parameter name, varXML versus
        ''' varXMLMigr. The parameter name becomes the body element that wraps the node sent.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/EnviaDocXML", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function EnviaDocXML(ByVal varXML As System.Xml.XmlNode) As System.Xml.XmlNode
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/EnviaDocXML", ReplyAction:="*")>  _
        Function EnviaDocXMLAsync(ByVal varXML As System.Xml.XmlNode) As System.Threading.Tasks.Task(Of System.Xml.XmlNode)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/EnviaDocXMLBHACBr", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function EnviaDocXMLBHACBr(ByVal varXMLMigr As System.Xml.XmlNode) As System.Xml.XmlNode
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/EnviaDocXMLBHACBr", ReplyAction:="*")>  _
        Function EnviaDocXMLBHACBrAsync(ByVal varXMLMigr As System.Xml.XmlNode) As System.Threading.Tasks.Task(Of System.Xml.XmlNode)
        
        ''' <summary>
        ''' CancelDocXML and ConsultaDocXML have the same XmlNode-in, XmlNode-out shape. Only the
        ''' Action header tells the service which of the two to run.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/CancelDocXML", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function CancelDocXML(ByVal varXML As System.Xml.XmlNode) As System.Xml.XmlNode
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/CancelDocXML", ReplyAction:="*")>  _
        Function CancelDocXMLAsync(ByVal varXML As System.Xml.XmlNode) As System.Threading.Tasks.Task(Of System.Xml.XmlNode)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ConsultaDocXML", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function ConsultaDocXML(ByVal varXML As System.Xml.XmlNode) As System.Xml.XmlNode
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ConsultaDocXML", ReplyAction:="*")>  _
        Function ConsultaDocXMLAsync(ByVal varXML As System.Xml.XmlNode) As System.Threading.Tasks.Task(Of System.Xml.XmlNode)
        
    End Interface
    
End Namespace
