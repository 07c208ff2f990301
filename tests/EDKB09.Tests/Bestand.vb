Imports System.IO
Imports System.Text

''' <summary>
''' Seed data for a run: a mailing with its recipients, template, field values and the rows of the
''' settings, document types, staff and region text it reads. Blobs carry one extra trailing byte,
''' as the program writes them.
''' </summary>
Public Module Bestand

    ''' <summary>
    ''' Column order of the Empfaenger table; Empfaenger fills each row positionally in exactly this
    ''' order.
    ''' </summary>
    Public ReadOnly Spalten() As String = {"Partnernr", "Name", "Vorname", "Status", "Dokumentid", "DokumentidBDR", "Ersteller", "BLKUNDE", "DRUCKJOBID", "Fehlercode", "Dokument_Gedruckt"}

    ''' <summary>Recipients given as {Partnernr, Name, Status, BLKUNDE[, Dokumentid]}.</summary>
    Public Function Empfaenger(ParamArray zeilen()() As String) As DataSet
        Dim ds As New DataSet("Empfaengerdaten")
        Dim tabelle As DataTable = ds.Tables.Add("Empfaenger")
        For Each spalte As String In Spalten
            tabelle.Columns.Add(spalte)
        Next
        For Each zeile As String() In zeilen
            ' For example, {"1003", "Muster", "1", "1"} gives Partnernr 1003, Name Muster, Vorname
            ' Hans, Status 1, an empty Dokumentid (no fifth item), Ersteller 7 (the staff row
            ' seeded in Serienbrief), BLKUNDE 1, Fehlercode 0 and Dokument_Gedruckt 0.
            tabelle.Rows.Add(zeile(0), zeile(1), "Hans", zeile(2), If(zeile.Length > 4, zeile(4), ""), "", "7", zeile(3), "", "0", "0")
        Next
        ' The Nr values 1 and 33 recur in the field keys F_09_1 and F_09_33 that Serienbrief
        ' seeds, and Anrede recurs in I_09_Anrede. Only Name and Anrede have bookmarks in Vorlage.
        Dim felder As DataTable = ds.Tables.Add("UsedFelder")
        For Each spalte As String In {"Nr", "Beginntextmarke", "Endetextmarke", "Feldname", "Wert"}
            felder.Columns.Add(spalte)
        Next
        felder.Rows.Add("1", "Name", "", "Name", "")
        felder.Rows.Add("0", "Anrede", "", "Anrede", "")
        felder.Rows.Add("33", "BLKunde", "", "BLKunde", "")
        Return ds
    End Function

    Public Function MitEndbyte(ByVal daten() As Byte) As Byte()
        ' The upper bound daten.Length gives Length + 1 elements, so the copy leaves one zero byte
        ' at the end: 3 bytes become 4.
        Dim ergebnis(daten.Length) As Byte
        daten.CopyTo(ergebnis, 0)
        Return ergebnis
    End Function

    ''' <summary>
    ''' The RtfReader shown reads this as the body "Anrede Name", CR, "Seite eins", character 12,
    ''' "Seite zwei", CR. Bookmark Anrede spans {0, 6} and Name spans {7, 11}, and the \page splits
    ''' the text into two pages.
    ''' </summary>
    Public Const Vorlage As String = "{\rtf1\ansi{\fonttbl{\f0 Helvetica;}}" & vbLf &
        "{\*\bkmkstart Anrede}Anrede{\*\bkmkend Anrede} {\*\bkmkstart Name}Name{\*\bkmkend Name}\par" & vbLf &
        "Seite eins\page" & vbLf & "Seite zwei\par" & vbLf & "}"

    ''' <summary>
    ''' Seeds mailing 1 (document type 10, team 5, responsible 7, status 1) with the given
    ''' recipients; partner 1003 is a BL customer through field 33.
    ''' </summary>
    Public Sub Serienbrief(ByVal lauf As Lauf, ByVal ds As DataSet, Optional ByVal dokumenttyp As Integer = 10)
        lauf.Sql("journale", "insert into applikation (applikationnr, bezeichnung) values (@p0, @p1)", 1, "EDKB09")
        lauf.Sql("edoka", "insert into applikation (applikationsnr, barcode_font, bcfont_groesse) values (@p0, @p1, @p2)", 1, "Code25", 12)
        ' Types 10 and 11 differ only in dokumentid_bdr, so passing dokumenttyp 11 seeds the
        ' mailing as a BDR one.
        lauf.Sql("edoka", "insert into dokumenttyp (dokumenttypnr, bezeichnung, nurnative, office_vorlagenr, dokumentid_bdr) values (@p0, @p1, @p2, @p3, @p4)", 10, "Brief", False, 3, False)
        lauf.Sql("edoka", "insert into dokumenttyp (dokumenttypnr, bezeichnung, nurnative, office_vorlagenr, dokumentid_bdr) values (@p0, @p1, @p2, @p3, @p4)", 11, "Brief mit BDR", False, 3, True)
        lauf.Sql("edoka", "insert into mitarbeiter (mitarbeiternr, tgnummer) values (@p0, @p1)", 7, "TG0815")
        lauf.Sql("edoka", "insert into edex_sb_dokumentid (naechste_nr) values (@p0)", 100)
        ' This region row is keyed to template 3, team 5 and document type 10 only. A mailing
        ' seeded with dokumenttyp 11 therefore has no region row for its own type.
        lauf.Sql("edoka", "insert into regionentextfeld (office_vorlagennr, teamnr, dokumenttypnr, [left], top, width, height, inhalt, font, fontsize, page, spacing, allcaps) values (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12)",
                 3, 5, 10, 300.0, 100.0, 200.0, 20.0, "Region Ost", "Helvetica", 9, 1, 0, 1)
        ' The later inserts and Gespeichert refer to this mailing as serienbriefnr 1.
        lauf.Sql("edoka", "insert into edex_sb_serienbrief (bezeichnung, verantwortlich, team, status, aktiv, dokumenttypnr, bldossier) values (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                 "Zinsanpassung", 7, 5, 1, True, dokumenttyp, 0)
        lauf.Sql("edoka", "insert into edex_sb_vorlage (serienbriefnr, vorlage, dateiextension) values (@p0, @p1, @p2)", 1, MitEndbyte(Encoding.ASCII.GetBytes(Vorlage)), ".doc")
        Using xml As New MemoryStream
            ' WriteXml writes both tables, Empfaenger and UsedFelder, into the blob.
            ds.WriteXml(xml)
            lauf.Sql("edoka", "insert into edex_sb_empfaenger (serienbriefnr, empfaenger) values (@p0, @p1)", 1, MitEndbyte(xml.ToArray))
        End Using
        For Each zeile As DataRow In ds.Tables(0).Rows
            Dim partner As String = zeile("Partnernr")
            ' Three values per partner: F_09_1 is "Name" plus the number (for example "Name1003"),
            ' I_09_Anrede is "Herr", and F_09_33 is "1" only for 1003.
            lauf.Sql("edoka", "insert into edex_sb_feldwert (partnernr, feld, wert) values (@p0, @p1, @p2)", partner, "F_09_1", "Name" & partner)
            lauf.Sql("edoka", "insert into edex_sb_feldwert (partnernr, feld, wert) values (@p0, @p1, @p2)", partner, "I_09_Anrede", "Herr")
            lauf.Sql("edoka", "insert into edex_sb_feldwert (partnernr, feld, wert) values (@p0, @p1, @p2)", partner, "F_09_33", If(partner = "1003", "1", "0"))
        Next
        ' Ordner is concatenated without a separator, so it must already end in one.
        File.WriteAllText(lauf.Ordner & "daten/RunStatus.txt", "0")
    End Sub

    ''' <summary>The recipients as the run saved them back.</summary>
    Public Function Gespeichert(ByVal lauf As Lauf) As DataTable
        Dim blob() As Byte = lauf.Sql("edoka", "select empfaenger from edex_sb_empfaenger where serienbriefnr = @p0", 1)
        Dim ds As New DataSet
        ' The blob's length minus one drops the trailing byte that MitEndbyte added. An empty blob
        ' gives a count of -1, which MemoryStream rejects. Tables(0) is Empfaenger because it was
        ' written first.
        ds.ReadXml(New MemoryStream(blob, 0, blob.Length - 1))
        Return ds.Tables(0)
    End Function

    ''' <summary>The text of a PDF, by pdftotext.</summary>
    Public Function PdfText(ByVal datei As String) As String
        ' The "-" argument makes pdftotext write to standard output. The file name is quoted so
        ' that paths with spaces stay one argument.
        Dim info As New ProcessStartInfo("pdftotext", """" & datei & """ -")
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Using prozess As Process = Process.Start(info)
            ' Standard output is read to the end before WaitForExit, so a full pipe cannot block
            ' the child while this side waits for it to exit.
            Dim text As String = prozess.StandardOutput.ReadToEnd()
            prozess.WaitForExit()
            Return text
        End Using
    End Function

End Module
