Imports System.IO
Imports Ctl = TortaRix.TortaRix
Imports Esame = TortaRix.cdaEsame

Public Class CdaTests

    ''' <summary>
    ''' The HL7 v3 namespace every element of a written report is in.
    ''' </summary>
    Private Shared ReadOnly H As XNamespace = "urn:hl7-org:v3"

    ' The host's part: the report's people through FSE_FieldValue, then each exam as "name=value|...".
    Private Shared Function Referto(cdaFile As String, ParamArray esami As String()) As Ctl
        Dim ctl As New Ctl()
        ' Each "name=value" pair is split at "="; only the piece right after the first "=" is
        ' used, so a value must hold no "=" and no "|".
        Dim setFields = Sub(fields As String)
                            For Each f In fields.Split("|"c)
                                ctl.FSE_FieldValue(f.Split("="c)(0)) = f.Split("="c)(1)
                            Next
                        End Sub
        setFields("custodian=120201|Regione=80|custodianCity=Campobasso|PatientId=RSSMRA80A41H501U|PatientFamilyName=Rossi|" &
                  "PatientGivenName=Maria|PatientBirthDate=01/01/1980|PatientGender=F|AuthorId=BNCLGU70A01B519X|" &
                  "AuthorFamilyName=Bianchi|AuthorGivenName=Luigi|AuthorDateTime=20240115103000|cdaFilePath=" & cdaFile)
        ' The count comes first; each exam's fields then go to the exam at EsamiIndex.
        ctl.EsamiCount = esami.Length
        For i = 0 To esami.Length - 1
            ctl.EsamiIndex = i
            setFields(esami(i))
        Next
        Return ctl
    End Function

    Private Shared Function Value(obs As XElement) As String
        Dim v = obs.Element(H + "value")
        ' The value attribute when present, otherwise the element's text.
        Return If(v.Attribute("value")?.Value, v.Value)
    End Function

    <Fact>
    Public Sub HostEntersExamsOneByOne()
        Dim cdaFile = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        Dim ctl = Referto(cdaFile, "sectionCode=CH|observationCodeDisplay=Glucosio|observationValue=95",
                                   "sectionCode=CH|observationCodeDisplay=Colesterolo|observationValue=180")
        Assert.Equal(2, ctl.EsamiCount)
        ' Each row of the report's table gives its first two cells joined by a space.
        Dim rows = Function() XDocument.Load(cdaFile).Descendants(H + "tbody").Elements().
                       Select(Function(tr) String.Join(" ", tr.Elements().Take(2).Select(Function(td) td.Value))).ToArray()
        ' An empty string means the report was written.
        Assert.Equal("", ctl.cda_CreaReferto(False))
        Assert.Equal({"Glucosio 95", "Colesterolo 180"}, rows())
        ' a new count starts a new report
        ctl.EsamiCount = 1
        ctl.EsamiIndex = 0
        ctl.FSE_FieldValue("observationCodeDisplay") = "Emoglobina"
        Assert.Equal("", ctl.cda_CreaReferto(False))
        ' The new single exam has no value, so the second cell is empty and leaves a trailing
        ' space.
        Assert.Equal({"Emoglobina "}, rows())
        File.Delete(cdaFile)
    End Sub

    <Fact>
    Public Sub ReportIsBuiltAndWrittenInBothLayouts()
        Dim cdaFile = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        Dim esami = {"sectionCode=CH|observationCode=GLU|observationCodeDisplay=Glucosio|observationValueType=NM|observationValue=95|observationValueUnit=mg/dL|referenceRangeLowValue=70|referenceRangeHighValue=110|SpecimenCode=BLD",
                     "sectionCode=CH|observationCode=ALB|observationCodeDisplay=Albumina|observationValue=assente",
                     "sectionCode=CUR|observationCode=GL3|observationValueType=NM|observationValue=90|observationEffectiveTime=202401150900|SpecimenCode=BLD|Rip=1111|RipTot=3",
                     "sectionCode=CUR|observationCode=GL3|observationValueType=NM|observationValue=210|observationEffectiveTime=202401150930|SpecimenCode=BLD|Rip=2222|RipTot=3",
                     "sectionCode=CUR|observationCode=GL3|observationValueType=NM|observationValue=170|observationEffectiveTime=202401151000|SpecimenCode=BLD|Rip=3333|RipTot=3",
                     "sectionCode=MB|observationCode=URO|observationValue=positiva|Batterio=True|BatterioIdentificato=Escherichia coli|BatterioIdentificatoLoinc=ECOLI|BatterioNote=carica alta"}
        Dim ctl = Referto(cdaFile, esami)
        ' The same exams are written once in the cda_ layout and once in the cda2_ layout.
        For Each cda2 In {False, True}
            Assert.Equal("", ctl.cda_CreaReferto(cda2))
            Dim doc = XDocument.Load(cdaFile).Root
            Assert.Equal(H + "ClinicalDocument", doc.Name)
            ' No element of the written document is outside the HL7 namespace.
            Assert.True(doc.DescendantsAndSelf().All(Function(e) e.Name.Namespace = H))
            Assert.Equal("RSSMRA80A41H501U", doc.Element(H + "recordTarget").Element(H + "patientRole").Element(H + "id").Attribute("extension").Value)
            Assert.Equal("Rossi", doc.Element(H + "recordTarget").Descendants(H + "family").Single().Value)
            Assert.Equal("BNCLGU70A01B519X", doc.Element(H + "author").Descendants(H + "id").Single().Attribute("extension").Value)
            Assert.Equal("120201", doc.Element(H + "custodian").Descendants(H + "id").Single().Attribute("extension").Value)
            Dim obs = doc.Descendants(H + "observation").ToList()
            ' one observation per exam with its value; the microbiology one becomes the cluster in the cda2_ layout
            For Each es In esami.Take(If(cda2, 5, 6)).Select(Function(e) e.Split("|"c).ToDictionary(Function(f) f.Split("="c)(0), Function(f) f.Split("="c)(1)))
                Assert.Single(obs, Function(o) o.Element(H + "code").Attribute("code")?.Value = es("observationCode") AndAlso Value(o) = es("observationValue"))
            Next
            ' The three repetitions of one exam keep their Rip values as their specimens' ids.
            Assert.Equal({"1111", "2222", "3333"}, obs.Where(Function(o) o.Element(H + "code").Attribute("code")?.Value = "GL3").
                         Select(Function(o) o.Element(H + "specimen").Descendants(H + "id").Single().Attribute("extension").Value))
            ' Only the cda2_ layout holds a CLUSTER organizer naming the identified organism.
            Assert.Equal(cda2, doc.Descendants(H + "organizer").Any(Function(o) o.Attribute("classCode").Value = "CLUSTER" AndAlso
                                   o.Descendants(H + "specimenPlayingEntity").First().Element(H + "code").Attribute("displayName").Value = "Escherichia coli"))
        Next
        File.Delete(cdaFile)
    End Sub

    <Fact>
    Public Sub ExampleBuildersLinkTheNoteAndNameTheOrganism()
        Dim ctl As New Ctl()
        ' the note's text is the content the act's reference #n1 points to
        Dim body = CType(ctl.cda_esempioNoteReferto(), XElement)
        Assert.Equal("#n1", body.Descendants("reference").Single().Attribute("value").Value)
        Assert.StartsWith("Consegnare l'eventuale richiesta", body.Descendants("content").Single(Function(c) c.Attribute("ID").Value = "n1").Value)
        Dim organism = CType(ctl.cda_esempioOrganizerCluster(), XElement).Descendants("observation").Single(Function(o) o.Element("code").Attribute("code").Value = "622-1").Element("value")
        ' The organism's coded value carries a display name but no codeSystemVersion attribute.
        Assert.Equal({"Staphylococcus aureus", Nothing}, {organism.Attribute("displayName")?.Value, organism.Attribute("codeSystemVersion")?.Value})
    End Sub

    <Fact>
    Public Sub CdaNotWrittenTellsWhy()
        Dim ctl As New Ctl()
        ' Only the count is set, with no people and no target file, so the report can't be written
        ' and the message is not empty.
        ctl.EsamiCount = 1
        Assert.NotEqual("", ctl.cda_CreaReferto(True))
    End Sub

    <Fact>
    Public Sub SectionsAreBuiltFromAnExamList()
        Dim ctl As New Ctl()
        ctl.FSE_FieldValue("custodian") = "120201"
        ' The region code goes into the code-system identifiers asserted below.
        ctl.FSE_FieldValue("Regione") = "120"
        ' Four exams; the fourth has a renderLine and must be left out of the section.
        Dim esami = Enumerable.Range(1, 4).Select(Function(i) New Esame With {.sectionCode = "CH", .sectionCodeReg = "90.27.1", .observationCode = "E" & i,
                                                      .observationValue = CStr(i), .observationEffectiveTime = "202401151030", .SpecimenCode = "BLD", .RipTot = "",
                                                      .renderLine = If(i = 4, "titolo", Nothing), .BatterioIdentificato = "Escherichia coli", .BatterioNote = "carica alta"}).ToList()
        ' cda_: the lab's code system takes the custodian's region, three exams make a BATTERY, the line marked renderLine is left out
        Dim sec = CType(ctl.cda_Section(esami), XElement)
        Assert.Equal("2.16.840.1.113883.2.9.2.120.6.11", sec.Descendants(H + "code").First().Attribute("codeSystem").Value)
        Assert.Equal("2.16.840.1.113883.2.9.2.120.6.12", sec.Descendants(H + "translation").First().Attribute("codeSystem").Value)
        ' Three table rows, because the exam with a renderLine is left out.
        Assert.Equal(3, sec.Descendants(H + "tbody").Elements().Count())
        Assert.Equal(3, sec.Descendants(H + "organizer").Single().Elements(H + "component").Count())
        ' cda2_: an empty RipTot means no repetition
        Dim sec2 = CType(ctl.cda2_Section(esami), XElement)
        ' The cda2_ layout gives its specimens this root identifier.
        Assert.Equal("2.16.840.1.113883.18.227", sec2.Element(H + "section").Element(H + "entry").Descendants(H + "specimen").First().Descendants(H + "id").First().Attribute("root").Value)
        ' The exam with a renderLine is left out of the cda2_ section too.
        Assert.Equal({"E1", "E2", "E3"}, sec2.Descendants(H + "observation").Select(Function(o) o.Element(H + "code").Attribute("code").Value))
        Dim cluster = CType(ctl.cda2_Cluster(esami), XElement)
        Assert.Equal("Escherichia coli", cluster.Descendants(H + "specimenPlayingEntity").First().Element(H + "code").Attribute("displayName").Value)
        ' the identified organism is the coded value's display name
        Dim organism = cluster.Descendants(H + "observation").Single(Function(o) o.Element(H + "code")?.Attribute("code")?.Value = "622-1").Element(H + "value")
        Assert.Equal({"Escherichia coli", Nothing}, {organism.Attribute("displayName")?.Value, organism.Attribute("codeSystemVersion")?.Value})
        ' The note becomes the display name of the cluster note's single code.
        Assert.Equal("carica alta", CType(ctl.cda2_ClusterNote(esami), XElement).Descendants(H + "code").Single().Attribute("displayName").Value)
    End Sub

End Class
