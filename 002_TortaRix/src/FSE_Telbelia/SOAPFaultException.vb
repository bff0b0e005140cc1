Namespace FSE_Telbelia

    ''' <summary>
    ''' Detail of the faults the document service declares for its four operations.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/")>  _
    Public Class SOAPFaultException
        Public message As String
    End Class
End Namespace
