' Runs a batch over the mailings returned by dbo.sp_edex_sb_get_for_print and processes each in
' turn: it loads the recipients, writes the stored Word template to disk, generates the documents,
' merges their PDFs into print-job files stored in edex_sb_druckjob, and writes status counters
' back. A RunStatus.txt flag stops a second run from starting while one is active: main reads it,
' sets it to 1 and resets it to 0 at the end. State moves between the steps through module fields.
' dsempfaenger holds the recipient rows whose Status and DRUCKJOBID are rewritten, the two
' collections hold DruckJobData entries whose PDFs are gathered, and files, PrintCounter,
' druckjobnr and druckjobid describe the print job being filled across Create_Printjob,
' addfile_to_printjob and Save_Printjob. Barcode encoders and Word header/footer helpers are also
' here, and a summary mail built from MailText goes out when the run ends.
Imports EDKB09.EDOKA
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.IO
Imports System.IO.Path
Imports Microsoft.VisualBasic
Imports Microsoft.Office.Interop.Word
Imports Syncfusion.Pdf
Imports Syncfusion.Pdf.Parsing
Imports System.Security.Permissions

Partial Module Main
    'Public Declarations
    Dim dsempfaenger As New DataSet
    Dim db As EDKB09.EDOKA.DB_Connection = New EDKB09.EDOKA.DB_Connection
    Dim vorlagendaten As New DataTable
    Dim beginntextmarke As String
    Dim endetextmarke As String
    Dim feldname As String
    Dim dokid As String
    ''' <summary>
    ''' The start value only feeds the workdir initializer further down. main overwrites it for each
    ''' mailing before generieren runs.
    ''' </summary>
    Dim serienbriefnr As Integer = 29
    Dim d1 As DateTime
    Dim d2 As DateTime
    ''' <summary>
    ''' Header status read at the start of generieren. A value of 1 makes generieren move the header
    ''' to status 2 after processing.
    ''' </summary>
    Dim savestatus As Integer
    ''' <summary>
    ''' Page counter that the page loops reset to 1. ins_Barcode advances it once per page.
    ''' </summary>
    Dim Textboxesi As Integer
    ''' <summary>
    ''' A single Word instance is created when the module initializes and is shared by every mailing
    ''' in the run. main's Finally quits it.
    ''' </summary>
    Dim objword As Microsoft.Office.Interop.Word.Application = New Microsoft.Office.Interop.Word.ApplicationClass()
    Dim blkunde As String = ""
    ''' <summary>
    ''' The serienbrief object is reused for each mailing. generieren reloads its fields with
    ''' SelectOne, and Update writes the counters back.
    ''' </summary>
    Dim doktyp As New edokadb.clsDokumenttyp
    Dim officevorlage As New edokadb.clsOffice_vorlage
    Dim serienbrief As New edokadb.clsEdex_sb_serienbrief
    Dim applikationsdaten As New edokadb.clsApplikation
    Dim gendok As DruckJobData
    Dim druckjobnr As Integer
    Dim first As Boolean
    ''' <summary>
    ''' Holds "&lt;job number&gt;_&lt;yyyyMMddHHmmss&gt;". It is written into DRUCKJOBID of the
    ''' recipient rows and into the stored job record. generieren uses it to release rows after a
    ''' failed print job.
    ''' </summary>
    Dim druckjobid As String
    ''' <summary>
    ''' Number of paths currently in files, which is the fill level of the open print job.
    ''' </summary>
    Dim PrintCounter As Integer
    Dim druckjobname As String
    ''' <summary>
    ''' Holds the PDF paths of the open job. It has Anzahl_Dokumente_Druckjob + 1 slots, and
    ''' Save_Printjob skips the slots that are Nothing.
    ''' </summary>
    Dim files() As String
    ''' <summary>
    ''' These scratch fields are shared by Bar25I and Bar25Ics. Both overwrite them, so the two
    ''' functions must not run at the same time.
    ''' </summary>
    Dim BarTextOut As String
    Dim BarTextIn As String
    Dim DoCheckSum As Integer
    Dim TempString As String
    Dim CharValue As Long
    Dim II As Integer
    Dim Sum As Long
    Dim barcodeout As String
    Dim CheckSum As Integer
    Dim mailbody As String
    ''' <summary>
    ''' Describes one generated document. eintragnr links it to the recipient rows through
    ''' IntEintragnr, and the other values are copied into those rows when the print job is built.
    ''' </summary>
    Public Class DruckJobData
        Private m_dokumentid As String
        Private m_dokumentidbdr As String
        Private m_blkunde As Integer
        Private m_ersteller As Integer
        Private m_druckjobid As String
        Private m_eintragnr As Integer
        Public Property dokumentid() As String
            Get
                Return m_dokumentid
            End Get
            Set(ByVal Value As String)
                m_dokumentid = Value
            End Set
        End Property
        Public Property Dokumentidbdr() As String
            Get
                Return m_dokumentidbdr
            End Get
            Set(ByVal Value As String)
                m_dokumentidbdr = Value
            End Set
        End Property
        Public Property blkunde() As Integer
            Get
                Return m_blkunde
            End Get
            Set(ByVal Value As Integer)
                m_blkunde = Value
            End Set
        End Property
        Public Property ersteller() As Integer
            Get
                Return m_ersteller
            End Get
            Set(ByVal Value As Integer)
                m_ersteller = Value
            End Set
        End Property
        Public Property Druckjobid() As String
            Get
                Return m_druckjobid
            End Get
            Set(ByVal Value As String)
                m_druckjobid = Value
            End Set
        End Property
        Public Property eintragnr() As Integer
            Get
                Return m_eintragnr
            End Get
            Set(ByVal Value As Integer)
                m_eintragnr = Value
            End Set
        End Property
        ''' <summary>
        ''' The argument order (id, job id, entry number, creator, customer flag, BDR id) differs
        ''' from the order of the properties, so positional callers must follow this signature.
        ''' </summary>
        Public Sub New(ByVal Dokumentid As String, ByVal Druckjobid As String, ByVal Eintragnr As Integer, ByVal ersteller As Integer, ByVal blkunde As Integer, ByVal dokumentidbdr As String)
            MyBase.New()
            Me.m_dokumentid = Dokumentid
            Me.m_druckjobid = Druckjobid
            Me.m_eintragnr = Eintragnr
            Me.m_ersteller = ersteller
            Me.m_blkunde = blkunde
            Me.m_dokumentidbdr = dokumentidbdr
        End Sub
    End Class

    ''' <summary>
    ''' These VB Collections are 1-based, so Item runs from 1 to Count. Regular documents and BL
    ''' documents are kept apart and become separate print-job files.
    ''' </summary>
    Dim GenerierteDokumente As New Collection
    Dim GenerierteBLDokumente As New Collection
    ''' <summary>
    ''' File name polled in Create_Printjob before the documents are gathered, when Office2010 is
    ''' off.
    ''' </summary>
    Dim PrintDokName As String = ""
    ''' <summary>
    ''' Summary collected over all mailings of the run. Each mailing adds its number and its
    ''' document counts, for example a new line "29 Dok: 12 / BL: 3". It goes out in the final mail.
    ''' </summary>
    Dim MailText As String = ""
    Dim FileExtension As String = ""
    Dim Textboxes(100) As String
    ''' <summary>
    ''' Computed once at start-up with the default mailing number. Create_Printjob recomputes both
    ''' directories for the current mailing.
    ''' </summary>
    Dim workdir As String = params.Pfad_Serienbrief_Daten & serienbriefnr.ToString & "\"
    Dim druckjobdir As String = workdir & "Druckjob\"
    Dim Printjobopen As Boolean = False
    Dim acrobatfileopen As Boolean = False
    Dim AnzahlPrintJobs As Integer = 0

    ''' <summary>
    ''' Merges the PDFs of a fixed folder into one file. The loop copies indexes 0 to 100, so the
    ''' folder must hold at least 101 files.
    ''' </summary>
    Sub mergetest()
        Dim files As String() = Directory.GetFiles("d:\edoka\edkB09\pdf")
        Dim Inputfiles(100) As String
        For f As Integer = 0 To 100
            Inputfiles(f) = files(f)
        Next

        Dim outputDocument As PdfDocument = New PdfDocument()
        'Enable memory optimization. 
        outputDocument.EnableMemoryOptimization = True
        For Each file As String In Inputfiles
            'Load existing PDF documents.
            Dim inputDocument As PdfLoadedDocument = New PdfLoadedDocument(file)
            'Enable memory optimization. 
            inputDocument.EnableMemoryOptimization = True
            'Import specific page range of existing PDF document to new loaded PDF document.
            outputDocument.ImportPageRange(inputDocument, 0, inputDocument.Pages.Count - 1)
            'Remove the existing PDF document from memory.
            inputDocument.Close(True)
        Next
        'Save the PDF document.
        outputDocument.Save("d:\edoka\edkb09\Output.pdf")
        outputDocument.Close()
    End Sub
    ''' <summary>
    ''' Reads the first field of RunStatus.txt. "1" means a run is active, so it returns False, and
    ''' any other value returns True. If the file cannot be read, the Catch ends the function
    ''' without a Return, so it yields the default False and main does not run.
    ''' </summary>
    Public Function Check_Status() As Boolean
        Dim statuszeile As String = ""
        Try
            ' Input reads one delimited field and strips the quotes that WriteLine in Set_Status
            ' puts around the value, so "1" written there comes back as 1.
            FileOpen(2, params.Pfad_Serienbrief_Daten & "RunStatus.txt", OpenMode.Input)
            Input(2, statuszeile)
            FileClose(2)
            statuszeile = RTrim(LTrim(statuszeile))
            If statuszeile = "1" Then
                'Verarbeitung jetzt beendet
                Return False
            Else
                'Verarbeitung starten
                Return True
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Overwrites RunStatus.txt with one quoted value through file number 2, the same number
    ''' Check_Status uses.
    ''' </summary>
    Public Sub Set_Status(ByVal statusnr As String)
        FileOpen(2, params.Pfad_Serienbrief_Daten & "RunStatus.txt", OpenMode.Output)
        WriteLine(2, statusnr)
        FileClose(2)
    End Sub

    ''' <summary>
    ''' Word is driven through COM automation, which runs on a single-threaded apartment thread.
    ''' </summary>
    <STAThread()> _
    Sub main()
        'Verarbeitung starten????
        If Check_Status() = False Then
            ' Leaves while another run holds the flag or the status file is unreadable. The flag
            ' is left untouched and no mail is sent.
            Exit Sub
        Else
            Set_Status("1")
        End If
        Console.WriteLine(params.Office2010)
        Try
            BMS_Log(BMS_Fnkt.BMSStart, "", Enum_BMS_Typen.Information)
            'applikationsdaten
            applikationsdaten.cpMainConnectionProvider = conn_edoka
            applikationsdaten.iApplikationsnr = New SqlInt32(1)
            Globals.Applikationsdaten = applikationsdaten.SelectOne
            'Serienbriefnr
            Dim ds As DataTable = get_serienbriefe()
            ' Each mailing runs in its own Try, so a failure is logged and the loop goes on with
            ' the next one. The shared connection is closed after every mailing.
            For i As Integer = 0 To ds.Rows.Count - 1
                Try
                    serienbriefnr = ds.Rows(i)(0)
                    Console.WriteLine("Serienbriefnr:" & serienbriefnr.ToString)
                    MailText &= vbCrLf & serienbriefnr.ToString
                    BMS_Log(BMS_Fnkt.BMSMessage, "EDKB09: Start Serienbrief " & serienbriefnr.ToString, Enum_BMS_Typen.Information)

                    generieren()

                    'Collections löschen
                    While GenerierteDokumente.Count > 0
                        GenerierteDokumente.Remove(1)
                    End While
                    While GenerierteBLDokumente.Count > 0
                        GenerierteBLDokumente.Remove(1)
                    End While

                    BMS_Log(BMS_Fnkt.BMSMessage, "EDKB09: Ende Serienbrief " & serienbriefnr.ToString, Enum_BMS_Typen.Information)
                Catch ex As Exception
                    BMS_Log(BMS_Fnkt.BMSMessage, "EDKB09: " & ex.Message, Enum_BMS_Typen.Fehler)
                Finally
                    Try
                        conn_edoka.CloseConnection(True)
                    Catch ex As Exception
                        BMS_Log(BMS_Fnkt.BMSMessage, "EDKB09: " & ex.Message, Enum_BMS_Typen.Fehler)
                    End Try
                End Try
            Next
        Catch ex As Exception
            BMS_Log(BMS_Fnkt.BMSMessage, "EDKB09: " & ex.Message, Enum_BMS_Typen.Fehler)
        Finally
            Try
                ' Quit(False) closes Word without saving any open documents. Errors are swallowed
                ' so that the stop log and the mail still run.
                objword.Quit(False)
                objword = Nothing
            Catch
            End Try
            BMS_Log(BMS_Fnkt.BMSStop, "", Enum_BMS_Typen.Information)
            ' Sent in the Finally, so every run that got past the status check sends the msg 0
            ' mail with the collected MailText.
            Sendmail(params.MailEmpfanger, 0, 0)
        End Try
        d2 = Now
        'Status wieder auf 0
        Set_Status("0")
    End Sub
    ''' <summary>
    ''' Processes one mailing in a fixed order. It loads the header and recipients, writes the
    ''' template, generates the documents, builds the print jobs, prepares the import data, updates
    ''' the counters and saves. Any exception before the save ends the mailing with only a log
    ''' entry, and nothing is saved.
    ''' </summary>
    Private Sub generieren()
        Try
            serienbrief.cpMainConnectionProvider = conn_edoka
            serienbrief.iSerienbriefnr = New SqlInt32(serienbriefnr)
            serienbrief.SelectOne()
            savestatus = serienbrief.iStatus.Value

            ' Gets dsempfaenger and fills it through Get_Empfaenger. The later steps all work on
            ' that same DataSet.
            Dim Empfaengerdaten As New clsEmpfaengerdata(dsempfaenger, serienbriefnr)

            'Prüfung zu gross???
            'Anzahl definieren, grössere Daten immer mit schreiben
            Empfaengerdaten.Get_Empfaenger()
            ' Between 06:00 and 20:59, a mailing with more recipients than
            ' Anzahl_Dokumente_Kleinauftrag is skipped, with no change to its status. Outside
            ' those hours every mailing is processed. If reading the recipients fails, the
            ' mailing ends here with that error.
            If Hour(Now) > 5 And Hour(Now) < 21 Then
                If dsempfaenger.Tables(0).Rows.Count > params.Anzahl_Dokumente_Kleinauftrag Then
                    Exit Sub
                End If
            End If
            BMS_Log(BMS_Fnkt.BMSMessage, "EDKB09: Daten aufbereiten Start: SB " & serienbriefnr.ToString, Enum_BMS_Typen.Information)
            vorlagendaten = Empfaengerdaten.Vorlagendaten_aufbreiten()
            ' If the template cannot be written, the Throw jumps to the outer Catch, so no
            ' documents, print jobs or saves happen for this mailing.
            If Vorlage_Auslesen(serienbriefnr) = False Then Throw New Exception("Serienbrief: " & serienbriefnr.ToString & ": Vorlage konnte nicht geschrieben werden")
            BMS_Log(BMS_Fnkt.BMSMessage, "EDKB09: Daten aufbereiten Ende: SB " & serienbriefnr.ToString, Enum_BMS_Typen.Information)

            BMS_Log(BMS_Fnkt.BMSMessage, "EDKB09: Dokumente generieren Start: SB " & serienbriefnr.ToString, Enum_BMS_Typen.Information)
            Dokumente_Generieren()
            BMS_Log(BMS_Fnkt.BMSMessage, "EDKB09: Dokumente generieren Ende: SB " & serienbriefnr.ToString, Enum_BMS_Typen.Information)

            Try
                BMS_Log(BMS_Fnkt.BMSMessage, "EDKB09: Druckjob aufbereiten Start: SB " & serienbriefnr.ToString, Enum_BMS_Typen.Information)
                Create_Printjob()
                BMS_Log(BMS_Fnkt.BMSMessage, "EDKB09: Druckjob aufbereiten Ende: SB " & serienbriefnr.ToString, Enum_BMS_Typen.Information)
            Catch ex As Exception
                ' A failed print job is only logged as a warning. Import data, counters and saving
                ' still run, and recipients not yet updated keep their status. The rows of the job
                ' in work, which was not stored, are released again.
                BMS_Log(BMS_Fnkt.BMSMessage, "EDKB09: Druckjobgenerierung: " & serienbriefnr.ToString & ": " & ex.Message, Enum_BMS_Typen.Warnung)
                For Each row As DataRow In dsempfaenger.Tables(0).Select("Status='2' and DRUCKJOBID='" & druckjobid & "'")
                    row("Status") = 1
                    row("DRUCKJOBID") = ""
                Next
            End Try

            BMS_Log(BMS_Fnkt.BMSMessage, "EDKB09: Daten für EDKB08 aufbereiten Start: SB " & serienbriefnr.ToString, Enum_BMS_Typen.Information)
            ' Built after Create_Printjob so that it sees the Status, Dokumentid and DRUCKJOBID
            ' values set there.
            Dim dataimport As New clsImportData(dsempfaenger, serienbriefnr, serienbrief)
            dataimport.Create_Import_Data()
            dataimport = Nothing
            BMS_Log(BMS_Fnkt.BMSMessage, "EDKB09: Daten für EDKB08 aufbereiten Ende: SB " & serienbriefnr.ToString, Enum_BMS_Typen.Information)

            'Anzahl Datensätze im Kopfsatz aktualisieren()
            If savestatus = 1 Then
                Datensatz_Zaehler_Aktualisieren()
                serienbrief.iStatus = New SqlInt32(2)
                conn_edoka.OpenConnection()
                serienbrief.Update()
                conn_edoka.CloseConnection(True)
            Else
                Datensatz_Zaehler_Aktualisieren()
                conn_edoka.OpenConnection()
                serienbrief.Update()
                conn_edoka.CloseConnection(True)
            End If

            ' The helper columns are dropped right before the save and after every step that reads
            ' them. IntEintragnr is the primary key, and a DataTable will not remove a column that
            ' is part of its key, so the key is cleared first.
            dsempfaenger.Tables("UsedFelder").Columns.Remove("TempFeldname")
            dsempfaenger.Tables("UsedFelder").Columns.Remove("Fnkt")

            dsempfaenger.Tables(0).PrimaryKey = Nothing
            dsempfaenger.Tables(0).Columns.Remove("IntEintragnr")

            'Empfaengerdaten-Daten speichern, da alle generiert
            Empfaengerdaten.save()

        Catch ex As Exception
            Try
                BMS_Log(BMS_Fnkt.BMSMessage, "EDKB09: " & ex.Message, Enum_BMS_Typen.Fehler)
            Catch ex2 As Exception

            End Try
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Counts the recipient rows by Status and stores the counts in the header fields. Nothing is
    ''' written to the database here; the caller's Update does that. For example, 10 rows with seven
    ''' at '2', two at '-1' and one at '1' give Erstellt 7, Fehlerhaft 2 and Ausgeloest 1. Rows with
    ''' a status outside -1 to 4 are counted nowhere.
    ''' </summary>
    Private Sub Datensatz_Zaehler_Aktualisieren()
        'Serienbriefkopfdaten mit Zaehlern aktualisieren
        Dim rows() As DataRow
        Dim row As DataRow
        Dim fehlerhaft As Integer
        Dim inbearbeitung As Integer
        Dim ausgeloest As Integer
        Dim erstellt As Integer
        Dim gedruckt As Integer
        Dim bestaetigt As Integer
        'Fehlerhafte Datensätze
        rows = dsempfaenger.Tables(0).Select("Status='-1'")
        fehlerhaft = 0
        For Each row In rows
            fehlerhaft += 1
        Next
        'in Bearbeitung hängende Datensätze
        inbearbeitung = 0
        ' An empty Status is counted as in progress, the same as '0'.
        rows = dsempfaenger.Tables(0).Select("Status='0' or Status=''")
        For Each row In rows
            inbearbeitung += 1
        Next

        'augelölste Datensätze
        ausgeloest = 0
        rows = dsempfaenger.Tables(0).Select("Status='1'")
        For Each row In rows
            ausgeloest += 1
        Next
        'erstellte Datensätze
        erstellt = 0
        rows = dsempfaenger.Tables(0).Select("Status='2'")
        For Each row In rows
            erstellt += 1
        Next
        'gedruckte Datensätze
        gedruckt = 0
        rows = dsempfaenger.Tables(0).Select("Status='3'")
        For Each row In rows
            gedruckt += 1
        Next

        'bestätigte Datensätze
        bestaetigt = 0
        rows = dsempfaenger.Tables(0).Select("Status='4'")
        For Each row In rows
            bestaetigt += 1
        Next

        serienbrief.iFehlerhaft = New SqlInt32(fehlerhaft)
        serienbrief.iInBearbeitung = New SqlInt32(inbearbeitung)
        serienbrief.iErstellt = New SqlInt32(erstellt)
        serienbrief.iGedruckt = New SqlInt32(gedruckt)
        serienbrief.iBestaetigt = New SqlInt32(bestaetigt)
        serienbrief.iAusgeloest = New SqlInt32(ausgeloest)
    End Sub
    ''' <summary>
    ''' Fills a table with the mailings to process. main reads column 0 of each row as the mailing
    ''' number. Fill opens the shared connection if it is closed and closes it again afterwards.
    ''' </summary>
    Private Function get_serienbriefe() As DataTable
        Dim cmd As New SqlCommand
        Dim ds As New DataTable()
        Dim da As New SqlDataAdapter(cmd)
        cmd.CommandText = "dbo.sp_edex_sb_get_for_print"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Connection = conn_edoka.scoDBConnection
        Try
            'Databind
            da.Fill(ds)
            Return ds
        Catch ex As Exception
            Throw New Exception("sp_check_dokumentreaktivierung::" & cmd.CommandText & "::Error occured." & ex.Message, ex)
        Finally
            cmd.Dispose()
            da.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Appends a line with the quoted timestamp and message to the log file through file number 1.
    ''' </summary>
    Public Sub writelogfile(ByVal s As String)
        FileOpen(1, params.LogPfad, OpenMode.Append)
        WriteLine(1, Now.ToString, s)
        FileClose(1)
    End Sub

    ''' <summary>
    ''' Reads the template row of the mailing from edex_sb_vorlage. Column 1 holds the file bytes
    ''' and column 2 the extension. The bytes are written to
    ''' "&lt;Pfad_Serienbrief_Daten&gt;&lt;nr&gt;_Vorlage&lt;ext&gt;". It returns True also when no
    ''' row exists, which is only logged as a warning, and False when any exception occurs.
    ''' </summary>
    Private Function Vorlage_Auslesen(ByVal serienbriefnr As Integer) As Boolean
        Try
            FileExtension = ""
            Dim VorlageDatei As String = params.Pfad_Serienbrief_Daten & serienbriefnr.ToString & "_vorlage.doc"
            Dim conn As New SqlClient.SqlConnection
            Dim da As New SqlClient.SqlDataAdapter("select * from edex_sb_vorlage where serienbriefnr=@serienbriefnr", conn)
            da.SelectCommand.Parameters.AddWithValue("@serienbriefnr", serienbriefnr)
            Dim cb As New SqlClient.SqlCommandBuilder(da)
            Dim ds As New DataSet

            Try
                conn.ConnectionString = sConnectionString_edoka
                conn.Open()
                da.Fill(ds, "empf")
                If ds.Tables(0).Rows.Count = 0 Then
                    'keine Auslösung möglich, weil Empfänger noch nicht generiert sind
                    BMS_Log(BMS_Fnkt.BMSMessage, "EDKB09: Vorlage kann nicht geladen werden: " & serienbriefnr.ToString, Enum_BMS_Typen.Warnung)
                Else
                    Dim Dr As DataRow = ds.Tables(0).Rows(0)

                    Dim b1() As Byte
                    b1 = Dr(1)
                    FileExtension = Dr(2).ToString
                    ' A stored text "NULL" (any case) or an empty extension falls back to ".doc",
                    ' so mailing 42 would write "42_Vorlage.doc".
                    If UCase(FileExtension) = "NULL" Or FileExtension = "" Then
                        FileExtension = ".doc"
                    End If
                    Dim N As Long
                    N = UBound(b1)
                    VorlageDatei = params.Pfad_Serienbrief_Daten & serienbriefnr.ToString & "_Vorlage" & FileExtension
                    ' FileMode.Create replaces a template file left by an earlier run.
                    Dim fs As New FileStream(VorlageDatei, FileMode.Create, FileAccess.Write)
                    fs.Write(b1, 0, N)
                    fs.Close()
                    fs = Nothing
                End If
            Catch ex As Exception
                'Meldung
                conn.Close()
                Return False
            End Try
            cb = Nothing
            ds = Nothing
            da = Nothing
            conn.Close()
            conn = Nothing
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Walks every page: it jumps to the page, opens that page's header or footer and inserts the
    ''' barcode for page i there. It then returns to the main document before the next page.
    ''' </summary>
    Private Sub ins_Barcode()
        Dim pNumber As String
        Dim pagecount As Long
        pagecount = objword.ActiveDocument.BuiltInDocumentProperties("NUMBER OF PAGES").value
        'Wieder auf Seite 1
        objword.Selection.HomeKey(Unit:=WdUnits.wdStory)
        Textboxesi = 1
        For i As Integer = 1 To pagecount
            ' Str adds a leading space to positive numbers, so Str(5) gives " 5". The space is
            ' stripped so that GoTo receives "5".
            pNumber = Str(i)
            'Pagenumber in der Textbox ist .Content.Start, Achtung auf
            'Seite 10, 100 etc, Checken
            If Left(pNumber, 1) = " " Then pNumber = Right(pNumber, Len(pNumber) - 1)
            'Datensatz wechseln, wenn Seite erreicht
            objword.Selection.GoTo(What:=WdGoToItem.wdGoToPage, Name:=pNumber)

            'Header & Footer Bearbeitung checken
            HeaderFooterAnzeigen()

            insert_Barcode(i)

            Textboxesi = Textboxesi + 1
            'Zurück ins Dokument
            objword.ActiveWindow.ActivePane.View.SeekView = WdSeekView.wdSeekMainDocument
        Next
    End Sub

    ''' <summary>
    ''' Closes a split pane and switches Normal or Outline view to print layout, where Word lets the
    ''' view seek to page headers and footers. It seeks the header first. If the selection is then
    ''' in a header, it moves on to the footer, so the footer is the usual result.
    ''' </summary>
    Private Sub HeaderFooterAnzeigen()
        'Kopf- oder Fusszeilenbearbeitung öffnen (sichtbar machen)
        If objword.ActiveWindow.View.SplitSpecial <> WdSpecialPane.wdPaneNone Then
            objword.ActiveWindow.Panes(2).Close()
        End If
        If objword.ActiveWindow.ActivePane.View.Type = WdViewType.wdNormalView Or _
            objword.ActiveWindow.ActivePane.View.Type = WdViewType.wdOutlineView Then
            objword.ActiveWindow.ActivePane.View.Type = WdViewType.wdPrintView
        End If
        objword.ActiveWindow.ActivePane.View.SeekView = WdSeekView.wdSeekCurrentPageHeader
        If objword.Selection.HeaderFooter.IsHeader = True Then
            objword.ActiveWindow.ActivePane.View.SeekView = WdSeekView.wdSeekCurrentPageFooter
        Else
            objword.ActiveWindow.ActivePane.View.SeekView = WdSeekView.wdSeekCurrentPageHeader
        End If
    End Sub
    ''' <summary>
    ''' Text fields are placed first and barcodes second, each in a separate pass over all pages.
    ''' </summary>
    Private Sub Generate_Barcodes()
        'Kopfzeile generieren
        Insert_TextFelder() 'vorher Insert_Kopfzeile
        ins_Barcode()
    End Sub
    ''' <summary>
    ''' Runs the same page walk as ins_Barcode but calls insert_Textfield on each page in the main
    ''' document. Textboxesi is reset here but is not advanced.
    ''' </summary>
    Private Sub Insert_TextFelder()
        Dim pNumber As String
        Dim pagecount As Long
        pagecount = objword.ActiveDocument.BuiltInDocumentProperties("NUMBER OF PAGES").value
        Textboxesi = 1
        'Wieder auf Seite 1
        objword.Selection.HomeKey(Unit:=WdUnits.wdStory)
        For i As Integer = 1 To pagecount
            pNumber = Str(i)
            'Pagenumber in der Textbox ist .Content.Start, Achtung auf
            'Seite 10, 100 etc, Checken
            If Left(pNumber, 1) = " " Then pNumber = Right(pNumber, Len(pNumber) - 1)
            'Datensatz wechseln, wenn Seite erreicht
            objword.Selection.GoTo(What:=WdGoToItem.wdGoToPage, Name:=pNumber)
            insert_Textfield()

            'Zurück ins Dokument
            objword.ActiveWindow.ActivePane.View.SeekView = WdSeekView.wdSeekMainDocument
        Next
    End Sub

    ''' <summary>
    ''' Opens the header of the first page in print layout, places the header bookmark there and
    ''' returns to the main document.
    ''' </summary>
    Private Sub Insert_Kopfzeile()
        objword.Selection.HomeKey(Unit:=WdUnits.wdStory)
        'Kopfzeile bearbeiten
        'Menü Ansicht->Kopf- und Fusszeile (Mainview muss sein)
        If objword.ActiveWindow.View.SplitSpecial <> WdSpecialPane.wdPaneNone Then
            objword.ActiveWindow.Panes(2).Close()
        End If
        If objword.ActiveWindow.ActivePane.View.Type = WdViewType.wdNormalView Or _
            objword.ActiveWindow.ActivePane.View.Type = WdViewType.wdOutlineView Then
            objword.ActiveWindow.ActivePane.View.Type = WdViewType.wdPrintView
        End If
        objword.ActiveWindow.ActivePane.View.SeekView = WdSeekView.wdSeekCurrentPageHeader
        set_headerbookmark()
        'Zurück ins Dokument
        objword.ActiveWindow.ActivePane.View.SeekView = WdSeekView.wdSeekMainDocument
    End Sub
    ''' <summary>
    ''' Sorts the generated PDFs into print jobs, first the regular documents and then the BL
    ''' documents. Each file found is moved to workdir and added to the open job, and its recipient
    ''' rows become Status 2 with the job id. A missing file marks its rows Status -1 with
    ''' Fehlercode 4. Jobs are saved when full and once more at the end of each pass.
    ''' </summary>
    Private Sub Create_Printjob()
        Dim rows() As DataRow
        Dim row As DataRow = Nothing

        AnzahlPrintJobs = 0

        'Verzeichnis bestimmen und ggf. anlegen:
        workdir = params.Pfad_Serienbrief_Daten & serienbriefnr.ToString & "\"
        druckjobdir = workdir & "Druckjob\"
        If Not Directory.Exists(workdir) Then
            Directory.CreateDirectory(workdir)
        End If
        If Not Directory.Exists(druckjobdir) Then
            Directory.CreateDirectory(druckjobdir)
        End If

        BMS_Log(BMS_Fnkt.BMSMessage, "EDKB09: Druckjob : " & serienbriefnr.ToString & ": Anz. Dokumente: " & GenerierteDokumente.Count.ToString, Enum_BMS_Typen.Information)
        BMS_Log(BMS_Fnkt.BMSMessage, "EDKB09: Druckjob : " & serienbriefnr.ToString & ": Anz. BL-Dokumente: " & GenerierteBLDokumente.Count.ToString, Enum_BMS_Typen.Information)

        MailText &= " Dok: " & GenerierteDokumente.Count.ToString & " / BL: " & GenerierteBLDokumente.Count.ToString

        'Kein Auftrag ausführen, wenn keine Dokumente vorhanden
        If GenerierteDokumente.Count = 0 And GenerierteBLDokumente.Count = 0 Then
            Exit Sub
        End If
        ' When Office2010 is off, the loop polls every 100 ms for the PDF named by PrintDokName.
        ' It stops once the file exists or after MaxWait minutes, and processing goes on either
        ' way.
        Dim endeZeit As DateTime = Now
        'Fall Fehler, danach rausspringen:
        endeZeit = DateAdd(DateInterval.Minute, params.MaxWait, endeZeit)
        'Dok eins warten:
        Dim warted As Boolean = False
        If params.Office2010 = False Then
            Do Until Now >= endeZeit Or warted = True
                If System.IO.File.Exists(params.Pfad_Pdf & PrintDokName) Then
                    warted = True
                End If
                System.Threading.Thread.Sleep(100)
            Loop
        End If
        For i As Integer = 1 To GenerierteDokumente.Count
            gendok = CType(GenerierteDokumente.Item(i), DruckJobData)
            rows = dsempfaenger.Tables(0).Select("IntEintragnr='" & gendok.eintragnr.ToString & "'")
            For Each row In rows
                Dim str As String = row("Partnernr")

            Next
        Next

        ' Job numbers count down from this start value, the number of jobs. Example: 150 documents
        ' at 100 per job give 2, so the jobs become 2 and 1. With no documents the number is 0.
        Druckjobnr = CInt(Math.Ceiling(GenerierteDokumente.Count / params.Anzahl_Dokumente_Druckjob))
        druckjobid = Druckjobnr.ToString & "_" & Format(Now, "yyyyMMddHHmmss")

        druckjobname = druckjobdir & "DF_" & Druckjobnr.ToString & "_" & Format(Now, "yyyyMMddHHmmss") & ".pdf"
        ' Resets the slot array so that every slot starts as Nothing.
        ReDim files(params.Anzahl_Dokumente_Druckjob)
        PrintCounter = 0
        first = True

        For i As Integer = 1 To GenerierteDokumente.Count
            gendok = CType(GenerierteDokumente.Item(i), DruckJobData)

            'Wenn PrintID, dann in den Printjob hauen
            Dim datei As String = params.Pfad_Pdf & gendok.dokumentid & ".pdf"
            Dim dateips As String = params.Pfad_Pdf & gendok.dokumentid & ".ps"
            Dim dateilog As String = params.Pfad_Pdf & gendok.dokumentid & ".log"
            Dim newdatei As String = workdir & gendok.dokumentid & ".pdf"
            'Falls das Dokument nicht da ist?
            If IO.File.Exists(datei) Then
                'Datei verschieben und später löschen.
                'Datei Generieren Prüfen und löschen
                IO.File.Move(datei, newdatei)
                'File delete:
                Try
                    IO.File.Delete(dateips)
                Catch
                End Try
                Try
                    IO.File.Delete(dateilog)
                Catch
                End Try
                addfile_to_printjob(newdatei)

                ' druckjobid is read after addfile_to_printjob, which may have rolled over to a
                ' new job. Each row therefore gets the id of the job that actually holds its file.
                rows = dsempfaenger.Tables(0).Select("IntEintragnr='" & gendok.eintragnr.ToString & "'")
                For Each row In rows
                    row("Dokumentid") = gendok.dokumentid
                    row("DokumentidBDR") = gendok.Dokumentidbdr
                    row("Ersteller") = gendok.ersteller
                    row("Status") = 2
                    row("BLKUNDE") = gendok.blkunde
                    row("DRUCKJOBID") = druckjobid
                Next
            Else
                rows = dsempfaenger.Tables(0).Select("IntEintragnr='" & gendok.eintragnr.ToString & "'")
                For Each row In rows
                    row("Dokumentid") = gendok.dokumentid
                    row("DokumentidBDR") = gendok.Dokumentidbdr
                    row("Ersteller") = gendok.ersteller
                    row("Status") = -1
                    row("Fehlercode") = 4
                    row("BLKUNDE") = gendok.blkunde
                    row("DRUCKJOBID") = ""
                Next
            End If

        Next
        ' Saves the last, partly filled job. An empty pass saves nothing.
        If PrintCounter > 0 Then
            Save_Printjob(druckjobname)
        End If


        ' After the one-second pause, the yyyyMMddHHmmss part of the BL job ids differs from every
        ' id created before it.
        Threading.Thread.Sleep(1000)
        AnzahlPrintJobs = 0
        ' The BL pass reuses the whole numbering scheme. Its job numbers also count down to 1,
        ' apart from the regular jobs.
        Druckjobnr = CInt(Math.Ceiling(GenerierteBLDokumente.Count / params.Anzahl_Dokumente_Druckjob))
        druckjobid = Druckjobnr.ToString & "_" & Format(Now, "yyyyMMddHHmmss")

        druckjobname = druckjobdir & "DF_" & Druckjobnr.ToString & "_" & Format(Now, "yyyyMMddHHmmss") & ".pdf"
        ReDim files(params.Anzahl_Dokumente_Druckjob)
        PrintCounter = 0
        first = True
        For i As Integer = 1 To GenerierteBLDokumente.Count
            gendok = CType(GenerierteBLDokumente.Item(i), DruckJobData)

            'Wenn PrintID, dann in den Printjob hauen
            Dim datei As String = params.Pfad_Pdf & gendok.dokumentid & ".pdf"
            Dim dateips As String = params.Pfad_Pdf & gendok.dokumentid & ".ps"
            Dim dateilog As String = params.Pfad_Pdf & gendok.dokumentid & ".log"
            Dim newdatei As String = workdir & gendok.dokumentid & ".pdf"
            If IO.File.Exists(datei) Then
                IO.File.Move(datei, newdatei)
                'File delete:
                Try
                    IO.File.Delete(dateips)
                Catch
                End Try
                Try
                    IO.File.Delete(dateilog)
                Catch
                End Try
                addfile_to_printjob(newdatei)
                rows = dsempfaenger.Tables(0).Select("IntEintragnr='" & gendok.eintragnr.ToString & "'")
                For Each row In rows
                    row("Dokumentid") = gendok.dokumentid
                    row("DokumentidBDR") = gendok.Dokumentidbdr
                    row("Ersteller") = gendok.ersteller
                    row("Status") = 2
                    row("BLKUNDE") = gendok.blkunde
                    row("DRUCKJOBID") = druckjobid
                Next
            Else
                rows = dsempfaenger.Tables(0).Select("IntEintragnr='" & gendok.eintragnr.ToString & "'")
                For Each row In rows
                    row("Dokumentid") = gendok.dokumentid
                    row("DokumentidBDR") = gendok.Dokumentidbdr
                    row("Ersteller") = gendok.ersteller
                    row("Status") = -1
                    row("Fehlercode") = 4
                    row("BLKUNDE") = gendok.blkunde
                    row("DRUCKJOBID") = ""
                Next
            End If
        Next
        If PrintCounter > 0 Then
            Save_Printjob(druckjobname)
        End If
    End Sub
    ''' <summary>
    ''' The job is checked before the file is added, so a job holds at most
    ''' Anzahl_Dokumente_Druckjob files. With 100 per job, the 101st file first saves files 1 to 100
    ''' under the current number. It then becomes slot 0 of a new job whose number is one lower and
    ''' which has a fresh id and name.
    ''' </summary>
    Private Sub addfile_to_printjob(ByVal filename As String)
        If PrintCounter >= params.Anzahl_Dokumente_Druckjob Then
            'Zuerst den PrintJOb speichern
            Save_Printjob(druckjobname)
            'Dann den nächsten anfangen
            Druckjobnr = Druckjobnr - 1
            druckjobid = Druckjobnr.ToString & "_" & Format(Now, "yyyyMMddHHmmss")

            druckjobname = druckjobdir & "DF_" & Druckjobnr.ToString & "_" & Format(Now, "yyyyMMddHHmmss") & ".pdf"
            PrintCounter = 0
            ReDim files(params.Anzahl_Dokumente_Druckjob)
            AnzahlPrintJobs = AnzahlPrintJobs + 1
        End If
        files(PrintCounter) = filename
        PrintCounter = PrintCounter + 1

    End Sub

    ''' <summary>
    ''' Copies the filled slots into a compact array and merges their pages in order into one PDF at
    ''' druckjobname. It then reads the saved file back and inserts it as a new edex_sb_druckjob
    ''' row. Any failure is rethrown to Create_Printjob.
    ''' </summary>
    Private Function Save_Printjob(ByVal Filename As String) As Boolean
        Dim GenerierteFiles() As String
        ' count starts at -1, so ReDim(count) gives exactly one slot per path. Three paths give
        ' count 2 and an array with indexes 0 to 2.
        Dim count As Integer = -1
        For Each fname As String In files
            If Not fname Is Nothing Then
                count = count + 1
            End If
        Next
        ReDim GenerierteFiles(count)

        'rausfiltern und übergeben:
        count = 0
        For Each fname As String In files
            If Not fname Is Nothing Then
                GenerierteFiles(count) = fname
                count = count + 1
            End If
        Next

        Dim outputDocument As PdfDocument = New PdfDocument()
        'Enable memory optimization. 
        outputDocument.EnableMemoryOptimization = True
        ' All pages of each input file are imported, from index 0 to Count - 1. Each input is
        ' closed right after its import.
        For Each file As String In GenerierteFiles
            'Load existing PDF documents.
            Dim inputDocument As PdfLoadedDocument = New PdfLoadedDocument(file)
            'Enable memory optimization. 
            inputDocument.EnableMemoryOptimization = True
            'Import specific page range of existing PDF document to new loaded PDF document.
            outputDocument.ImportPageRange(inputDocument, 0, inputDocument.Pages.Count - 1)
            'Remove the existing PDF document from memory.
            inputDocument.Close(True)
        Next

        'Save the PDF document.
        outputDocument.Save(druckjobname)
        outputDocument.Close()

        Dim conn As New SqlClient.SqlConnection
        ' The select on the mailing's existing jobs provides the table schema. The command builder
        ' derives the INSERT that da.Update runs for the new row.
        Dim da As New SqlClient.SqlDataAdapter("select * from edex_sb_druckjob where serienbriefnr=@serienbriefnr", conn)
        da.SelectCommand.Parameters.AddWithValue("@serienbriefnr", serienbriefnr)
        Dim cb As New SqlClient.SqlCommandBuilder(da)
        Dim ds As New DataSet
        Dim fs As New FileStream(Filename, FileMode.Open, FileAccess.Read)
        Dim b1(fs.Length) As Byte
        Try
            fs.Read(b1, 0, fs.Length)
            fs.Close()
            conn.ConnectionString = sConnectionString_edoka
            conn.Open()
            da.Fill(ds, "sbprintjob")
            'Datensatz hinzufügen
            Dim dr As DataRow = ds.Tables(0).NewRow()
            dr(1) = serienbriefnr
            dr(2) = 0
            dr(3) = Now
            dr(4) = Now
            dr(5) = 9999
            dr(6) = b1
            dr(7) = druckjobid
            dr(8) = 1
            ds.Tables(0).Rows.Add(dr)
            da.Update(ds, "sbprintjob")
        Catch ex As Exception
            fs.Close()
            conn.Close()
            Throw
        End Try
        fs = Nothing
        cb = Nothing
        ds = Nothing
        da = Nothing
        conn.Close()
        conn = Nothing
        Return True

    End Function
    ''' <summary>
    ''' Keeps only the digits of the input and pads them on the left to an even count. Each digit
    ''' pair from 00 to 99 becomes one character: pairs below 90 add 33 and higher pairs add 71.
    ''' "1234" gives pairs 12 and 34, which become Chr(45) and Chr(67), and the result is "{-C} ".
    ''' An input without digits gives "{} ".
    ''' </summary>
    Public Function Bar25I(ByVal BarTextIn As String) As String
        BarTextOut = ""
        BarTextIn = RTrim(LTrim(BarTextIn))
        TempString = ""
        ' Remove all non-numeric characters
        For II = 1 To Len(BarTextIn)
            If IsNumeric(Mid(BarTextIn, II, 1)) Then
                TempString = TempString & Mid(BarTextIn, II, 1)
            End If
        Next
        ' Pad on left with 0 to get even number of chars
        If (Len(TempString) Mod 2) = 1 Then
            TempString = "0" & TempString
        End If


        ' Do CheckSum
        For II = 1 To Len(TempString) Step 2
            CharValue = CLng(Mid(TempString, II, 2))
            If CharValue < 90 Then
                BarTextOut = BarTextOut & Chr(CharValue + 33)
            Else
                BarTextOut = BarTextOut & Chr(CharValue + 71)
            End If
        Next II
        barcodeout = "{" & BarTextOut & "} "
        Return barcodeout
    End Function

    ''' <summary>
    ''' Works like Bar25I but appends a check digit before the pair encoding. The digits are padded
    ''' to an odd count so that adding the check digit makes the count even.
    ''' </summary>
    Public Function Bar25Ics(ByVal BarTextIn As String) As String
        BarTextOut = ""
        BarTextIn = RTrim(LTrim(BarTextIn))
        TempString = ""
        ' Remove all non-numeric characters
        For II = 1 To Len(BarTextIn)
            If IsNumeric(Mid(BarTextIn, II, 1)) Then
                TempString = TempString & Mid(BarTextIn, II, 1)
            End If
        Next
        ' Pad on left with 0 to get even number of chars
        If (Len(TempString) Mod 2) = 0 Then
            TempString = "0" & TempString
        End If


        ' Digits in odd positions, counted from the left starting at 1, are weighted 3 and the
        ' others 1. For "123" the sum is 3*1 + 2 + 3*3 = 14, so the check digit is 10 - 4 = 6.
        ' That gives "1236", pairs 12 and 36, and "{-E} ".
        Sum = 0
        '  Calc CheckSum
        For II = 1 To Len(TempString)
            CharValue = CLng(Mid(TempString, II, 1))
            If ((II Mod 2) = 1) Then
                Sum = Sum + (3 * CharValue)
            Else
                Sum = Sum + CharValue
            End If
        Next II

        CheckSum = 10 - (Sum Mod 10)
        ' A sum that is a multiple of 10 gives 10 - 0 = 10, which is mapped to check digit 0. An
        ' input without digits becomes "0", then "00", and is encoded as "{!} ".
        If CheckSum = 10 Then CheckSum = 0
        TempString = TempString & Chr(48 + CheckSum)

        ' Do CheckSum
        For II = 1 To Len(TempString) Step 2
            CharValue = CLng(Mid(TempString, II, 2))
            If CharValue < 90 Then
                BarTextOut = BarTextOut & Chr(CharValue + 33)
            Else
                BarTextOut = BarTextOut & Chr(CharValue + 71)
            End If
        Next II
        barcodeout = "{" & BarTextOut & "} "
        Return barcodeout
    End Function


    Private Sub Set_Region()
        Dim posleft
        Dim postop
        Dim poswidth As Double
        Dim posheight
        Try
            Dim sqlc As New SqlClient.SqlCommand
            sqlc.CommandText = "dbo.sp_get_regionentextfeld"
            sqlc.CommandType = CommandType.StoredProcedure
            sqlc.Connection = conn_edoka.scoDBConnection

            'Connectionhandling
            sqlc.Connection.Open()

            Try
                sqlc.Parameters.Clear()
                sqlc.Parameters.Add(New SqlClient.SqlParameter("@Office_Vorlagennr", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, officevorlage.iOffice_vorlagenr.Value))
                sqlc.Parameters.Add(New SqlClient.SqlParameter("@Teamnr", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, serienbrief.iTeam.Value))
                sqlc.Parameters.Add(New SqlClient.SqlParameter("@dokumentid", SqlDbType.VarChar, 22, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, ""))
                sqlc.Parameters.Add(New SqlClient.SqlParameter("@dokumenttypnr", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, serienbrief.iDokumenttypnr.Value))
                sqlc.Parameters.Add(New SqlClient.SqlParameter("@PrintIt", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, 0))
                sqlc.Parameters.Add(New SqlClient.SqlParameter("@Left", SqlDbType.Float, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, 0))
                sqlc.Parameters.Add(New SqlClient.SqlParameter("@Top", SqlDbType.Float, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, 0))
                sqlc.Parameters.Add(New SqlClient.SqlParameter("@Width", SqlDbType.Float, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, 0))
                sqlc.Parameters.Add(New SqlClient.SqlParameter("@Height", SqlDbType.Float, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, 0))
                sqlc.Parameters.Add(New SqlClient.SqlParameter("@Inhalt", SqlDbType.VarChar, 255, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, ""))
                sqlc.Parameters.Add(New SqlClient.SqlParameter("@Font", SqlDbType.VarChar, 255, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, ""))
                sqlc.Parameters.Add(New SqlClient.SqlParameter("@FontSize", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, 0))
                sqlc.Parameters.Add(New SqlClient.SqlParameter("@Page", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, 0))
                sqlc.Parameters.Add(New SqlClient.SqlParameter("@Spacing", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, 0))
                sqlc.Parameters.Add(New SqlClient.SqlParameter("@AllCaps", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, 0))
                sqlc.ExecuteNonQuery()
                ' A @PrintIt of 0 means nothing is placed. The connection is closed here as well
                ' as in the Finally.
                If sqlc.Parameters("@printit").Value = 0 Then
                    'Keine Region definiert
                    sqlc.Connection.Close()
                    sqlc.Dispose()
                    Exit Sub
                End If
                objword.Selection.GoTo(What:=WdGoToItem.wdGoToPage, Name:=sqlc.Parameters("@page").Value.ToString)

                posleft = sqlc.Parameters("@Left").Value
                postop = sqlc.Parameters("@Top").Value
                poswidth = CType(sqlc.Parameters("@Width").Value, Double)
                posheight = sqlc.Parameters("@Height").Value

                HeaderFooterAnzeigen()

                'Vorhandene Placeholder löschen:
                For Each shp As Shape In objword.Selection.HeaderFooter.Shapes
                    If shp.Name = "RegionenTextFeld" Then
                        shp.Delete()
                    End If
                Next

                Dim shapeTextFeld As Shape = objword.Selection.HeaderFooter.Shapes.AddTextbox(Microsoft.Office.Core.MsoTextOrientation.msoTextOrientationHorizontal, posleft, postop, poswidth, posheight)
                shapeTextFeld.Name = "RegionenTextFeld"
                shapeTextFeld.Select()
                objword.Selection.ShapeRange.Line.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
                objword.Selection.ShapeRange.TextFrame.MarginLeft = 0
                objword.Selection.ShapeRange.TextFrame.MarginRight = 0
                objword.Selection.ShapeRange.TextFrame.MarginTop = 0
                objword.Selection.ShapeRange.TextFrame.MarginBottom = 0
                objword.Selection.TypeText(sqlc.Parameters("@Inhalt").Value)
                objword.Selection.Collapse()
                ' Extends the selection from the end of the typed text back to the start of its
                ' line, so the font settings that follow apply to that text.
                objword.Selection.HomeKey(Unit:=WdUnits.wdLine, Extend:=WdMovementType.wdExtend)
                objword.Selection.Font.Name = sqlc.Parameters("@Font").Value
                objword.Selection.Font.Size = sqlc.Parameters("@FontSize").Value
                objword.Selection.Font.Spacing = sqlc.Parameters("@Spacing").Value
                ' AllCaps is set only when @AllCaps is 1, so other values leave the current
                ' setting unchanged.
                If sqlc.Parameters("@Allcaps").Value = 1 Then
                    objword.Selection.Font.AllCaps = sqlc.Parameters("@Allcaps").Value
                End If

                'Zurück ins Dokument
                objword.ActiveWindow.ActivePane.View.SeekView = WdSeekView.wdSeekMainDocument

            Catch ex As Exception
            Finally
                sqlc.Connection.Close()
                sqlc.Dispose()
            End Try

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Builds a success text from MailText for msg 0, or an error text with counter for msg 1. Any
    ''' other msg leaves the subject and body empty. It sends the mail through dbo.SP_SendMail on
    ''' the shared connection. The result is False only when the procedure call fails, and a failed
    ''' open is ignored.
    ''' </summary>
    Public Function Sendmail(ByVal email As String, ByVal msg As Integer, ByVal counter As Integer) As Boolean
        Dim MessageText As String = ""
        Dim Betreff As String = ""
        Select Case msg
            Case 0
                Betreff = "EDKB09 - Return 0: Serienbriefgenerierung druchgeführt / " & Format(Now, "yyyyMMddHHmmss")
                MessageText = "Die Verarbeitung EDKB09 wurde ordnungsgemäss durchgeführt:" & vbCrLf & vbCrLf & MailText & vbCrLf & vbCrLf & "Dieses Mail wurde durch den Job EDKB09 ausgelöst" & vbCrLf & "------------------------------------------------"
            Case 1
                Betreff = "EDKB09 - Return 16: Fehler bei der Serienbriefgenerierung / " & Format(Now, "yyyyMMddHHmmss")
                MessageText = "Die Verarbeitung EDKB16 wurde nicht ordnungsgemäss durchgeführt:" & vbCrLf & vbCrLf & "Anzahl korrekt verarbeitet: " & counter.ToString & vbCrLf & vbCrLf & MailText & vbCrLf & vbCrLf & "Dieses Mail wurde durch den Job EDKB09 ausgelöst" & vbCrLf & "------------------------------------------------"
        End Select
        Dim cmd As New SqlCommand
        cmd.CommandText = "dbo.SP_SendMail"
        cmd.CommandType = CommandType.StoredProcedure

        Dim dt As DataTable = New DataTable()
        cmd.Parameters.Add(New SqlParameter("@email", SqlDbType.VarChar, 255, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, email))
        cmd.Parameters.Add(New SqlParameter("@betreff", SqlDbType.VarChar, 255, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Betreff))
        cmd.Parameters.Add(New SqlParameter("@meldung", SqlDbType.VarChar, 1024, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, MessageText))
        cmd.Connection = conn_edoka.scoDBConnection
        Try
            conn_edoka.OpenConnection()
        Catch
        End Try
        Sendmail = True
        Try
            cmd.ExecuteNonQuery()
        Catch e As Exception
            Sendmail = False
        Finally
            cmd.Dispose()
            conn_edoka.CloseConnection(True)
        End Try
    End Function
End Module
