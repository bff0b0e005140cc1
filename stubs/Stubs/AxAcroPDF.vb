' Stand-in for Adobe's AxAcroPDFLib.AxAcroPDF ActiveX viewer (no COM under Mono).
' It renders nothing: it shows the path of the file it was given.
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace AxAcroPDFLib
    Public Class AxAcroPDF
        Inherits Label
        Implements ISupportInitialize

        Private m_src As String

        Public Property src As String
            Get
                Return m_src
            End Get
            Set(value As String)
                m_src = value
                Me.Text = value
            End Set
        End Property

        Public Property OcxState As AxHost.State

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
