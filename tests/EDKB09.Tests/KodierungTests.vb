''' <summary>
''' The barcode encoders and the document keys, through the program's own code.
''' </summary>
<Collection("Im Prozess")>
Public Class KodierungTests

    Public Sub New()
        Eintritt.Vorbereiten()
    End Sub

    <Fact>
    Public Sub Bar25I_packt_Ziffernpaare_und_fuellt_ungerade_Laengen_auf()
        Assert.Equal("{-C} ", Main.Bar25I("1234"))
        ' Non-digits are dropped; pairs from 90 up take the upper range.
        Assert.Equal("{" & ChrW(170) & "-} ", Main.Bar25I("A9912"))
        Assert.Equal("{!-} ", Main.Bar25I("012"))
    End Sub

    <Fact>
    Public Sub Bar25Ics_haengt_die_Pruefziffer_an()
        Assert.Equal("{-E} ", Main.Bar25Ics("123"))
        Assert.Equal("{!##]!!%=} ", Main.Bar25Ics("OFFEDK000202600000042"))
    End Sub

    <Fact>
    Public Sub Generate_Key_baut_Jahr_Nummer_und_Pruefziffer()
        Dim empfaenger As New clsEmpfaengerdata(New DataSet, 1)
        Assert.Equal(" 1", empfaenger.Pruefziffer("12"))
        Assert.Equal(" 3", empfaenger.Pruefziffer("000202600000042"))
        Dim jahr As String = Year(Now).ToString
        Dim erwartet As String = "OFFEDK000" & jahr & "00000042" & empfaenger.Pruefziffer("000" & jahr & "00000042").Trim
        Assert.Equal(erwartet, empfaenger.Generate_Key(42))
        ' Keys longer than eight digits are not cut.
        Assert.Equal(9 + 4 + 9 + 1, empfaenger.Generate_Key(123456789).Length)
    End Sub

End Class
