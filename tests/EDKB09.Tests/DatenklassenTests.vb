Imports EDKB09.edokadb

''' <summary>
''' The table classes and the recipient blob against the SQL Server stand-in, joined to their
''' connection the way the program joins them: through a clsConnectionProvider.
''' </summary>
<Collection("Im Prozess")>
Public Class DatenklassenTests
    Private ReadOnly lauf As New Lauf

    Public Sub New()
        Eintritt.Vorbereiten()
    End Sub

    ''' <summary>
    ''' The provider comes back with its connection string set but not opened; each test opens and
    ''' closes it around the calls it makes.
    ''' </summary>
    Private Function Anbieter(ByVal datenbank As String) As clsConnectionProvider
        Dim provider As New clsConnectionProvider
        provider.scoDBConnection.ConnectionString = lauf.Verbindung(datenbank)
        Return provider
    End Function

    <Fact>
    Public Sub Applikation_einfuegen_lesen_aendern_auflisten_loeschen()
        Dim provider = Anbieter("edoka")
        Dim neu As New clsApplikation
        neu.cpMainConnectionProvider = provider
        neu.iApplikationsnr = 1
        neu.sBarcode_font = "Code25"
        neu.iBcfont_groesse = 12
        ' Insert and Update run while the test holds the provider's connection open.
        provider.OpenConnection()
        neu.Insert()
        neu.iBcfont_groesse = 14
        neu.Update()
        ' The provider's connection is left to its owner.
        Assert.Equal(ConnectionState.Open, provider.scoDBConnection.State)
        ' The meaning of the True argument to CloseConnection is not shown here.
        provider.CloseConnection(True)
        ' Without a provider the class opens and closes a connection of its own.
        Globals.sConnectionString_edoka = lauf.Verbindung("edoka")
        Dim eigene As New clsApplikation
        eigene.iApplikationsnr = 1
        eigene.sBarcode_font = "Code25"
        eigene.iBcfont_groesse = 14
        eigene.Update()
        ' Only the key is set on this object; SelectOne fills the other properties from the row
        ' and also returns the row as a DataTable. The provider's connection is closed at this
        ' point.
        Dim gelesen As New clsApplikation
        gelesen.cpMainConnectionProvider = provider
        gelesen.iApplikationsnr = 1
        Dim tabelle As DataTable = gelesen.SelectOne()
        Assert.Equal("Code25", gelesen.sBarcode_font.Value)
        Assert.Equal(14, gelesen.iBcfont_groesse.Value)
        Assert.Equal(14, CInt(tabelle.Rows(0)("bcfont_groesse")))
        ' Exactly one row shows that the provider-less Update changed row 1 and did not add a
        ' second one.
        Assert.Equal(1, gelesen.SelectAll().Rows.Count)
        provider.OpenConnection()
        gelesen.Delete()
        provider.CloseConnection(True)
        ' Counted after CloseConnection, so the Delete is read back over a fresh open of the
        ' connection.
        Assert.Equal(0, gelesen.SelectAll().Rows.Count)
    End Sub

    <Fact>
    Public Sub Serienbrief_einfuegen_lesen_aendern_auflisten_loeschen()
        Dim provider = Anbieter("edoka")
        Dim neu As New clsEdex_sb_serienbrief
        neu.cpMainConnectionProvider = provider
        neu.sBezeichnung = "Zinsanpassung"
        neu.iStatus = 1
        neu.bAktiv = True
        neu.daTermin = New Date(2026, 12, 24, 10, 30, 0)
        provider.OpenConnection()
        neu.Insert()
        ' iSerienbriefnr was never set; after Insert it holds the number the database gave the new
        ' row, and the later reads find the row by it.
        Dim nummer As Integer = neu.iSerienbriefnr.Value
        neu.iStatus = 2
        neu.iErstellt = 3
        neu.Update()
        provider.CloseConnection(True)
        Dim gelesen As New clsEdex_sb_serienbrief
        gelesen.cpMainConnectionProvider = provider
        gelesen.iSerienbriefnr = nummer
        gelesen.SelectOne()
        Assert.Equal("Zinsanpassung", gelesen.sBezeichnung.Value)
        Assert.Equal(2, gelesen.iStatus.Value)
        Assert.Equal(3, gelesen.iErstellt.Value)
        ' The time of day, down to the second, must come back unchanged from the date column.
        Assert.Equal(New Date(2026, 12, 24, 10, 30, 0), gelesen.daTermin.Value)
        Assert.True(gelesen.bAktiv.Value)
        ' iFehlerhaft was never assigned, so the column stays NULL and the property reports IsNull
        ' rather than a value.
        Assert.True(gelesen.iFehlerhaft.IsNull)
        Assert.Equal(1, gelesen.SelectAll().Rows.Count)
        provider.OpenConnection()
        gelesen.Delete()
        provider.CloseConnection(True)
        Assert.Equal(0, gelesen.SelectAll().Rows.Count)
    End Sub

    <Fact>
    Public Sub BL_Ablage_einfuegen_lesen_aendern_auflisten_loeschen()
        ' This table lives in the journal database, not in edoka.
        Dim provider = Anbieter("journale")
        Dim neu As New clsSerienbrief_BL_Physiche_Ablage
        neu.cpMainConnectionProvider = provider
        neu.iSerienbriefnr = 5
        neu.sTGNumer_Ersteller = "TG0815"
        neu.iPartnernr = 4711
        neu.sDokumentid = "OFFEDK0002026000001001"
        neu.daTimestampe = New Date(2026, 1, 2, 3, 4, 5)
        provider.OpenConnection()
        neu.Insert()
        neu.iPartnernr = 4712
        neu.Update()
        provider.CloseConnection(True)
        Dim gelesen As New clsSerienbrief_BL_Physiche_Ablage
        gelesen.cpMainConnectionProvider = provider
        ' The entry number is copied from the inserted object, which Insert filled in.
        gelesen.iEintragnr = neu.iEintragnr
        gelesen.SelectOne()
        Assert.Equal(4712, gelesen.iPartnernr.Value)
        Assert.Equal("TG0815", gelesen.sTGNumer_Ersteller.Value)
        ' sBezeichnung was never set, so it reads back as null.
        Assert.True(gelesen.sBezeichnung.IsNull)
        Assert.Equal(1, gelesen.SelectAll().Rows.Count)
        provider.OpenConnection()
        gelesen.Delete()
        provider.CloseConnection(True)
        Assert.Equal(0, gelesen.SelectAll().Rows.Count)
    End Sub

    <Fact>
    Public Sub Verweigerter_Aufruf_kommt_als_Ausnahme_der_Klasse()
        ' The journal database has no mailings table: the server refuses the procedure.
        Dim serienbrief As New clsEdex_sb_serienbrief
        serienbrief.cpMainConnectionProvider = Anbieter("journale")
        serienbrief.iSerienbriefnr = 1
        ' Assert.Throws checks the exact type, so the class must wrap the failure in a plain
        ' Exception and not pass on a subclass.
        Dim fehler = Assert.Throws(Of Exception)(Function() serienbrief.SelectOne())
        ' The message follows the pattern class::method::Error occured.
        Assert.Equal("clsEdex_sb_serienbrief::SelectOne::Error occured.", fehler.Message)
        ' The server's own SqlException is kept as the inner exception.
        Assert.IsType(Of SqlClient.SqlException)(fehler.InnerException)
    End Sub

    <Fact>
    Public Sub Empfaenger_werden_im_Blob_gespeichert_und_geladen()
        Globals.sConnectionString_edoka = lauf.Verbindung("edoka")
        Globals.Params.Pfad_Serienbrief_Daten = lauf.Ordner & "daten/"
        Dim ds As DataSet = Bestand.Empfaenger({"4711", "Muster", "1", "0"})
        ' The 9 is the mailing number; the saving object and the loading object below both key on
        ' it, and so does the count query.
        Dim speicher As New clsEmpfaengerdata(ds, 9)
        speicher.save()
        ' The second save changes the existing row (the builder's update).
        ds.Tables(0).Rows(0)("Status") = "2"
        speicher.save()
        Dim geladen As New DataSet
        ' The loader starts from an empty DataSet; Get_Empfaenger fills it, including a table
        ' named UsedFelder.
        Dim leser As New clsEmpfaengerdata(geladen, 9)
        leser.Get_Empfaenger()
        ' A count of 1 shows that the second save changed the row instead of inserting a second
        ' one.
        Assert.Equal(1, CInt(lauf.Sql("edoka", "select count(*) from edex_sb_empfaenger where serienbriefnr = @p0", 9)))
        Assert.Equal("4711", geladen.Tables(0).Rows(0)("Partnernr"))
        Assert.Equal("2", geladen.Tables(0).Rows(0)("Status"))
        Assert.Equal("Name", geladen.Tables("UsedFelder").Rows(0)("Beginntextmarke"))
        ' No server on port 1: saving and loading fail, and say so.
        Globals.sConnectionString_edoka = "Data Source=127.0.0.1,1;User ID=t;Password=t;Connect Timeout=2"
        ' Each failure surfaces as a plain Exception whose German message tells which direction
        ' failed.
        Assert.Contains("nicht gespeichert", Assert.Throws(Of Exception)(Sub() speicher.save()).Message)
        Assert.Contains("nicht aus der DB gelesen", Assert.Throws(Of Exception)(Sub() leser.Get_Empfaenger()).Message)
    End Sub

End Class
