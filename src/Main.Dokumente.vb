Partial Module Main

    ''' <summary>
    ''' One letter per row of vorlagendaten: the template is opened, its bookmarks filled from the
    ''' UsedFelder columns, text fields, barcodes and the region text set, and the letter written
    ''' as PDF (Office2010) or printed as PostScript for the Distiller. A letter that fails is
    ''' logged and left out, so its recipient stays released.
    ''' </summary>
    Private Sub Dokumente_Generieren()
        Dim vorlage As String = params.Pfad_Serienbrief_Daten & serienbriefnr.ToString & "_Vorlage" & FileExtension
        Dim bereich As Range
        ' Set_Region opens conn_edoka itself, so the type is read while the connection is closed.
        doktyp.cpMainConnectionProvider = conn_edoka
        doktyp.iDokumenttypnr = serienbrief.iDokumenttypnr
        doktyp.SelectOne()
        officevorlage.iOffice_vorlagenr = doktyp.iOffice_vorlagenr
        For Each datarow As DataRow In vorlagendaten.Rows
            dokid = datarow("Dokumentid")
            blkunde = ""
            Try
                objword.Documents.Open(vorlage)
                For Each feld As DataRow In dsempfaenger.Tables("UsedFelder").Rows
                    beginntextmarke = feld("Beginntextmarke").ToString
                    endetextmarke = feld("Endetextmarke").ToString
                    feldname = feld("TempFeldname").ToString
                    If feld("Nr").ToString = "33" Then blkunde = datarow(feldname).ToString
                    If objword.ActiveDocument.Bookmarks.Exists(beginntextmarke) Then
                        bereich = objword.ActiveDocument.Bookmarks(beginntextmarke).Range
                        If endetextmarke <> "" And objword.ActiveDocument.Bookmarks.Exists(endetextmarke) Then
                            bereich = objword.ActiveDocument.Range(bereich.Start, objword.ActiveDocument.Bookmarks(endetextmarke).Range.End)
                        End If
                        bereich.Text = datarow(feldname).ToString
                    End If
                Next
                Generate_Barcodes()
                Set_Region()
                If params.Office2010 Then
                    objword.ActiveDocument.SaveAs(FileName:=params.Pfad_Pdf & dokid & ".pdf", FileFormat:=WdSaveFormat.wdFormatPDF)
                Else
                    objword.ActivePrinter = params.PrinterDriver
                    objword.ActiveDocument.PrintOut(OutputFileName:=params.Pfad_PS & dokid & ".ps", PrintToFile:=True)
                End If
                objword.ActiveDocument.Close(SaveChanges:=WdSaveOptions.wdDoNotSaveChanges)
                PrintDokName = dokid & ".pdf"
                Threading.Thread.Sleep(CInt(params.Wordwait))
                If blkunde = "1" Then
                    GenerierteBLDokumente.Add(New DruckJobData(dokid, "", datarow("IntEintragnr"), serienbrief.iVerantwortlich.Value, 1, datarow("Dokumentidbdr").ToString))
                Else
                    GenerierteDokumente.Add(New DruckJobData(dokid, "", datarow("IntEintragnr"), serienbrief.iVerantwortlich.Value, 0, datarow("Dokumentidbdr").ToString))
                End If
                If params.Log = "True" Then
                    writelogfile("EDKB09: Serienbrief " & serienbriefnr.ToString & ": Dokument " & dokid & " generiert")
                End If
            Catch ex As Exception
                BMS_Log(BMS_Fnkt.BMSMessage, "EDKB09: Serienbrief " & serienbriefnr.ToString & ": Dokument " & dokid & ": " & ex.Message, Enum_BMS_Typen.Warnung)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' A text box with the document id in the current page's footer.
    ''' </summary>
    Private Sub insert_Textfield()
        HeaderFooterAnzeigen()
        Dim textfeld As Shape = objword.Selection.HeaderFooter.Shapes.AddTextbox(Microsoft.Office.Core.MsoTextOrientation.msoTextOrientationHorizontal, 380, 790, 180, 16)
        textfeld.TextFrame.TextRange.Text = dokid
    End Sub

    ''' <summary>
    ''' A text box with the barcode of the document id and page number i in the footer, in the
    ''' barcode font of the settings row.
    ''' </summary>
    Private Sub insert_Barcode(ByVal i As Integer)
        Dim barcode As Shape = objword.Selection.HeaderFooter.Shapes.AddTextbox(Microsoft.Office.Core.MsoTextOrientation.msoTextOrientationHorizontal, 40, 790, 300, 30)
        barcode.TextFrame.TextRange.Text = Bar25Ics(dokid & i.ToString)
        barcode.TextFrame.TextRange.Font.Name = Globals.Applikationsdaten.Rows(0)("barcode_font")
        barcode.TextFrame.TextRange.Font.Size = Globals.Applikationsdaten.Rows(0)("bcfont_groesse")
    End Sub

    Private Sub set_headerbookmark()
        objword.Selection.TypeText(dokid)
    End Sub

End Module
