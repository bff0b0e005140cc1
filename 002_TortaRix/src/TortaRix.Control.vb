' Makes this user control report focus and validation events when hosted through interop. The
' window procedure turns focus messages and clicks on child controls into Enter events, and
' disposes the control when its native window is destroyed. Each child control added is wired to
' ValidationHandler. That handler raises Leave and then the Validating/Validated pair once focus
' has left the whole control. The class also holds per-instance state such as a certificate,
' document identifiers and lists of exams and dates.
Imports System.ComponentModel
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Permissions

Partial Public Class TortaRix
    Inherits System.Windows.Forms.UserControl

    ' ^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^  DMAC - FSE ^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^

    Private m_SSL_Cert As New X509Certificate2()
    ''' <summary>
    ''' The bound 0 gives a one-element array whose only index is 0.
    ''' </summary>
    Private m_FSE_IdentificativoDocumento(0) As String

    Private m_FSE_RiferimentoDocPrescr As New List(Of String)
    Private m_FSE_datiAssertion As New DatiAssertion()

    Private Client As New Eu.Dedalus.X1V1Gateway.X1V1GatewayClientBase
    Private XdsClient As New Eu.Dedalus.X1V1Gateway.X1V1XDSbManager
    Private m_cda_Author As New Eu.Dedalus.X1V1Gateway.XDSbAuthor
    Private m_cda_inFulfillmentOf As New List(Of String)
    Private m_Esami As New List(Of cdaEsame)
    Private m_DatePrelievi As New List(Of String)
    Private m_wacom_usbDevices As New wgssSTU.UsbDevices
    Private m_ZCS_dataPrescrizione As New List(Of String)

    Public Delegate Sub ClickEventHandler()
    Public Delegate Sub DblClickEventHandler()

    Public Sub New()
        InitializeComponent()

        PDF_PasswordEnabled = True

        'Raise the Load event
        OnCreateControl()
    End Sub

    ''' <summary>
    ''' LinkDemand makes immediate callers hold unmanaged-code permission.
    ''' </summary>
    <SecurityPermission(SecurityAction.LinkDemand, Flags:=SecurityPermissionFlag.UnmanagedCode)>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Const WM_SETFOCUS As Integer = &H7
        Const WM_PARENTNOTIFY As Integer = &H210
        Const WM_DESTROY As Integer = &H2
        Const WM_LBUTTONDOWN As Integer = &H201
        Const WM_RBUTTONDOWN As Integer = &H204

        If m.Msg = WM_SETFOCUS Then
            Me.OnEnter(New EventArgs())
        ElseIf m.Msg = WM_PARENTNOTIFY AndAlso (m.WParam.ToInt32() = WM_LBUTTONDOWN OrElse m.WParam.ToInt32() = WM_RBUTTONDOWN) Then
            ' A left or right click on a child reaches the parent as WM_PARENTNOTIFY with the
            ' button message in WParam; Enter is raised only if focus is not already inside, so it
            ' is not repeated.
            If Not Me.ContainsFocus Then
                Me.OnEnter(New EventArgs())
            End If
        ElseIf m.Msg = WM_DESTROY AndAlso Not Me.IsDisposed AndAlso Not Me.Disposing Then
            ' The IsDisposed and Disposing checks stop Dispose from re-entering while disposal is
            ' already under way.
            Dispose()
        End If

        ' Every message, handled above or not, still reaches the base procedure.
        MyBase.WndProc(m)
    End Sub

    Private Sub InteropUserControl_ControlAdded(sender As Object, e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlAdded
        'Attach the validation handler to every child control
        ActiveXControlHelpers.WireUpHandlers(e.Control, AddressOf ValidationHandler)
    End Sub

    Friend Sub ValidationHandler(sender As Object, e As System.EventArgs)
        ' Focus moving between child controls is ignored; Leave and validation run only once focus
        ' is outside this control.
        If Me.ContainsFocus Then Return

        Me.OnLeave(e)

        If Me.CausesValidation Then
            Dim validationArgs As New CancelEventArgs()
            Me.OnValidating(validationArgs)

            ' A cancelled Validating returns focus to the active child and skips Validated.
            If validationArgs.Cancel AndAlso Me.ActiveControl IsNot Nothing Then
                Me.ActiveControl.Focus()
            Else
                Me.OnValidated(e)
            End If
        End If
    End Sub

End Class
