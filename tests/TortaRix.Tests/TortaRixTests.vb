Imports System.IO
Imports System.Xml
Imports System.Xml.Schema
Imports Ctl = TortaRix.TortaRix

<Collection("TortaRix")>
Public Class TortaRixTests

    ' Closes the dialogs the control opens (MsgBox, MessageBox) and counts them.
    Friend Shared Function CloseDialogs(action As Action) As Integer
        ' The Tick lambda captures closed and increments it on the UI thread. Its final value is
        ' read after the timer is disposed.
        Dim closed As Integer = 0
        ' This Forms timer fires only while a dialog pumps messages inside action. An action that
        ' shows no dialog returns 0, and dialogs opened after action returns stay open.
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList()
                                       f.Close()
                                       closed += 1
                                   Next
                               End Sub
            t.Start()
            action()
        End Using
        Return closed
    End Function

    <Fact>
    Public Sub HostPlacesControlAndGetsItsEvents()
        Dim clicks As Integer = 0, dblClicks As Integer = 0
        Using frm As New Form()
            Dim ctl As New Ctl()
            AddHandler ctl.Click, Sub() clicks += 1
            AddHandler ctl.DblClick, Sub() dblClicks += 1
            frm.Controls.Add(ctl)
            frm.Show()
            ctl.Refresh()
            ' the user's click and double click, as the window system delivers them
            GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(ctl, {EventArgs.Empty})
            GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(ctl, {EventArgs.Empty})
            Assert.Equal("TortaRix", ctl.Controls(0).Text)
            Assert.True(ctl.PDF_PasswordEnabled)
        End Using
        ' The counts are checked after the form is disposed. Each event must have reached the host
        ' exactly once.
        Assert.Equal(1, clicks)
        Assert.Equal(1, dblClicks)
    End Sub

    <Fact>
    Public Sub FieldStoreReadsBackWhatWasSet()
        Dim ctl As New Ctl()
        For Each name In {"codStruttura", "custodian", "IdReferto", "cdaFilePath", "RefertoB64"}
            ctl.FSE_FieldValue(name) = name & "-1"
            Assert.Equal(name & "-1", ctl.FSE_FieldValue(name))
        Next
        Dim unknown As String = Nothing
        ' On a fresh control, reading PatientId shows exactly one dialog and returns an empty
        ' string rather than Nothing.
        Assert.Equal(1, CloseDialogs(Sub() unknown = ctl.FSE_FieldValue("PatientId")))
        Assert.Equal("", unknown)
    End Sub

    <Fact>
    Public Sub EverySampleCdaBodyReturnsXml()
        Dim ctl As New Ctl()
        ' GetMethods lists public methods, including inherited ones and each overload. Adding or
        ' removing a cda_esempio method changes the expected count of 10.
        Dim names = GetType(Ctl).GetMethods().Select(Function(m) m.Name).Where(Function(n) n.StartsWith("cda_esempio")).ToList()
        Assert.Equal(10, names.Count)
        For Each name In names
            ' cda_esempioRenderMultimedia is the one sample that takes an argument, a file name.
            Dim xml = If(name = "cda_esempioRenderMultimedia", CallByName(ctl, name, CallType.Method, "mm1.jpg"), CallByName(ctl, name, CallType.Method))
            ' The result is serialized and parsed again, so the test checks both that it is
            ' well-formed text and that it has child elements.
            Dim el = XElement.Parse(CType(xml, XElement).ToString())
            Assert.True(el.Descendants().Any(), name)
        Next
    End Sub

    <Fact>
    Public Sub CnsCertificateIsFoundWithItsKey()
        EnsureCnsStore()
        Dim ctl As New Ctl()
        ctl.CName = "Rossi Mario CNS"
        ctl.PIN = "1234"
        Assert.True(ctl.CNS_GetCertificate())
        ' A certificate found without its private key would fail here even though the lookup
        ' succeeded.
        Assert.True(ctl.pdfCert.HasPrivateKey)
        ctl.CName = "Nessuno"
        Dim found As Boolean = True
        ' An unknown name makes CNS_GetCertificate show one dialog and return False.
        Assert.Equal(1, CloseDialogs(Sub() found = ctl.CNS_GetCertificate()))
        Assert.False(found)
    End Sub

    ' Mono's user store stands in for the card: a throw-away certificate "Rossi Mario CNS" in a
    ' store of our own, made once per run (Mono keeps the store's folder once it has read it).
    Private Shared m_cnsStore As String
    Friend Shared Sub EnsureCnsStore()
        ' The store is made on the first call only. Later calls in the same run reuse the cached
        ' value.
        If m_cnsStore Is Nothing Then m_cnsStore = AddCertificate("Rossi Mario CNS")
    End Sub

    <Fact>
    Public Sub ValidationErrorsAreCollected()
        ' The schema allows a root r holding up to nine n elements of type xs:int and nothing
        ' else.
        Dim xsd = "<xs:schema xmlns:xs='http://www.w3.org/2001/XMLSchema'><xs:element name='r'><xs:complexType><xs:sequence>" &
                  "<xs:element name='n' type='xs:int' maxOccurs='9'/></xs:sequence></xs:complexType></xs:element></xs:schema>"
        Dim check = Function(xml As String)
                        Dim errors As New Global.TortaRix.XmlValidationErrorBuilder()
                        Dim settings As New XmlReaderSettings With {.ValidationType = ValidationType.Schema}
                        settings.Schemas.Add(Nothing, XmlReader.Create(New StringReader(xsd)))
                        AddHandler settings.ValidationEventHandler, AddressOf errors.ValidationEventHandler
                        Using r = XmlReader.Create(New StringReader(xml), settings)
                            ' Reading to the end drives validation, and each problem goes to the
                            ' builder's handler instead of throwing.
                            While r.Read() : End While
                        End Using
                        Return errors.GetErrors()
                    End Function
        ' A valid document makes GetErrors return Nothing.
        Assert.Null(check("<r><n>1</n></r>"))
        ' "uno" is not an int and x is not allowed inside r, which gives two errors.
        Dim report = check("<r><n>uno</n><n>2</n><x/></r>")
        Assert.Contains("2 error(s)", report)
    End Sub

End Class
