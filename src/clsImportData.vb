' Builds an EDKB08 import file from the recipients of one serial letter and records which
' recipients were exported. The constructor loads the import layout into importdata.
' Create_Import_Data then walks the recipient table, and for each eligible row Write_Import_Files
' copies the recipient's PDF, appends an ADD row and sets hasdata. Only then is the import file
' written, and save_empfaenger stores the recipient dataset as an XML file and as bytes in
' edex_sb_empfaenger. clsLog opens a journal in Startlog, and InsertJournale adds entries to that
' journal.
Imports EDKB09.edokadb

Public Class clsImportData
    Dim dsempfaenger As DataSet
    Dim Serienbriefnr As Integer
    Dim importdata As New DataSet
    Dim sb As clsEdex_sb_serienbrief
    Dim hasdata As Boolean = False
    ''' <summary>
    ''' The DataSet reference is stored, so the "2" marks set in Write_Import_Files land in the
    ''' caller's recipient rows.
    ''' </summary>
    Public Sub New(ByRef DsEmpfaenger As DataSet, Serienbriefnr As Integer, ByVal sbdata As clsEdex_sb_serienbrief)
        Me.dsempfaenger = DsEmpfaenger
        Me.Serienbriefnr = Serienbriefnr
        sb = sbdata
        create_importdata()
    End Sub
    Private Sub create_importdata()
        ' Only the schema of the structure file is kept, because its rows are cleared. Adding a
        ' column whose name the file already defines would throw a duplicate-name error.
        importdata.ReadXml(ApplicationPath() + "edkb08struktur.xml")
        importdata.Tables(0).Rows.Clear()
        importdata.Tables(0).Columns.Add("BLKunde")
        importdata.Tables(0).Columns.Add("Dokumentidbdr")
        importdata.Tables(0).Columns.Add("Dokumentid")
        importdata.Tables(0).Columns.Add("Bezeichnung")
    End Sub
    Public Sub Create_Import_Data()
        Dim Row As DataRow
        ' An error in one row is journaled as a warning and the loop goes on with the next row.
        For i = 0 To dsempfaenger.Tables(0).Rows.Count - 1
            Try
                Row = dsempfaenger.Tables(0).Rows(i) 'Get Empfängerdataset
                ' Rows already marked "2" are skipped, so a second run over the same recipients
                ' exports only those still missing.
                If Row("Status") = "4" And Row("Dokument_Gedruckt") <> "2" Then 'Ausschliesslich Empfänger Exportieren welche versendet wurden und noch nicht
                    ' Write_Import_Files marks the row with "2" once it is in the import file.
                    If Row("partnernr") <> "" Then
                        Write_Import_Files(Row) 'Hhier werden die Logihen eingepflegt (Erkennung Datei produzieren , PDF und ect!)
                    End If

                End If
            Catch ex As Exception
                BMS_Log(BMS_Fnkt.BMSMessage, "EDKB09: Serienbrief " & Serienbriefnr.ToString & ": Export EDKB08: " & ex.Message, Enum_BMS_Typen.Warnung)
            End Try
        Next
        ' The import file and the marked recipients are saved only if at least one row was added.
        If hasdata = True Then
            'Daten Wurden erkannt und geschrieben, darf er gepsichert werden. 
            importdata.WriteXml(Params.Pfad_EDKB08 + "SBImport_" + Format(Now, "yyyyMMddHHmmss") + ".ind")
            ' save_empfaenger signals failure by returning False rather than throwing, and that
            ' result is not checked here.
            save_empfaenger()
        End If


    End Sub

    Private Sub Write_Import_Files(ByRef empfaenger As DataRow)
        'Prüfe ob der Dolument Typ NuR NATIVE ist 
        'Checkn ob dokumentId in erdafen vorhanden ist 
        'KoIere Datei dokumentId 
        'Pfad zur Serienbreif welche Kopiert werden muss 'languagenr
        Dim path_serienbrief As String
        Dim path_to_copy As String
        ' The document type comes from the serial letter, not the row, so it is read again for
        ' every eligible recipient but gives the same answer within one run.
        Dim dokumenttyp As New clsDokumenttyp
        dokumenttyp.cpMainConnectionProvider = conn_edoka
        dokumenttyp.iDokumenttypnr = sb.iDokumenttypnr.Value
        dokumenttyp.SelectOne()
        ' Document types that are native only are not exported. An error while reading the
        ' type is passed on, and the row is left unmarked.
        If dokumenttyp.bNurnative.Value = True Then
            dokumenttyp.Dispose()
            Exit Sub
        End If
        dokumenttyp.Dispose()

        ' For Serienbriefnr 123 and Dokumentid "ABC", this reads ...\123\ABC.pdf and copies it to
        ' Pfad_EDKB08\ABC.pdf, overwriting any existing file. Without the source PDF, the row is
        ' neither added nor marked, so a later run tries it again.
        path_serienbrief = Params.Pfad_Serienbrief_Daten + Serienbriefnr.ToString() + "\" + empfaenger("Dokumentid") + ".pdf"
        path_to_copy = Params.Pfad_EDKB08 + empfaenger("Dokumentid") + ".pdf"

        If IO.File.Exists(path_serienbrief) = True Then
            IO.File.Copy(path_serienbrief, path_to_copy, True)
            'Schreibe Import Datei
            Dim i As Integer = 0
            ' Each of the first 40 columns is set to an empty string. If the table has fewer
            ' columns, the index error ends the loop and the empty Catch swallows it. Columns past
            ' 40 stay DBNull.
            Dim frow = importdata.Tables(0).NewRow()
            Try
                While i < 40

                    frow.Item(i) = ""
                    i += 1
                End While
            Catch
            End Try
            frow.Item("Funktion") = "ADD"
            frow.Item("PARTNERNR") = empfaenger("Partnernr")
            frow.Item("Dokumenttypnr") = sb.iDokumenttypnr.Value
            frow.Item("dateiname") = empfaenger("Dokumentid") + ".pdf"
            frow.Item("Dateiformat") = "PDF"
            frow.Item("Archivdatum") = Now.ToString
            ' get_tgnummer takes an Integer, so the Ersteller value is converted implicitly; a
            ' non-numeric value throws here and is logged by the caller.
            frow.Item("Ersteller") = get_tgnummer(empfaenger("Ersteller"))
            frow.Item("HERKUNFTSAPPLIKATION") = "EDKB09"
            frow.Item("Dokumentid") = empfaenger("Dokumentid")
            frow.Item("Dokumentidbdr") = empfaenger("Dokumentidbdr")

            ' When the serial letter is a BL dossier, the recipient's own BLKUNDE flag goes into
            ' the import. Otherwise BL customers are journaled for physical filing and the import
            ' always gets "0". An exception from that journal insert reaches Create_Import_Data
            ' after the PDF has already been copied.
            If sb.iBldossier.Value.ToString = "1" Then
                frow.Item("BLKunde") = empfaenger("BLKUNDE")

            Else
                If empfaenger("BLKunde") = "1" Then
                    insert_sb_bl_physiche_ablage_journal(Serienbriefnr, sb.sBezeichnung.Value.ToString, get_tgnummer(CInt(empfaenger("Ersteller"))), CInt(empfaenger("Partnernr")), empfaenger("DokumentID"))
                End If
                frow.Item("BLKunde") = "0"
            End If
            frow.Item("Bezeichnung") = sb.sBezeichnung.Value

            ' For serial letter 123 this gives "Serienbriefnr;123".
            frow.Item("DOKUMENTWERT2") = "Serienbriefnr;" + Serienbriefnr.ToString
            importdata.Tables(0).Rows.Add(frow)
            hasdata = True
            empfaenger("Dokument_Gedruckt") = "2"
        End If

    End Sub
    ''' <summary>
    ''' The journal connection is opened only around the insert. On error it is closed and the
    ''' exception rethrown, so Create_Import_Data logs it as a warning for that row.
    ''' </summary>
    Private Sub insert_sb_bl_physiche_ablage_journal(ByVal sbnr As Integer, ByVal bezeichnung As String, ByVal tgnummer As String, ByVal partnernr As Integer, ByVal dokumentid As String)
        Try
            Dim BlPhysicheablage As New clsSerienbrief_BL_Physiche_Ablage
            BlPhysicheablage.cpMainConnectionProvider = conn_journale
            BlPhysicheablage.iSerienbriefnr = sbnr
            BlPhysicheablage.sBezeichnung = bezeichnung
            BlPhysicheablage.sTGNumer_Ersteller = tgnummer
            BlPhysicheablage.iPartnernr = partnernr
            BlPhysicheablage.sDokumentid = dokumentid
            BlPhysicheablage.daTimestampe = Now
            conn_journale.OpenConnection()
            BlPhysicheablage.Insert()
            conn_journale.CloseConnection(True)
            BlPhysicheablage.Dispose()
        Catch ex As Exception
            conn_journale.CloseConnection(True)
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Resolves an employee number to its TG number. Any error in the lookup returns the number
    ''' itself as text; for example, 4711 becomes "4711". The Finally disposes the record on both
    ''' paths.
    ''' </summary>
    Private Function get_tgnummer(ByVal mitarbeiternr As Integer) As String
        Dim mitarbeiter As New clsMitarbeiter
        Try
            mitarbeiter.cpMainConnectionProvider = conn_edoka
            mitarbeiter.iMitarbeiternr = mitarbeiternr
            mitarbeiter.SelectOne()
            Return mitarbeiter.sTgnummer.Value
        Catch
            Return mitarbeiternr.ToString
        Finally
            mitarbeiter.Dispose()
        End Try
    End Function
    Private Function save_empfaenger() As Boolean
        Try
            '============================================
            '   write EmpfängerDATA bin file 
            '============================================
            Dim empfaengerBinFile As String
            ' For serial letter 123 the file is 123_empfaenger.xml in the serial letter data
            ' folder; it is overwritten on each save.
            empfaengerBinFile = Params.Pfad_Serienbrief_Daten + Serienbriefnr.ToString + "_empfaenger.xml"
            dsempfaenger.WriteXml(empfaengerBinFile)

            'connection to edoka
            Dim ce As New SqlClient.SqlConnection
            Dim da As New SqlClient.SqlDataAdapter("select * from edex_sb_empfaenger where serienbriefnr=@serienbriefnr", ce)
            da.SelectCommand.Parameters.AddWithValue("@serienbriefnr", Serienbriefnr)
            ' The command builder derives the INSERT and UPDATE statements that da.Update uses
            ' from the select statement.
            Dim myCommandBuilder As New SqlClient.SqlCommandBuilder(da)
            Dim dsse As New DataSet

            Dim binfile As New System.IO.FileStream(empfaengerBinFile, IO.FileMode.Open, IO.FileAccess.Read)

            ' A VB array bound is the highest index, so the array holds Length + 1 bytes and the
            ' last byte stays 0.
            Dim in_bytes(binfile.Length) As Byte
            Try
                'Lade empfängerdaten als byte 
                binfile.Read(in_bytes, 0, binfile.Length)
                binfile.Close()
                ce.ConnectionString = sConnectionString_edoka
                ce.Open()
                da.Fill(dsse, "empf")
                Dim ro As DataRow
                ' With no stored row, a new one is built by column position: index 1 takes the
                ' serial letter number and index 2 the bytes. Otherwise only the bytes of the
                ' first matching row are replaced.
                If dsse.Tables(0).Rows.Count = 0 Then
                    ro = dsse.Tables(0).NewRow
                    ro(1) = Serienbriefnr
                    ro(2) = in_bytes
                    dsse.Tables(0).Rows.Add(ro)
                    da.Update(dsse, "empf")
                Else
                    ro = dsse.Tables(0).Rows(0)
                    ro(2) = in_bytes
                    da.Update(dsse, "empf")
                End If

            Catch ex As Exception
                ' Errors after the file is opened close the file and the connection here. Earlier
                ' errors, such as in WriteXml or opening the file, reach the outer Catch. Both
                ' paths return False.
                binfile.Close()
                ce.Close()
                Return False
            End Try

            binfile = Nothing
            myCommandBuilder = Nothing
            dsse = Nothing
            da = Nothing
            ce.Close()
            ce = Nothing
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class


''' <summary>
''' Startlog must run before InsertJournale, because it creates the journal row whose number every
''' entry is linked to. Until then m_journalid is 0.
''' </summary>
Public Class clsLog

    Private m_journalid As Long
    Private m_applikationid As Long

    Private clsapplikation As edokadb.clsJournalApplikation
    Private clsjournal As edokadb.clsJournal
    Private clsjournaleintrag As edokadb.clsJournaleintrag

    Public Sub New()
        clsapplikation = New edokadb.clsJournalApplikation
        clsjournal = New edokadb.clsJournal
        clsjournaleintrag = New edokadb.clsJournaleintrag
    End Sub

    Public Sub Startlog(ByVal ApplicationID As Integer)
        clsapplikation.iApplikationnr = ApplicationID
        clsapplikation.cpMainConnectionProvider = conn_journale
        clsapplikation.SelectOne()
        ' The application number is taken from the loaded record rather than from the argument.
        m_applikationid = clsapplikation.iApplikationnr.Value

        clsjournal.daStart = Now
        clsjournal.iApplikationnr = m_applikationid
        clsjournal.bFehlerhaft = False
        clsjournal.sFehlerbeschreibung = ""
        clsjournal.cpMainConnectionProvider = conn_journale
        conn_journale.OpenConnection()
        ' The insert fills iJournalnr with the new journal's number, which is kept for later
        ' entries.
        clsjournal.Insert()
        m_journalid = clsjournal.iJournalnr.Value
        conn_journale.CloseConnection(True)
    End Sub

#Region "Enumeration InfoTyp"
    Enum Enum_InfoTyp
        Keine = 0
        Information = 1
        Warnung = 2
        Fehler = 3
    End Enum
#End Region

    Public Sub InsertJournale(ByVal Message As String, ByVal sTyp As Enum_InfoTyp)


        ' The same entry object is reused for every call; only its time and text change, and the
        ' message is also written to the console.
        clsjournaleintrag.iJournalnr = m_journalid
        clsjournaleintrag.daDatumzeit = Now
        clsjournaleintrag.sEintrag = Message
        clsjournaleintrag.cpMainConnectionProvider = conn_journale

        Console.WriteLine(Message)

        conn_journale.OpenConnection()
        clsjournaleintrag.Insert()
        conn_journale.CloseConnection(True)
    End Sub

End Class
