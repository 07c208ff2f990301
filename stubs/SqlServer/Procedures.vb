' Stands in for SQL Server for EDKB09's tests and runs: the stored procedures EDKB09 calls,
' written against SQLite. Result sets go out through Session.Query, output values into outs.
Imports System.Text.RegularExpressions

Module Procedures
    Private Function Arg(ps As List(Of Param), name As String) As Object
        Dim p = ps.Find(Function(x) String.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase))
        Return If(p Is Nothing, Nothing, p.Value)
    End Function

    Private Function Pars(ParamArray nv As Object()) As Dictionary(Of String, Object)
        Dim d As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        For i = 0 To nv.Length - 1 Step 2
            d(CStr(nv(i))) = nv(i + 1)
        Next
        Return d
    End Function

    Public Sub Run(s As Session, name As String, ps As List(Of Param), outs As Dictionary(Of String, Object))
        Select Case name.ToLowerInvariant()
            Case "sp_edex_sb_get_for_print"
                s.Query("select serienbriefnr from edex_sb_serienbrief where aktiv=1 and status in (1,2)", Nothing, True)
            Case "sp_edex_sb_fill_sbdata"
                FillSbData(s, ps, outs)
            Case "sp_get_regionentextfeld"
                Region(s, ps, outs)
            Case "sp_sendmail"
                s.NonQuery("INSERT INTO sendmail (email, betreff, meldung, gesendet_am) VALUES (@e, @b, @m, @d)",
                           Pars("@e", Arg(ps, "@email"), "@b", Arg(ps, "@betreff"), "@m", Arg(ps, "@meldung"), "@d", DateTime.Now))
            Case Else
                ' Any name of the form pr_<table>_<op> is served generically from that table's
                ' columns and primary key, whether or not such a procedure was ever created, where
                ' SQL Server would raise error 2812 for a procedure that does not exist.
                Dim m = Regex.Match(name, "^pr_(.+)_(insert|update|delete|selectone|selectall)$", RegexOptions.IgnoreCase)
                If Not m.Success Then Throw New SqlErr(2812, "Could not find stored procedure '" & name & "'.")
                TableProc(s, m.Groups(1).Value, m.Groups(2).Value.ToLowerInvariant(), ps, outs)
        End Select
    End Sub

    ''' <summary>The column a pr_ parameter stands for: its name without "@" and the prefix of its type.</summary>
    Private Function ColumnOf(p As Param, cols As List(Of ColInfo)) As ColInfo
        Dim raw = p.Name.TrimStart("@"c)
        Dim pre As String = ""
        Select Case p.Type.Tds
            Case ColType.INTN : pre = "i"
            Case ColType.BITN : pre = "b"
            Case ColType.DATETIMN : pre = "da"
            Case ColType.FLTN : pre = "f"
            Case ColType.IMAGE, ColType.BIGVARBIN : pre = "bl"
            Case Else : pre = "s"
        End Select
        Dim candidates As New List(Of String)
        If raw.StartsWith(pre, StringComparison.OrdinalIgnoreCase) Then candidates.Add(raw.Substring(pre.Length))
        candidates.Add(raw)
        For Each c In candidates
            Dim hit = cols.Find(Function(x) String.Equals(x.Name, c, StringComparison.OrdinalIgnoreCase))
            If hit IsNot Nothing Then Return hit
        Next
        Return Nothing
    End Function

    ''' <summary>pr_table_Insert|Update|Delete|SelectOne|SelectAll over the table's primary key.</summary>
    Private Sub TableProc(s As Session, table As String, op As String, ps As List(Of Param), outs As Dictionary(Of String, Object))
        Dim cols = s.Db.Columns(table)
        If cols.Count = 0 Then Throw New SqlErr(208, "Invalid object name '" & table & "'.")
        Dim key = cols.Find(Function(c) c.IsKey)
        If key Is Nothing Then key = cols(0)
        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Dim inputs As New List(Of String), keyP As Param = Nothing
        For Each p In ps
            If p.Name.Equals("@iErrorCode", StringComparison.OrdinalIgnoreCase) Then outs(p.Name) = 0L : Continue For
            Dim c = ColumnOf(p, cols)
            If c Is Nothing Then Throw New SqlErr(8145, p.Name & " is not a parameter for procedure pr_" & table & "_" & op & ".")
            If c Is key Then
                keyP = p
            ElseIf Not p.Output Then
                inputs.Add(c.Name)
                values("@v" & (inputs.Count - 1)) = p.Value
            End If
        Next
        If keyP IsNot Nothing Then values("@k") = keyP.Value
        Dim t = "[" & table & "]", where = " WHERE [" & key.Name & "] = @k"
        If op <> "selectall" AndAlso op <> "insert" AndAlso keyP Is Nothing Then Throw New SqlErr(201, "Procedure expects parameter for " & key.Name & ".")
        Select Case op
            Case "insert"
                Dim names = inputs.Select(Function(c) "[" & c & "]").ToList()
                Dim vals = Enumerable.Range(0, inputs.Count).Select(Function(i) "@v" & i).ToList()
                If keyP IsNot Nothing AndAlso Not keyP.Output Then names.Insert(0, "[" & key.Name & "]") : vals.Insert(0, "@k")
                s.NonQuery("INSERT INTO " & t & " (" & String.Join(", ", names) & ") VALUES (" & String.Join(", ", vals) & ")", values)
                If keyP IsNot Nothing AndAlso keyP.Output Then outs(keyP.Name) = s.Scalar("SELECT last_insert_rowid()")
            Case "update"
                Dim sets = Enumerable.Range(0, inputs.Count).Select(Function(i) "[" & inputs(i) & "] = @v" & i)
                If inputs.Count > 0 Then s.NonQuery("UPDATE " & t & " SET " & String.Join(", ", sets) & where, values)
            Case "delete"
                s.NonQuery("DELETE FROM " & t & where, values)
            Case "selectone"
                s.Query("SELECT * FROM " & t & where, values, True)
            Case "selectall"
                s.Query("SELECT * FROM " & t, values, True)
        End Select
    End Sub

    ''' <summary>Reserves document ids, fills the F_09_/I_09_ columns of EDKB09_nr from edex_sb_feldwert, returns its rows.</summary>
    Private Sub FillSbData(s As Session, ps As List(Of Param), outs As Dictionary(Of String, Object))
        Dim nr = ColType.ToLong(If(Arg(ps, "@serienbriefnr"), 0L))
        Dim count = ColType.ToLong(If(Arg(ps, "@ROWCOUNT"), 0L))
        Dim bdr = s.Scalar("SELECT d.dokumentid_bdr FROM edex_sb_serienbrief s JOIN dokumenttyp d ON d.dokumenttypnr = s.dokumenttypnr WHERE s.serienbriefnr = @n", Pars("@n", nr))
        Dim bedr = If(bdr IsNot Nothing AndAlso ColType.ToLong(bdr) = 1, 1L, 0L)
        Dim current = s.Scalar("SELECT naechste_nr FROM edex_sb_dokumentid LIMIT 1")
        Dim first = If(current Is Nothing, 1L, ColType.ToLong(current))
        Dim nextNr = first + count * (1 + bedr)
        If s.NonQuery("UPDATE edex_sb_dokumentid SET naechste_nr = @x", Pars("@x", nextNr)) = 0 Then
            s.NonQuery("INSERT INTO edex_sb_dokumentid (naechste_nr) VALUES (@x)", Pars("@x", nextNr))
        End If
        Dim table = "EDKB09_" & nr
        Dim cols = s.Db.Columns(table)
        If cols.Count = 0 Then Throw New SqlErr(208, "Invalid object name '" & table & "'.")
        For Each c In cols
            If Not Regex.IsMatch(c.Name, "^[FI]_09_", RegexOptions.IgnoreCase) Then Continue For
            Dim m = Regex.Match(c.Name, "^([FI]_09_[^_]+)_\d+$", RegexOptions.IgnoreCase)
            Dim feld = If(m.Success, m.Groups(1).Value, c.Name)
            Dim src = "FROM edex_sb_feldwert f WHERE f.partnernr = [" & table & "].NRPAR00 AND lower(f.feld) = lower(@f)"
            s.NonQuery("UPDATE [" & table & "] SET [" & c.Name & "] = (SELECT f.wert " & src & " LIMIT 1) WHERE EXISTS (SELECT 1 " & src & ")", Pars("@f", feld))
        Next
        s.Query("SELECT * FROM [" & table & "]", Nothing, True)
        outs("@dokumentid") = first
        outs("@bedr") = bedr
    End Sub

    ''' <summary>The text region of a template, team and document type; PrintIt 0 when there is none.</summary>
    Private Sub Region(s As Session, ps As List(Of Param), outs As Dictionary(Of String, Object))
        Dim p = Pars("@o", Arg(ps, "@Office_Vorlagennr"), "@t", Arg(ps, "@Teamnr"), "@d", Arg(ps, "@dokumenttypnr"))
        Dim names = {"Left", "Top", "Width", "Height", "Inhalt", "Font", "FontSize", "Page", "Spacing", "AllCaps"}
        Using cmd = s.MakeCmd("SELECT [left], top, width, height, inhalt, font, fontsize, page, spacing, allcaps FROM regionentextfeld " &
                              "WHERE office_vorlagennr = @o AND teamnr = @t AND dokumenttypnr = @d LIMIT 1", p)
            Using r = cmd.ExecuteReader()
                Dim found = r.Read()
                outs("@PrintIt") = If(found, 1L, 0L)
                For i = 0 To names.Length - 1
                    Dim v As Object = If(found AndAlso Not r.IsDBNull(i), r.GetValue(i), Nothing)
                    If v Is Nothing Then v = If(i = 4 OrElse i = 5, CObj(""), CObj(0L))
                    outs("@" & names(i)) = v
                Next
            End Using
        End Using
    End Sub
End Module
