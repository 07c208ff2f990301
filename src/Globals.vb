' Holds program-wide state shared by the batch: connection strings and providers, current document
' identifiers, error and warning counters, command-line arguments and the loaded parameters.
' Params is created as a module field, so parameters.cfg is read when the module is first
' initialized, and a bad file surfaces there. BMS_Log routes start, message and stop events to the
' journal log.
Imports EDKB09.edokadb
Imports System.IO
Module Globals
  'Indextyp hier defaultet
  Public Indextyp As Integer = 1

  Public AppldataRow As Integer = 0

  Public Applikationsdaten As DataTable

  Public sConnectionString_edoka As String
  Public sConnectionString_journale As String
  Public sConnectionString_ams As String
  Public DokumentID As String
  Public ColdDokumentID As String
  Public KeyNr As Long


  Public oread As System.IO.StreamReader
  Public oread1 As System.IO.StreamReader
  Public Aufgehoben As Boolean
  Public edokadokumentid As String
  Public dokumenttyp As Integer
  Public save_dokumentid As String
  Public conn_edoka As New clsConnectionProvider
  Public conn_journale As New clsConnectionProvider

  'Argumente aus Konsole lesen
  Public args() As String = System.Environment.GetCommandLineArgs()
  ''' <summary>
  ''' Element 0 of args is the program path, so real arguments start at index 1.
  ''' </summary>
  Public Fehler As Integer = 0
  Public Warning As Integer = 0
  Public Enum BMS_Fnkt
    BMSStart = 1
    BMSMessage = 2
    BMSStop = 3
  End Enum

  Public Enum Enum_BMS_Typen
    Information = 1
    Warnung = 2
    Fehler = 3
  End Enum

  Public Params As New ClsParameters
  Private journallog As New clsLog

  Public m_log As New Object

  Public Sub BMS_Log(ByVal Fnkt As Integer, Optional ByVal Message As String = "", Optional ByVal MSGType As Enum_BMS_Typen = Enum_BMS_Typen.Information)

    ' Only BMSStart calls Startlog with the configured ApplicationID; values other than the three
    ' enum members do nothing.
    Select Case Fnkt
      Case BMS_Fnkt.BMSStart
        journallog.Startlog(Params.ApplicationID)
        journallog.InsertJournale("EDKB09 Start", clsLog.Enum_InfoTyp.Information)
      Case BMS_Fnkt.BMSMessage
        journallog.InsertJournale(Message, clsLog.Enum_InfoTyp.Information)
      Case BMS_Fnkt.BMSStop
        journallog.InsertJournale("EDKB09 Ende", clsLog.Enum_InfoTyp.Information)
    End Select


  End Sub

  'Pfad für die Verarbeitung des Batches
  Public Function ApplicationPath() As String
    'gibt den Pfad aus, in welchem die Applikation ausgeführt wird
    Return System.IO.Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly.Location) & "\"
  End Function

End Module
