' Declares the WCF client contract for one remote metadata-communication operation, offered as a
' blocking call and as a Task-returning call. Clients built on it send a
' comunicazioneMetadatiRequest and get back a comunicazioneMetadatiResponse, and ConfigurationName
' links the contract to an endpoint in configuration.
Imports System.ServiceModel


Namespace FSE_ComMetadati
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://comunicazionemetadati.wsdl.fse.ini.finanze.it", ConfigurationName:="FSE_ComMetadati.comunicazioneMetadatiPT")>  _
    Public Interface comunicazioneMetadatiPT
        
        ''' <summary>
        ''' XmlSerializerFormat makes WCF serialize the messages and SOAP faults with XmlSerializer.
        ''' ReplyAction "*" accepts any reply action header.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://comunicazionemetadati.wsdl.fse.ini.finanze.it/ComunicazioneMetadati", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function comunicazioneMetadati(ByVal request As Global.TortaRix.FSE_ComMetadati.comunicazioneMetadatiRequest) As Global.TortaRix.FSE_ComMetadati.comunicazioneMetadatiResponse
        
        ''' <summary>
        ''' This method uses the same Action as the blocking method, so WCF treats the pair as one
        ''' operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://comunicazionemetadati.wsdl.fse.ini.finanze.it/ComunicazioneMetadati", ReplyAction:="*")>  _
        Function comunicazioneMetadatiAsync(ByVal request As Global.TortaRix.FSE_ComMetadati.comunicazioneMetadatiRequest) As System.Threading.Tasks.Task(Of Global.TortaRix.FSE_ComMetadati.comunicazioneMetadatiResponse)
    End Interface
    
End Namespace
