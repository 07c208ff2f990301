Imports System.IO
Imports System.Data.SqlClient

''' <summary>
''' Runs EDKB09.exe as a process in a folder of its own, beside it its own parameters.cfg and
''' connection.cfg, against databases of its own on the SQL Server stand-in that test.sh starts
''' (port from EDKB09_SQL_PORT, else 14330).
''' </summary>
Public Class Lauf
    ''' <summary>
    ''' Always ends in a slash, so callers append file and folder names directly.
    ''' </summary>
    Public ReadOnly Ordner As String
    ''' <summary>
    ''' Twelve hex characters of a new GUID. They suffix both the folder and the database names, so
    ''' separate Lauf instances do not share files or rows.
    ''' </summary>
    Public ReadOnly Kennung As String = Guid.NewGuid.ToString("N").Substring(0, 12)
    ''' <summary>
    ''' Writable, so a test can point a run at a port where no server listens.
    ''' </summary>
    Public Port As String = If(Environment.GetEnvironmentVariable("EDKB09_SQL_PORT"), "14330")
    ''' <summary>The 20 lines of parameters.cfg in the order Loadparameters reads them.</summary>
    Public Parameter As New List(Of String)

    Public Sub New()
        Ordner = Path.Combine(Path.GetTempPath(), "edkb09_" & Kennung) & "/"
        Directory.CreateDirectory(Ordner & "bin")
        ' Copies every file of the test output folder, the exe included, into bin. Starten later
        ' writes the cfg files beside them.
        For Each datei As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            File.Copy(datei, Ordner & "bin/" & Path.GetFileName(datei))
        Next
        For Each unterordner As String In {"daten", "ps", "pdf", "edkb08"}
            Directory.CreateDirectory(Ordner & unterordner)
        Next
        ' Tests replace entries by index, for example 4 Kleinauftrag, 5 Druckjob, 12 Wordwait, 13
        ' MaxWait and 14 Office2010, so the order of this list is what the program reads.
        Parameter.AddRange({"ApplicationID=1", "Pfad_Serienbrief_Daten=" & Ordner & "daten/", "Pfad_PS=" & Ordner & "ps/",
            "Pfad_Pdf=" & Ordner & "pdf/", "Anzahl_Dokumente_Kleinauftrag=100", "Anzahl_Dokumente_Druckjob=50",
            "Anzahl_Dokumente_Auftrag=1000", "Pfad_EDKB08=" & Ordner & "edkb08/", "PrinterDriver=Distiller",
            "MailEmpfanger=edkb09@localhost", "TimeOutGrossAuftraege=600", "TimeOutKleinAuftraege=120", "Wordwait=0",
            "MaxWait=1", "Office2010=True", "Pfad_Pdf=" & Ordner & "pdf/", "PPFileB=", "PPFileA=", "Log=True",
            "LogPfad=" & Ordner & "edkb09.log"})
    End Sub

    Public Function Verbindung(ByVal datenbank As String) As String
        ' With Pooling=False no physical connection is kept between opens.
        Return "Data Source=127.0.0.1," & Port & ";Initial Catalog=" & datenbank & "_" & Kennung & ";User ID=t;Password=t;Encrypt=False;Pooling=False"
    End Function

    ''' <summary>Runs the exe once and returns what it wrote to the console.</summary>
    Public Function Starten(Optional ByVal sekunden As Integer = 120) As String
        ' Both cfg files are rewritten on every start, so changes to Parameter or Port made
        ' between two runs take effect.
        File.WriteAllLines(Ordner & "bin/parameters.cfg", Parameter)
        File.WriteAllLines(Ordner & "bin/connection.cfg", {Verbindung("edoka"), Verbindung("journale")})
        ' The relative path resolves against the working directory set below.
        Dim info As New ProcessStartInfo("mono", "bin/EDKB09.exe")
        info.WorkingDirectory = Ordner
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables.Remove("DISPLAY")
        Using prozess As Process = Process.Start(info)
            ' Standard error is drained asynchronously while standard output is read to its end;
            ' reading both synchronously could block once the unread pipe fills.
            Dim fehler = prozess.StandardError.ReadToEndAsync()
            Dim ausgabe As String = prozess.StandardOutput.ReadToEnd()
            ' WaitForExit takes milliseconds, so the default allows 120 000 ms.
            Assert.True(prozess.WaitForExit(sekunden * 1000), "EDKB09.exe did not end")
            ' The returned text is standard output followed by standard error.
            Return ausgabe & fehler.Result
        End Using
    End Function

    ''' <summary>Runs one statement with parameters named @p0, @p1, ... and returns the first value.</summary>
    Public Function Sql(ByVal datenbank As String, ByVal text As String, ParamArray werte() As Object) As Object
        ' Me is needed because VB names are case-insensitive: inside this block, Verbindung alone
        ' would mean the local connection.
        Using verbindung As New SqlConnection(Me.Verbindung(datenbank)), befehl As New SqlCommand(text, verbindung)
            For i As Integer = 0 To werte.Length - 1
                ' The i-th value binds to @pi, and Nothing is sent as DBNull.
                befehl.Parameters.AddWithValue("@p" & i, If(werte(i), DBNull.Value))
            Next
            verbindung.Open()
            ' ExecuteScalar returns the first column of the first row, or Nothing when there are
            ' no rows.
            Return befehl.ExecuteScalar()
        End Using
    End Function

    Public Function Tabelle(ByVal datenbank As String, ByVal text As String, ParamArray werte() As Object) As DataTable
        Dim ergebnis As New DataTable
        Using verbindung As New SqlConnection(Me.Verbindung(datenbank)), befehl As New SqlCommand(text, verbindung)
            For i As Integer = 0 To werte.Length - 1
                befehl.Parameters.AddWithValue("@p" & i, If(werte(i), DBNull.Value))
            Next
            Using adapter As New SqlDataAdapter(befehl)
                ' Fill opens the closed connection itself and closes it again afterwards.
                adapter.Fill(ergebnis)
            End Using
        End Using
        Return ergebnis
    End Function
End Class
