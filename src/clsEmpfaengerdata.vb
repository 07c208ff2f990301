' Keeps the recipient DataSet of one Serienbriefnr in the database as an XML blob and turns it
' into a merge data table. Get_Empfaenger must run first: it refills the caller's DataSet from the
' blob by way of a temporary XML file, and save writes the DataSet back the same way.
' Vorlagendaten_aufbreiten selects the rows with Status '1' and adds one column for each
' UsedFelder entry. It then recreates the SQL Server table EDKB09_<nr>, writes the rows into it
' and runs a stored procedure whose result rows get generated document keys.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop
Public Class clsEmpfaengerdata

    ''' <summary>
    ''' The caller's own DataSet object: Load_Empfaenger clears and refills it in place, and
    ''' Datentabelle_Generieren adds columns to its tables, so the caller sees both changes.
    ''' </summary>
    Private dsempfaenger As DataSet
    Private Serienbriefnr As Integer
    ''' <summary>
    ''' After Fill_And_Get_Data, holds the id that follows the last one used for a key.
    ''' </summary>
    Private Dokid As Integer

    ''' <summary>
    ''' Only stores references; no data is loaded until Get_Empfaenger is called.
    ''' </summary>
    Public Sub New(ByRef DsEmpfaenger As DataSet, ByVal Serienbriefnr As Integer)
        Me.dsempfaenger = DsEmpfaenger
        Me.Serienbriefnr = Serienbriefnr
    End Sub

    Public Sub Get_Empfaenger()
        Load_Empfaenger()
    End Sub

    Public Function Vorlagendaten_aufbreiten() As DataTable
        Return Datentabelle_Generieren()
    End Function

    Public Sub save()
        ' save_empfaenger reports failure as False rather than throwing; this turns that into an
        ' exception naming the Serienbriefnr.
        If save_empfaenger() = False Then Throw New Exception("Serienbrief: " & Serienbriefnr.ToString & ": Empfängerdaten konnten nicht gespeichert werden")
    End Sub

    ''' <summary>
    ''' Stores the recipient DataSet as XML bytes in edex_sb_empfaenger, one row per Serienbriefnr.
    ''' Returns False instead of throwing; save throws on False.
    ''' </summary>
    Private Function save_empfaenger() As Boolean

        Dim myException As Exception
        Dim fname As String
        Dim scoconn As SqlClient.SqlConnection
        Dim sdaEmpfaenger As SqlClient.SqlDataAdapter
        Dim cb As SqlClient.SqlCommandBuilder
        Dim ds As DataSet
        Dim myStream As System.IO.FileStream
        Dim Data() As Byte

        Try

            ' Same file path that Load_Empfaenger uses, so both directions go through one
            ' temporary XML file per Serienbriefnr.
            fname = Params.Pfad_Serienbrief_Daten & Serienbriefnr.ToString & "_empfaenger.xml"

            dsempfaenger.WriteXml(fname)
            scoconn = New SqlClient.SqlConnection
            sdaEmpfaenger = New SqlClient.SqlDataAdapter(("select * from edex_sb_empfaenger where serienbriefnr=" & Str(Serienbriefnr)), scoconn)
            ' The command builder generates the insert and update commands that Update uses below;
            ' it needs the selected table to expose a key column to build the update.
            cb = New SqlClient.SqlCommandBuilder(sdaEmpfaenger)
            ds = New DataSet

            myStream = New System.IO.FileStream(fname, IO.FileMode.Open, IO.FileAccess.Read)
            ' ReDim Data(n) gives n+1 elements, so the stored blob carries one extra zero byte;
            ' Load_Empfaenger writes only UBound bytes, which drops it again. For a 1000-byte
            ' file, 1001 bytes are stored and 1000 are written back.
            ReDim Data(CInt(myStream.Length))
            Try
                myStream.Read(Data, 0, CInt(myStream.Length))
                myStream.Close()
                scoconn.ConnectionString = sConnectionString_edoka
                scoconn.Open()
                sdaEmpfaenger.Fill(ds, "empf")

                Dim newrow As DataRow
                ' No row yet, so one is inserted. Columns are addressed by position: 1 is the
                ' Serienbriefnr and 2 the blob, so the table's column order must match.
                If ds.Tables(0).Rows.Count = 0 Then
                    newrow = ds.Tables(0).NewRow
                    newrow.Item(1) = Serienbriefnr
                    newrow.Item(2) = Data
                    ds.Tables(0).Rows.Add(newrow)
                    sdaEmpfaenger.Update(ds, "empf")
                Else
                    ' An existing row keeps its key and gets only its blob replaced; only the
                    ' first returned row is touched.
                    newrow = ds.Tables(0).Rows(0)
                    newrow.Item(2) = Data
                    sdaEmpfaenger.Update(ds, "empf")
                End If
            Catch myException
                myStream.Close()
                scoconn.Close()
                Return False
            End Try
            myStream = Nothing
            cb = Nothing
            ds = Nothing
            sdaEmpfaenger = Nothing
            scoconn.Close()
            scoconn = Nothing
            Return True

        Catch myException
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Compares only the first two characters of each column name, so a Prefix of any other length
    ''' never matches. Only the first matching column is removed, and the result tells whether one
    ''' was.
    ''' </summary>
    Private Function hascoltodelete(ByRef edata As DataTable, ByVal Prefix As String) As Boolean

        Dim i As Integer
        Dim BeginPraefix As String = ""
        For i = 0 To edata.Columns.Count - 1
            If Left(edata.Columns(i).ColumnName, 2) = Prefix Then
                BeginPraefix = edata.Columns(i).ColumnName
                Exit For
            End If
        Next

        If BeginPraefix <> "" Then
            edata.Columns.Remove(BeginPraefix)
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Must run once per loaded DataSet, because it adds the IntEintragnr, TempFeldname and Fnkt
    ''' columns and adding an existing column name throws; calling Get_Empfaenger again rebuilds the
    ''' tables.
    ''' </summary>
    Private Function Datentabelle_Generieren() As DataTable

        Dim dt As DataTable
        Dim dr As DataRow
        Dim i As Integer


        Dim xname As String
        Dim pk() As DataColumn
        Dim dc As DataColumn
        Dim selview As DataView
        Dim myrow As DataRowView
        Dim hasmehrO As Boolean


        ''Üherstetzungstabelle aufbauen und meherer Aufträge Flag  suchen

        Try

            dt = New DataTable

            ReDim pk(0)

            ' Numbers the rows 0 to n-1 and makes that column the primary key, so every row has a
            ' unique key even when its other values repeat.
            dsempfaenger.Tables(0).Columns.Add("IntEintragnr")
            For i = 0 To dsempfaenger.Tables(0).Rows.Count - 1
                dsempfaenger.Tables(0).Rows(i).Item("IntEintragNr") = i
            Next i

            dc = dsempfaenger.Tables(0).Columns("IntEintragnr")
            pk(0) = dc

            dsempfaenger.Tables(0).PrimaryKey = pk

            ' Matches the name of the SQL table that Create_SQL_Server_Table builds.
            dt.TableName = "EDKB09_" & Serienbriefnr.ToString

            ' Copies the column names in the same order, so ImportRow below can fill values by
            ' name, and column 0 later becomes NRPAR00.
            For i = 0 To dsempfaenger.Tables(0).Columns.Count - 1
                dt.Columns.Add(dsempfaenger.Tables(0).Columns(i).ColumnName)
            Next i

            i = 0

            selview = New DataView(dsempfaenger.Tables(0), "Status='1'", _
                                    "Partnernr, Name, Vorname", DataViewRowState.CurrentRows)

                For Each myrow In selview
                    dt.ImportRow(myrow.Row)
                    i = i + 1
                    ' The limit is checked after each import: a limit of 5 imports at most 5 rows,
                    ' while a limit of 0 or less still imports the first row.
                    If i >= Params.Anzahl_Dokumente_Auftrag Then Exit For
                Next

                ' Makes sure UsedFelder has an entry with Nr 33; if none exists, a row with fixed
                ' values is added so that field always gets a column.
                hasmehrO = False
                For i = 0 To dsempfaenger.Tables("UsedFelder").Rows.Count - 1
                    If dsempfaenger.Tables("UsedFelder").Rows(i).Item("Nr") = 33 Then
                        hasmehrO = True
                    End If
                Next

                If Not hasmehrO Then
                    dr = dsempfaenger.Tables("UsedFelder").NewRow
                    dr(0) = 33
                    dr(1) = "TGEDKCompanyBBEB99"
                    dr(2) = ""
                    dr(3) = "TGEDKCompanyBBEB99"
                    dr(4) = ""
                    dsempfaenger.Tables("UsedFelder").Rows.Add(dr)
                End If

                ' For each UsedFelder row, Fnkt holds the base field name and TempFeldname the
                ' actual column name used in dt.
                dsempfaenger.Tables("UsedFelder").Columns.Add("TempFeldname")
                dsempfaenger.Tables("UsedFelder").Columns.Add("Fnkt")

                For i = 0 To dsempfaenger.Tables("UsedFelder").Rows.Count - 1

                    '''Existenz des Feldes prüfen

                    If dsempfaenger.Tables("UsedFelder").Rows(i).Item("Nr") <> 0 Then
                        ' A nonzero Nr gives the name from the number, e.g. Nr 33 gives "F_09_33";
                        ' Nr 0 uses the row's Beginntextmarke value with "I_09_" instead.
                        xname = "F_09_" + dsempfaenger.Tables("UsedFelder").Rows(i).Item("Nr")
                        dsempfaenger.Tables("UsedFelder").Rows(i).Item("fnkt") = xname
                        ' Insert_DT_Column may append a suffix, so TempFeldname can differ from
                        ' Fnkt.
                        xname = Insert_DT_Column(dt, xname)
                        dsempfaenger.Tables("UsedFelder").Rows(i).Item("Tempfeldname") = xname
                    Else
                        xname = "I_09_" + dsempfaenger.Tables("UsedFelder").Rows(i).Item("Beginntextmarke")
                        dsempfaenger.Tables("UsedFelder").Rows(i).Item("fnkt") = xname
                        xname = Insert_DT_Column(dt, xname)
                        dsempfaenger.Tables("UsedFelder").Rows(i).Item("Tempfeldname") = xname
                    End If

                Next

            ' Order matters: the SQL table is built from dt's final columns before the rows are
            ' written, and only then is the stored procedure run with the number of rows written.
            Create_SQL_Server_Table(dt)

            Save_Data_To_Temptable(dt)

            Return Fill_And_Get_Data(dt.Rows.Count)

        Catch ex As Exception

            ' Only the message text of the original error is kept.
            Throw New Exception("Serienbrief: " & Serienbriefnr.ToString & ": Generierung der Datentabelle ist fehlgeschlagen:" & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Counts existing columns whose names start with colname, ignoring case, and appends that
    ''' count. If "F_09_33" exists, the next one becomes "F_09_33_1", then "F_09_33_2". The test is
    ''' on a prefix, so "F_09_3" also counts "F_09_33".
    ''' </summary>
    Private Function Insert_DT_Column(ByRef dt As DataTable, ByVal colname As String) As String

        Dim dc As DataColumn
        Dim Cnt As Integer = 0

        For Each dc In dt.Columns

            If UCase(Left(dc.ColumnName, Len(colname))) = UCase(colname) Then
                Cnt += 1
            End If
        Next

        If Cnt > 0 Then
            colname = colname & "_" & Cnt.ToString
        End If

        dt.Columns.Add(colname)

        Return colname

    End Function

    Private Function Fill_And_Get_Data(ByVal rowcount As Integer) As DataTable

        Dim rowix As Integer
        Dim cmd As New SqlClient.SqlCommand
        Dim dt As DataTable
        Dim da As SqlClient.SqlDataAdapter


        ' The command timeout comes from Params, not from the connection.
        cmd.CommandTimeout = Params.TimeOutKleinAuftraege
        dt = New DataTable
        da = New SqlClient.SqlDataAdapter(cmd)

        cmd.CommandText = "dbo.sp_edex_sb_fill_sbdata"
        cmd.CommandType = CommandType.StoredProcedure
        ' Uses the shared connection; Fill opens and closes it itself when it is closed.
        cmd.Connection = conn_edoka.scoDBConnection

        Try

            cmd.Parameters.Add(New SqlClient.SqlParameter("@serienbriefnr", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Serienbriefnr))
            cmd.Parameters.Add(New SqlClient.SqlParameter("@ROWCOUNT", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, rowcount))
            cmd.Parameters.Add(New SqlClient.SqlParameter("@dokumentid", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, 0))
            cmd.Parameters.Add(New SqlClient.SqlParameter("@bedr", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, 0))

            da.Fill(dt)

            ' Output parameters are readable here because Fill has already closed its reader.
            Dokid = cmd.Parameters("@dokumentid").Value()
            ' Keys come from consecutive ids. With @dokumentid 100 and @bedr 1, two rows get
            ' 100/101 and 102/103; with @bedr 0 they get 100 and 101.
            For rowix = 0 To dt.Rows.Count - 1

                dt.Rows(rowix).Item("Dokumentid") = Generate_Key(Dokid)
                Dokid = Dokid + 1

                If cmd.Parameters("@bedr").Value = 1 Then
                    dt.Rows(rowix).Item("dokumentidbdr") = Generate_Key(Dokid)
                    Dokid = Dokid + 1
                End If

            Next

            Return dt

        Catch myException As Exception
            Throw New Exception("sp_check_dokumentreaktivierung::" + cmd.CommandText + "::Error occured." + myException.Message, myException)
        Finally
            cmd.Dispose()
            da.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Drops and recreates EDKB09_&lt;nr&gt; with one text column per column of dt.
    ''' </summary>
    Private Sub Create_SQL_Server_Table(ByRef dt As DataTable)

        Try

            Dim sqls As String
            Dim sqlc As String
            Dim scoconn As SqlClient.SqlConnection
            Dim comdel As SqlClient.SqlCommand
            Dim comcrea As SqlClient.SqlCommand
            Dim colcounter As Integer


            ' The drop runs first and its errors are ignored, so a missing table does not stop the
            ' create.
            sqls = "Drop Table dbo.EDKB09_" & Serienbriefnr.ToString

            ' Column 0 is always NRPAR00 varchar(11), whatever dt's first column is called, which
            ' is why the loop starts at 1.
            sqlc = "Create Table dbo.EDKB09_" & Serienbriefnr.ToString & "( NRPAR00 varchar(11),"

            For colcounter = 1 To dt.Columns.Count - 1
                sqlc = sqlc & "[" & dt.Columns(colcounter).ColumnName & "] varchar(255),"
            Next

            ' Removes the trailing comma. For columns A, B, C this yields "Create Table
            ' dbo.EDKB09_7( NRPAR00 varchar(11),[B] varchar(255),[C] varchar(255))".
            sqlc = Left(sqlc, Len(sqlc) - 1)
            sqlc = sqlc & ")"

            scoconn = New SqlClient.SqlConnection
            scoconn.ConnectionString = sConnectionString_edoka
            scoconn.Open()

            comdel = New SqlClient.SqlCommand(sqls, scoconn)

            Try
                comdel.ExecuteNonQuery()
            Catch

            End Try

            comcrea = New SqlClient.SqlCommand(sqlc, scoconn)

            Try
                comcrea.ExecuteNonQuery()
            Finally
                scoconn.Close()
            End Try

        Catch ex As Exception
            Throw New Exception("Serienbrief: " & Serienbriefnr.ToString & ": Temp. Tabelle konnte nicht erstellt werden:" & ex.Message)
        End Try


    End Sub

    Private Sub Save_Data_To_Temptable(ByRef dt As DataTable)

        Dim dta As DataTable
        Dim scoconn As SqlClient.SqlConnection
        Dim sdaEmpfaenger As SqlClient.SqlDataAdapter
        Dim cb As SqlClient.SqlCommandBuilder

        ' Works on a copy so that renaming the first column leaves dt unchanged.
        dta = dt.Copy

        ' The adapter maps columns by name, so column 0 must carry the SQL column name.
        dta.Columns(0).ColumnName = "NRPAR00"

        scoconn = New SqlClient.SqlConnection
        sdaEmpfaenger = New SqlClient.SqlDataAdapter(("Select * from EDKB09_" & Serienbriefnr.ToString), scoconn)
        cb = New SqlClient.SqlCommandBuilder(sdaEmpfaenger)
        scoconn.ConnectionString = sConnectionString_edoka
        scoconn.Open()
        Try
            ' Sends each row according to its RowState, using the commands generated by the
            ' builder.
            sdaEmpfaenger.Update(dta)
        Finally
            scoconn.Close()
        End Try


    End Sub

    Private Sub Load_Empfaenger()


        Dim myException As Exception
        Dim fname As String
        Dim scoconn As SqlClient.SqlConnection
        Dim sdaEmpfaenger As SqlClient.SqlDataAdapter
        Dim cb As SqlClient.SqlCommandBuilder
        Dim ds As DataSet
        Dim row As DataRow
        Dim myStream As System.IO.FileStream
        Dim Data() As Byte
        Dim Len As Long

        fname = Params.Pfad_Serienbrief_Daten & Serienbriefnr.ToString & "_empfaenger.xml"

        ' Removes a leftover file so the new one starts empty; a failed delete is only logged.
        If System.IO.File.Exists(fname) = True Then
            Try
                System.IO.File.Delete(fname)
            Catch myException
                BMS_Log(BMS_Fnkt.BMSMessage, "EDKB09: EDKB09: Load_Empfaenger :" & Serienbriefnr.ToString & myException.Message, Enum_BMS_Typen.Information)
            End Try
        End If

        Try

            ' Clears the caller's tables so ReadXml builds them fresh.
            dsempfaenger.Tables.Clear()

            scoconn = New SqlClient.SqlConnection
            sdaEmpfaenger = New SqlClient.SqlDataAdapter(("select * from edex_sb_empfaenger where serienbriefnr=" & Str(Serienbriefnr)), scoconn)
            cb = New SqlClient.SqlCommandBuilder(sdaEmpfaenger)
            ds = New DataSet

            Try

                scoconn.ConnectionString = sConnectionString_edoka
                scoconn.Open()
                sdaEmpfaenger.Fill(ds, "empf")

                ' With no stored row, only a message box is shown and the DataSet stays empty, so
                ' Vorlagendaten_aufbreiten would then fail on Tables(0).
                If ds.Tables(0).Rows.Count = 0 Then
                    MsgBox("Empfänger konnten nicht geladen werden.")
                Else
                    row = ds.Tables(0).Rows(0)
                    Data = CType(row.Item(2), Byte())
                    ' UBound is the length minus one, which drops the extra byte that
                    ' save_empfaenger stores.
                    Len = UBound(Data)
                    myStream = New System.IO.FileStream(fname, IO.FileMode.OpenOrCreate, IO.FileAccess.Write)
                    myStream.Write(Data, 0, CType(Len, Integer))
                    myStream.Close()
                    myStream = Nothing

                    dsempfaenger.ReadXml(fname)

                End If

            Catch myException
                scoconn.Close()
                Throw
            End Try
            cb = Nothing
            ds = Nothing
            sdaEmpfaenger = Nothing
            scoconn.Close()
            scoconn = Nothing


        Catch myException
            Throw New Exception("Serienbrief: " & Serienbriefnr.ToString & ": Empfängerdaten konnten nicht aus der DB gelesen werden:" & myException.Message)
        Finally
            ' The temporary file is removed on every path, and delete errors are ignored.
            Try
                System.IO.File.Delete(fname)
            Catch myException
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Builds "OFFEDK000", the year, the key padded to 8 digits, and a check digit. Key 42 gives
    ''' "OFFEDK000" + year + "00000042" + one digit.
    ''' </summary>
    Function Generate_Key(ByVal key As Long) As String

        Dim temp As String

        Generate_Key = "OFFEDK000"

        ' Str puts a leading space before non-negative numbers; the loop strips it.
        temp = Str(Year(Now))
        Do While Left(temp, 1) = " "
            temp = Right(temp, Len(temp) - 1)
        Loop
        Generate_Key = Generate_Key & temp

        temp = Str(key)
        Do While Left(temp, 1) = " "
            temp = Right(temp, Len(temp) - 1)
        Loop

        ' Pads short keys to 8 digits; keys with more digits are kept whole.
        Do While Len(temp) < 8
            temp = "0" & temp
        Loop

        Generate_Key = Generate_Key & temp

        ' For a four-digit year, the last 15 characters are "000", the year and the 8 key digits.
        temp = Pruefziffer(Right(Generate_Key, 15))
        Do While Left(temp, 1) = " "
            temp = Right(temp, Len(temp) - 1)
        Loop

        Generate_Key = Generate_Key & temp

    End Function

    ''' <summary>
    ''' Computes one check digit from a digit string using a 10x10 table and a final lookup.
    ''' </summary>
    Function Pruefziffer(ByVal zahl As String) As String

        Dim modett(9, 9) As Integer
        Dim modetu(9) As Integer

        Dim modetab As String
        Dim modewort As String
        Dim modebuch As String

        Dim i, l As Long
        Dim stelle As Integer
        Dim wert As Integer
        Dim ziffer As Integer
        Dim modez As Integer

        modewort = "0,9,4,6,8,2,7,1,3,5"
        modetab = modewort

        ' Row l is the digit list rotated left by l places, e.g. row 1 is 9,4,6,8,2,7,1,3,5,0.
        For l = 0 To 9
            For i = 0 To 9
                modett(l, i) = Mid(modetab, i * 2 + 1, 1)
            Next i
            modebuch = Left(modewort, 1)
            modewort = Right(modewort, Len(modewort) - 2)
            modewort = modewort & "," & modebuch
            modetab = modewort
        Next l

        ' Maps 0 to 0 and every other value d to 10-d.
        modetu(0) = 0
        modetu(1) = 9
        modetu(2) = 8
        modetu(3) = 7
        modetu(4) = 6
        modetu(5) = 5
        modetu(6) = 4
        modetu(7) = 3
        modetu(8) = 2
        modetu(9) = 1

        wert = 0

        ' Each digit picks the row and the running value picks the column; Val turns a non-digit
        ' character into 0.
        For stelle = 1 To Len(zahl)

            ziffer = Val(Mid(zahl, stelle, 1))

            wert = modett(ziffer, wert)

        Next stelle

        modez = modetu(wert)

        ' Str adds a leading space, which Generate_Key strips.
        Pruefziffer = Str(modez)

    End Function


End Class
