Imports System.IO

''' <summary>
''' One run of EDKB09.exe with Office2010 True on a seeded mailing: four released recipients
''' (1003 a BL customer), two confirmed (1004, BL, its PDF on disk; 1007 without PDF), one still in
''' work (1005); two letters a print job. A longer template file of an earlier run lies there.
''' </summary>
Public Class Kette2010
    ''' <summary>
    ''' IClassFixture makes xUnit build this object once for KettenTests, so the exe runs a single
    ''' time and every Fact inspects the results of that one run.
    ''' </summary>
    Public ReadOnly Lauf As New Lauf
    Public ReadOnly Ausgabe As String
    Public ReadOnly Empfaenger As DataTable

    Public Sub New()
        ' Entry 5 is the sixth line of parameters.cfg. It drops the job size from 50 to 2, so
        ' three regular letters need two jobs: 2 + 1.
        Lauf.Parameter(5) = "Anzahl_Dokumente_Druckjob=2"
        Bestand.Serienbrief(Lauf, Bestand.Empfaenger({"1001", "Amsler", "1", "0"}, {"1002", "Baumann", "1", "0"}, {"1003", "Christen", "1", "1"},
                                                     {"1004", "Dubach", "4", "1", "OFFEDK0002026000000050"}, {"1005", "Egli", "0", "0"}, {"1006", "Frei", "1", "0"},
                                                     {"1007", "Gerber", "4", "0", "OFFEDK0002026000000051"}))
        ' The tests read each letter of mailing 1 from daten/1, and the confirmed recipient's PDF
        ' is placed there in advance.
        Directory.CreateDirectory(Lauf.Ordner & "daten/1")
        File.WriteAllText(Lauf.Ordner & "daten/1/OFFEDK0002026000000050.pdf", "%PDF-1.4")
        ' The template is padded with 500 extra characters. If the run wrote the template over the
        ' start of the file without truncating it, the comparison in the first test would fail on
        ' that leftover tail.
        File.WriteAllText(Lauf.Ordner & "daten/1_Vorlage.doc", Bestand.Vorlage & New String("x"c, 500))
        Ausgabe = Lauf.Starten()
        ' Read after Starten, so the table holds the recipients as the run left them.
        Empfaenger = Bestand.Gespeichert(Lauf)
    End Sub

    Public Function Zeile(ByVal partnernr As String) As DataRow
        ' Partner numbers are compared as quoted strings. Index 0 throws if no row matches.
        Return Empfaenger.Select("Partnernr='" & partnernr & "'")(0)
    End Function
End Class

''' <summary>
''' This collection is shared with the other classes that call the program's modules in process.
''' xUnit does not run tests of one collection in parallel, so the modules' shared settings are not
''' touched concurrently.
''' </summary>
<Collection("Im Prozess")>
Public Class KettenTests
    Implements IClassFixture(Of Kette2010)
    Private ReadOnly k As Kette2010

    Public Sub New(ByVal kette As Kette2010)
        ' Runs before each test, because tests call Main.Bar25Ics in process.
        Eintritt.Vorbereiten()
        k = kette
    End Sub

    <Fact>
    Public Sub Briefe_haben_Textmarken_Textfeld_und_Barcode_auf_jeder_Seite_und_die_Region()
        ' Covers two regular letters and the BL one.
        For Each partner As String In {"1001", "1003", "1006"}
            Dim dokid As String = k.Zeile(partner)("Dokumentid")
            ' The pattern is OFFEDK000 plus 13 digits: 4 for the year, 8 for the number and 1
            ' check digit.
            Assert.Matches("^OFFEDK000\d{13}$", dokid)
            Dim text As String = Bestand.PdfText(k.Lauf.Ordner & "daten/1/" & dokid & ".pdf")
            Assert.Contains("Herr Name" & partner, text)
            Assert.DoesNotContain("Anrede", text)
            ' Form feeds separate the pages in the extracted text.
            Dim seiten() As String = text.Split(ChrW(12))
            For seite As Integer = 1 To 2
                Assert.Contains(dokid, seiten(seite - 1))
                ' Each page carries the barcode of the id followed by its page number, for example
                ' dokid & "2" on page 2. Trim drops the trailing space that Bar25Ics appends.
                Assert.Contains(Main.Bar25Ics(dokid & seite).Trim, seiten(seite - 1))
            Next
            ' The region text is checked on the first page only.
            Assert.Contains("REGION OST", seiten(0))
        Next
        ' Still in work: no letter.
        Assert.Equal("", k.Zeile("1005")("Dokumentid"))
        ' The template file holds the stored template alone.
        Assert.Equal(Bestand.Vorlage, File.ReadAllText(k.Lauf.Ordner & "daten/1_Vorlage.doc"))
    End Sub

    <Fact>
    Public Sub Druckjobs_werden_geteilt_zusammengefuehrt_und_gespeichert()
        Dim jobs As DataTable = k.Lauf.Tabelle("edoka", "select druckjobid, druckjob from edex_sb_druckjob where serienbriefnr = @p0", 1)
        ' Three jobs: two for the three regular letters and one for the BL letter.
        Assert.Equal(3, jobs.Rows.Count)
        Dim regulaer = {k.Zeile("1001"), k.Zeile("1002"), k.Zeile("1006")}
        For Each zeile As DataRow In regulaer.Concat({k.Zeile("1003")})
            Assert.Equal("2", zeile("Status"))
            ' Each letter's job id must match exactly one stored job.
            Assert.Single(jobs.Select("druckjobid='" & zeile("DRUCKJOBID") & "'"))
        Next
        ' Two letters in the first job, the third in the next, the BL letter in a job of its own.
        Assert.Equal(regulaer(0)("DRUCKJOBID"), regulaer(1)("DRUCKJOBID"))
        Assert.NotEqual(regulaer(0)("DRUCKJOBID"), regulaer(2)("DRUCKJOBID"))
        Assert.NotEqual(regulaer(0)("DRUCKJOBID"), k.Zeile("1003")("DRUCKJOBID"))
        Assert.NotEqual(regulaer(2)("DRUCKJOBID"), k.Zeile("1003")("DRUCKJOBID"))
        Assert.Equal("1", k.Zeile("1003")("BLKUNDE"))
        Dim datei As String = Path.GetTempFileName()
        Dim blob() As Byte = jobs.Select("druckjobid='" & regulaer(0)("DRUCKJOBID") & "'")(0)("druckjob")
        ' The PDF file is written from the stored job without its last byte.
        File.WriteAllBytes(datei, blob.Take(blob.Length - 1).ToArray)
        Dim text As String = Bestand.PdfText(datei)
        ' Two two-page letters give four form feeds; Split yields one part more than the number of
        ' separators.
        Assert.Equal(4, text.Split(ChrW(12)).Length - 1)
        Assert.Contains(CStr(regulaer(0)("Dokumentid")), text)
        Assert.Contains(CStr(regulaer(1)("Dokumentid")), text)
    End Sub

    <Fact>
    Public Sub Bestaetigte_Briefe_gehen_an_EDKB08_mit_TG_Nummer_und_BL_Journal()
        ' Single fails unless exactly one import file was written.
        Dim import As String = Directory.GetFiles(k.Lauf.Ordner & "edkb08", "SBImport_*.ind").Single
        Dim inhalt As String = File.ReadAllText(import)
        Assert.Contains("OFFEDK0002026000000050.pdf", inhalt)
        Assert.Contains("<Ersteller>TG0815</Ersteller>", inhalt)
        Assert.Contains("<BLKunde>0</BLKunde>", inhalt)
        Assert.True(File.Exists(k.Lauf.Ordner & "edkb08/OFFEDK0002026000000050.pdf"))
        Dim ablage As DataTable = k.Lauf.Tabelle("journale", "select partnernr, TGNumer_Ersteller, dokumentid from Serienbrief_BL_Physiche_Ablage")
        ' Single fails unless the BL journal holds exactly one row, here for 1004. The unconfirmed
        ' letter of 1007 is not in it.
        Assert.Equal(1004, CInt(ablage.Rows.Cast(Of DataRow).Single()("partnernr")))
        Assert.Equal("TG0815", ablage.Rows(0)("TGNumer_Ersteller"))
        Assert.Equal("2", k.Zeile("1004")("Dokument_Gedruckt"))
        ' Without its PDF nothing was exported: the letter stays due for export.
        Assert.DoesNotContain("OFFEDK0002026000000051", inhalt)
        Assert.Equal("0", k.Zeile("1007")("Dokument_Gedruckt"))
    End Sub

    <Fact>
    Public Sub Zaehler_und_Status_des_Serienbriefs()
        Dim sb As DataRow = k.Lauf.Tabelle("edoka", "select * from edex_sb_serienbrief where serienbriefnr = @p0", 1).Rows(0)
        ' Checked against the seeded data: erstellt 4 for the four released letters, bestaetigt 2
        ' for 1004 and 1007, inbearbeitung 1 for 1005.
        Assert.Equal(2, CInt(sb("status")))
        Assert.Equal(4, CInt(sb("erstellt")))
        Assert.Equal(2, CInt(sb("bestaetigt")))
        Assert.Equal(1, CInt(sb("inbearbeitung")))
        Assert.Equal(0, CInt(sb("ausgeloest")))
        Assert.Equal(0, CInt(sb("fehlerhaft")))
    End Sub

    <Fact>
    Public Sub Journal_Mail_Logdatei_und_Laufsperre()
        ' Ordering by entry number makes First and Last the first and last entries written.
        Dim eintraege = k.Lauf.Tabelle("journale", "select eintrag from journaleintrag order by eintragnr").Rows.Cast(Of DataRow).Select(Function(z) CStr(z(0))).ToList
        Assert.Equal("EDKB09 Start", eintraege.First)
        Assert.Contains("EDKB09: Start Serienbrief 1", eintraege)
        Assert.Contains("EDKB09: Ende Serienbrief 1", eintraege)
        Assert.Equal("EDKB09 Ende", eintraege.Last)
        Assert.Contains("EDKB09: Ende Serienbrief 1", k.Ausgabe)
        ' Single fails unless exactly one mail was queued.
        Dim mail As DataRow = k.Lauf.Tabelle("edoka", "select * from sendmail").Rows.Cast(Of DataRow).Single
        Assert.Equal("edkb09@localhost", mail("email"))
        Assert.StartsWith("EDKB09 - Return 0", CStr(mail("betreff")))
        ' Three regular letters and one BL letter.
        Assert.Contains("1 Dok: 3 / BL: 1", CStr(mail("meldung")))
        Dim log() As String = File.ReadAllLines(k.Lauf.Ordner & "edkb09.log")
        Assert.Equal(4, log.Length)
        Assert.Contains(CStr(k.Zeile("1001")("Dokumentid")), log(0))
        ' After the run the lock file holds 0 again. Trim strips any quotes around the value.
        Assert.Equal("0", File.ReadAllText(k.Lauf.Ordner & "daten/RunStatus.txt").Trim.Trim(""""c))
    End Sub

End Class
