Imports System.IO

''' <summary>
''' parameters.cfg is read by EDKB09.exe itself: the file lies beside the exe, which a test host
''' under Mono does not have.
''' </summary>
Public Class ParameterTests

    <Fact>
    Public Sub Zeilen_werden_in_fester_Reihenfolge_gelesen_und_Fehlwerte_verbrauchen_ihre_Zeile()
        Dim lauf As New Lauf
        ' Malformed Wordwait and MaxWait lines fall back and keep the later lines in place.
        lauf.Parameter(12) = "Wordwait"
        lauf.Parameter(13) = "MaxWait=viel"
        lauf.Parameter(14) = "Office2010=True"
        ' No server listens on port 1: the run stops at its first database call.
        lauf.Port = "1"
        File.WriteAllText(lauf.Ordner & "daten/RunStatus.txt", "0")
        Dim ausgabe As String = lauf.Starten()
        Assert.StartsWith("True", ausgabe)
        ' The run lock lies in the folder of the second line.
        Assert.Contains("1", File.ReadAllText(lauf.Ordner & "daten/RunStatus.txt"))
        ' A count that is no number: no run starts, and the message says why.
        lauf.Parameter(4) = "Anzahl_Dokumente_Kleinauftrag=viele"
        File.WriteAllText(lauf.Ordner & "daten/RunStatus.txt", "0")
        Assert.Contains("parameters.cfg: ", lauf.Starten())
        Assert.Equal("0", File.ReadAllText(lauf.Ordner & "daten/RunStatus.txt"))
    End Sub

End Class
