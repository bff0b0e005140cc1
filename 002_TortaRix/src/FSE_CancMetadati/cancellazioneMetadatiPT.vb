' Declares the WCF client contract for one remote metadata-cancellation operation, offered as a
' blocking call and as a Task-returning call. Clients built on it send a
' cancellazioneMetadatiRequest and get back a cancellazioneMetadatiResponse, and ConfigurationName
' links the contract to an endpoint in configuration.
Imports System.ServiceModel


Namespace FSE_CancMetadati
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://cancellazionemetadati.wsdl.fse.ini.finanze.it", ConfigurationName:="FSE_CancMetadati.cancellazioneMetadatiPT")>  _
    Public Interface cancellazioneMetadatiPT
        
        ''' <summary>
        ''' XmlSerializerFormat makes WCF serialize the messages and SOAP faults with XmlSerializer.
        ''' ReplyAction "*" accepts any reply action header.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://cancellazionemetadati.wsdl.fse.ini.finanze.it/CancellazioneMetadati", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function cancellazioneMetadati(ByVal request As Global.TortaRix.FSE_CancMetadati.cancellazioneMetadatiRequest) As Global.TortaRix.FSE_CancMetadati.cancellazioneMetadatiResponse
        
        ''' <summary>
        ''' This method uses the same Action as the blocking method, so WCF treats the pair as one
        ''' operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://cancellazionemetadati.wsdl.fse.ini.finanze.it/CancellazioneMetadati", ReplyAction:="*")>  _
        Function cancellazioneMetadatiAsync(ByVal request As Global.TortaRix.FSE_CancMetadati.cancellazioneMetadatiRequest) As System.Threading.Tasks.Task(Of Global.TortaRix.FSE_CancMetadati.cancellazioneMetadatiResponse)
    End Interface
    
End Namespace
