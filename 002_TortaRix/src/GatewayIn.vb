Imports System.Windows.Forms

''' <summary>
''' Success reply from the invoice gateway; every field is a plain string, Nothing until set,
''' with no checks.
''' </summary>
Public Class OKResponse
    ''' <summary>
    ''' Log Id Field
    ''' </summary>
    Public Property traceID As String
    ''' <summary>
    ''' Span Id Field
    ''' </summary>
    Public Property spanId As String
    ''' <summary>
    ''' Internal/technical field.
    ''' Corresponds to Invoice ID.
    ''' </summary>
    Public Property workflowInstanceId As String
    ''' <summary>
    ''' Text information.
    ''' </summary>
    Public Property warning As String
    ''' <summary>
    ''' Internal/technical field.
    ''' <para>Not used today.</para>
    ''' </summary>
    Public Property Govway_id As String
End Class
''' <summary>
''' <para>RFC 7807 structure to send error messages.</para>
''' </summary>
Public Class ProblemDetails

    ''' <summary>
    ''' Besides the RFC 7807 members, traceID, spanId, workflowInstanceId and Govway_id are
    ''' extension fields; RFC 7807 instance has no field here.
    ''' </summary>
    Private _traceID As String
    Private _spanId As String
    Private _workflowInstanceId As String
    Private _Type As String
    Private _Title As String
    Private _Detail As String
    ''' <summary>
    ''' Stays 0 until set, so 0 means no status was given, not an HTTP code.
    ''' </summary>
    Private _Status As Integer
    Private _Govway_id As String

    ''' <summary>
    ''' Parameterless, so an instance can be made empty and filled through the setters.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Object log tracing
    ''' </summary>
    Public Property traceID As String
        Get
            Return _traceID
        End Get
        Set(value As String)
            _traceID = value
        End Set
    End Property
    ''' <summary>
    ''' Object log tracing
    ''' </summary>
    Public Property spanId As String
        Get
            Return _spanId
        End Get
        Set(value As String)
            _spanId = value
        End Set
    End Property
    ''' <summary>
    ''' Internal/technical field.
    ''' Corresponds to Invoice ID.
    ''' </summary>
    Public Property workflowInstanceId As String
        Get
            Return _workflowInstanceId
        End Get
        Set(value As String)
            _workflowInstanceId = value
        End Set
    End Property
    ''' <summary>
    ''' Required field.
    ''' <para>Object codification.</para>
    ''' <para>Web address.</para>
    ''' </summary>
    Public Property Type As String
        Get
            ' Under RFC 7807 an absent type means about:blank; this getter returns Nothing in
            ' that case, not that value.
            Return _Type
        End Get
        Set(value As String)
            _Type = value
        End Set
    End Property
    ''' <summary>
    ''' Error title.
    ''' </summary>
    Public Property Title As String
        Get
            Return _Title
        End Get
        Set(value As String)
            _Title = value
        End Set
    End Property
    ''' <summary>
    ''' Human readable Error Message Description reflecting the specific occurrence of the error.
    ''' </summary>
    Public Property Detail As String
        Get
            Return _Detail
        End Get
        Set(value As String)
            _Detail = value
        End Set
    End Property
    ''' <summary>
    ''' Http Return code.
    ''' </summary>
    Public Property Status As Integer
        Get
            ' Under RFC 7807 this mirrors the HTTP status of the reply that carried it.
            Return _Status
        End Get
        Set(value As Integer)
            _Status = value
        End Set
    End Property
    ''' <summary>
    ''' Internal/technical field.
    ''' <para>Not used today.</para>
    ''' </summary>
    Public Property Govway_id As String
        Get
            Return _Govway_id
        End Get
        Set(value As String)
            _Govway_id = value
        End Set
    End Property

End Class
