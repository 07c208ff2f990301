Imports System.IO

''' <summary>
''' Runs of EDKB09.exe on their own: printing PostScript for the Distiller, a missing PDF, a print
''' job that can't be stored, the run lock and the daytime hold of large mailings.
''' </summary>
Public Class LaufTests

    <Fact>
    Public Sub PostScript_wird_vom_Distiller_zu_PDF_und_BDR_Nummern_folgen()
        Dim lauf As New Lauf
        ' Entry 12 gives the run a longer Wordwait, and entry 14 turns Office2010 off, which makes
        ' the program print PostScript that the Distiller must convert.
        lauf.Parameter(12) = "Wordwait=300"
        lauf.Parameter(14) = "Office2010=False"
        ' Document type 11 asks for a second document id; it has no region text.
        Bestand.Serienbrief(lauf, Bestand.Empfaenger({"1001", "Amsler", "1", "0"}, {"1003", "Christen", "1", "1"}), 11)
        ' The Distiller runs as its own process on the run's ps and pdf folders. Both paths are
        ' quoted.
        Dim info As New ProcessStartInfo("mono", String.Format("""{0}"" ""{1}ps"" ""{1}pdf"" 120", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Distiller.exe"), lauf.Ordner))
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Dim distiller As Process = Process.Start(info)
        Try
            lauf.Starten()
        Finally
            ' Finally kills the Distiller even when Starten fails its own assert.
            distiller.Kill()
        End Try
        Dim empfaenger As DataTable = Bestand.Gespeichert(lauf)
        Dim erster As DataRow = empfaenger.Rows(0)
        ' Numbers are drawn in order: the first letter takes 100 for its id and 101 for its BDR
        ' id, and the second letter gets 102. The id ends with a check digit after the number.
        Assert.EndsWith("00000100" & Right(erster("Dokumentid"), 1), CStr(erster("Dokumentid")))
        Assert.Contains("00000101", CStr(erster("DokumentidBDR")))
        Assert.Contains("00000102", CStr(empfaenger.Rows(1)("Dokumentid")))
        For Each zeile As DataRow In empfaenger.Rows
            Assert.Equal("2", zeile("Status"))
            Dim text As String = Bestand.PdfText(lauf.Ordner & "daten/1/" & zeile("Dokumentid") & ".pdf")
            Assert.Contains("Herr Name" & zeile("Partnernr"), text)
            Assert.DoesNotContain("REGION", text)
        Next
        ' The Distiller's .ps and .log are gone with the PDF.
        Assert.Empty(Directory.GetFiles(lauf.Ordner & "pdf"))
        ' Two jobs for two letters, because the BL letter gets a job of its own.
        Assert.Equal(2, CInt(lauf.Sql("edoka", "select count(*) from edex_sb_druckjob")))
    End Sub

    <Fact>
    Public Sub Ohne_PDF_wird_der_Empfaenger_fehlerhaft()
        Dim lauf As New Lauf
        ' MaxWait 0 without a running Distiller means no PDF appears in time.
        lauf.Parameter(13) = "MaxWait=0"
        lauf.Parameter(14) = "Office2010=False"
        Bestand.Serienbrief(lauf, Bestand.Empfaenger({"1001", "Amsler", "1", "0"}))
        lauf.Starten()
        Dim zeile As DataRow = Bestand.Gespeichert(lauf).Rows(0)
        ' The recipient is marked with status -1 and error code 4, gets no print job, and the
        ' mailing's fehlerhaft counter becomes 1.
        Assert.Equal("-1", zeile("Status"))
        Assert.Equal("4", zeile("Fehlercode"))
        Assert.Equal("", zeile("DRUCKJOBID"))
        Assert.Equal(0, CInt(lauf.Sql("edoka", "select count(*) from edex_sb_druckjob")))
        Assert.Equal(1, CInt(lauf.Sql("edoka", "select fehlerhaft from edex_sb_serienbrief")))
    End Sub

    <Fact>
    Public Sub Nicht_gespeicherter_Druckjob_gibt_die_Empfaenger_frei_und_Ladefehler_werden_gemeldet()
        Dim lauf As New Lauf
        Bestand.Serienbrief(lauf, Bestand.Empfaenger({"1001", "Amsler", "1", "0"}))
        ' Without its table the print job can't be stored.
        lauf.Sql("edoka", "drop table edex_sb_druckjob")
        ' Mailing 2 has a recipients blob that is not XML.
        lauf.Sql("edoka", "insert into edex_sb_serienbrief (bezeichnung, status, aktiv, dokumenttypnr) values (@p0, @p1, @p2, @p3)", "Defekt", 1, True, 10)
        ' Mailing 2 is added so the same run also meets a recipients blob that cannot be loaded.
        lauf.Sql("edoka", "insert into edex_sb_empfaenger (serienbriefnr, empfaenger) values (@p0, @p1)", 2, Bestand.MitEndbyte({60, 69}))
        Dim ausgabe As String = lauf.Starten()
        Dim zeile As DataRow = Bestand.Gespeichert(lauf).Rows(0)
        ' Status 1 means the recipient is released again without a job id, so a later run can
        ' retry it.
        Assert.Equal("1", zeile("Status"))
        Assert.Equal("", zeile("DRUCKJOBID"))
        ' The console output names mailing 2 and the load failure.
        Assert.Contains("Serienbrief: 2: Empf", ausgabe)
        Assert.Contains("nicht aus der DB gelesen werden", ausgabe)
    End Sub

    <Fact>
    Public Sub Laufsperre_1_laesst_alles_unberuehrt()
        Dim lauf As New Lauf
        Bestand.Serienbrief(lauf, Bestand.Empfaenger({"1001", "Amsler", "1", "0"}))
        File.WriteAllText(lauf.Ordner & "daten/RunStatus.txt", "1")
        ' With the lock at 1 the exe prints nothing and leaves the lock file, the mailing status
        ' and the journal as they were.
        Assert.Equal("", lauf.Starten())
        Assert.Equal("1", File.ReadAllText(lauf.Ordner & "daten/RunStatus.txt"))
        Assert.Equal(1, CInt(lauf.Sql("edoka", "select status from edex_sb_serienbrief")))
        Assert.Equal(0, CInt(lauf.Sql("journale", "select count(*) from journal")))
    End Sub

    <Fact>
    Public Sub Grosser_Serienbrief_wartet_tagsueber()
        Dim lauf As New Lauf
        ' A limit of 0 makes every mailing count as large.
        lauf.Parameter(4) = "Anzahl_Dokumente_Kleinauftrag=0"
        Bestand.Serienbrief(lauf, Bestand.Empfaenger({"1001", "Amsler", "1", "0"}))
        Dim vorher As Integer = Hour(Now)
        lauf.Starten()
        Dim nachher As Integer = Hour(Now)
        ' Daytime here is hours 6 to 20. If the run crosses an edge, say it starts at 20:59 and
        ' ends at 21:00, the expected status is unclear and the test returns without asserting.
        Dim tagsueber As Boolean = vorher > 5 And vorher < 21
        If tagsueber <> (nachher > 5 And nachher < 21) Then Return
        ' By day the mailing and the recipient keep status 1; at night they are processed to 2.
        Assert.Equal(If(tagsueber, 1, 2), CInt(lauf.Sql("edoka", "select status from edex_sb_serienbrief")))
        Assert.Equal(If(tagsueber, "1", "2"), Bestand.Gespeichert(lauf).Rows(0)("Status"))
    End Sub

End Class
