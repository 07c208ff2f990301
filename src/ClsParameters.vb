' Loads the batch settings from parameters.cfg in the program folder when an instance is created,
' and exposes them as plain get/set properties. The constructor calls Loadparameters, which reads
' the file line by line in a fixed order and passes each line to ParamValue to take the text after
' the equals sign. Only the position of a line decides which property it fills. Integer and
' Boolean properties take the string values through implicit conversion. Any read or conversion
' failure ends loading and is raised from the constructor, except for Wordwait and MaxWait, which
' fall back to defaults.
Imports System.IO
Public Class ClsParameters
    Private m_applicationid As String                'Tabelle Applikation
    Private m_pathtmpsb As String                    'Tabelle Applikation
    Private m_pfadps As String                       'Tabelle Applikation
    Private m_pfadpdf As String
    Private m_dokumente_kleinauftrag As Integer      'Tabelle Applikation
    Private m_anzahl_dokumente_druckjob As Integer   'Tabelle Applikation
    Private m_Dokumente_Auftrag As Integer           'Tabelle Applikation
    Private m_pfad_edkb08 As String                  'Tabelle Applikation
    Private m_PrinterDriver As String                'Tabelle Applikation   nur in parameters.cfg
    Private m_mailempfaenger As String               'Tabelle Applikation
    ''' <summary>
    ''' The timeouts and Wordwait are kept as the strings read from the file, while MaxWait is an
    ''' Integer, so its line must convert.
    ''' </summary>
    Private m_timeOutKleinAuftrage As String         'Tabelle Applikation
    Private m_timeOutGrossAuftrage As String
    Private m_wordwait As String
    Private m_maxwait As Integer
    Private m_Office2010 As Boolean
    Private m_ppfileB As String
    Private m_ppfileA As String
    ''' <summary>
    ''' Loadparameters sets this field directly rather than through Log; inside this class m_log
    ''' means this field, not the Globals member of the same name.
    ''' </summary>
    Private m_log As String
    Private m_logpfad As String

    Public Property ApplicationID() As String
        Get
            Return m_applicationid
        End Get
        Set(ByVal Value As String)
            m_applicationid = Value
        End Set
    End Property
    Public Property Pfad_Serienbrief_Daten() As String   'Tabelle Applikation
        Get
            Return m_pathtmpsb

        End Get
        Set(ByVal Value As String)
            m_pathtmpsb = Value

        End Set
    End Property
    Public Property Pfad_PS() As String                  'Tabelle Applikation
        Get
            Return m_pfadps

        End Get
        Set(ByVal Value As String)
            m_pfadps = Value

        End Set
    End Property
    Public Property Pfad_Pdf() As String
        Get
            Return m_pfadpdf
        End Get
        Set(ByVal Value As String)
            m_pfadpdf = Value
        End Set
    End Property
    Public Property Anzahl_Dokumente_Kleinauftrag() As Integer  'Tabelle Applikation
        Get
            Return m_dokumente_kleinauftrag

        End Get
        Set(ByVal Value As Integer)
            m_dokumente_kleinauftrag = Value

        End Set
    End Property
    Public Property Anzahl_Dokumente_Druckjob() As Integer   'Tabelle Applikation
        Get
            Return m_anzahl_dokumente_druckjob

        End Get
        Set(ByVal Value As Integer)
            m_anzahl_dokumente_druckjob = Value

        End Set
    End Property
    Public Property Anzahl_Dokumente_Auftrag() As Integer    'Tabelle Applikation
        Get
            Return m_Dokumente_Auftrag

        End Get
        Set(ByVal Value As Integer)
            m_Dokumente_Auftrag = Value

        End Set
    End Property


    Public Property Pfad_EDKB08() As String                  'Tabelle Applikation
        Get
            Return m_pfad_edkb08

        End Get
        Set(ByVal Value As String)
            m_pfad_edkb08 = Value

        End Set
    End Property
    Public Property PrinterDriver() As String
        Get
            Return m_PrinterDriver

        End Get
        Set(ByVal Value As String)
            m_PrinterDriver = Value

        End Set
    End Property
    Public Property MailEmpfanger() As String      'Empfänger Mail bei Fehler
        Get
            Return m_mailempfaenger

        End Get
        Set(ByVal Value As String)
            m_mailempfaenger = Value

        End Set
    End Property

    Public Property TimeOutKleinAuftraege() As String
        Get
            Return m_timeOutKleinAuftrage

        End Get

        Set(ByVal Value As String)
            m_timeOutKleinAuftrage = Value

        End Set
    End Property

    Public Property TimeOutGrossAuftraege() As String
        Get
            Return m_timeOutGrossAuftrage

        End Get
        Set(ByVal Value As String)
            m_timeOutGrossAuftrage = Value

        End Set
    End Property
    Public Property Wordwait() As String
        Get
            Return m_wordwait

        End Get
        Set(ByVal Value As String)
            m_wordwait = Value

        End Set
    End Property
    Public Property MaxWait() As Integer
        Get
            Return m_maxwait

        End Get
        Set(ByVal Value As Integer)
            m_maxwait = Value

        End Set
    End Property
    Public Property Office2010() As Boolean
        Get
            Return m_Office2010

        End Get
        Set(ByVal Value As Boolean)
            m_Office2010 = Value

        End Set
    End Property
    Public Property PPFileB() As String
        Get
            Return m_ppfileB
        End Get
        Set(ByVal Value As String)
            m_ppfileB = Value
        End Set
    End Property
    Public Property PPFileA() As String
        Get
            Return m_ppfileA
        End Get
        Set(ByVal Value As String)
            m_ppfileA = Value
        End Set
    End Property

    Public Property Log() As String
        Get
            Return m_log
        End Get
        Set(ByVal Value As String)
            m_log = Value
        End Set
    End Property

    Public Property LogPfad() As String
        Get
            Return m_logpfad
        End Get
        Set(ByVal Value As String)
            m_logpfad = Value
        End Set
    End Property

    ''' <summary>
    ''' A failed load throws with the message returned by Loadparameters, so no run starts on
    ''' incomplete settings.
    ''' </summary>
    Public Sub New()
        Dim meldung As String = Loadparameters()
        If Not meldung Is Nothing Then Throw New Exception("parameters.cfg: " & meldung)
    End Sub

    ''' <summary>
    ''' Reads the 20 settings lines in exactly this order and returns Nothing on success, or the
    ''' exception message on the first failure; the reader lives in Globals.oread and is closed on
    ''' both paths. The keys before '=' are never checked, so adding or removing a line in the file
    ''' shifts every later value into the wrong property.
    ''' </summary>
    Function Loadparameters() As String

        Try

            Globals.oread = File.OpenText(Globals.ApplicationPath() & "parameters.cfg")
            ApplicationID = ParamValue(Globals.oread.ReadLine)
            Pfad_Serienbrief_Daten = ParamValue(Globals.oread.ReadLine)
            Pfad_PS = ParamValue(Globals.oread.ReadLine)
            Pfad_Pdf = ParamValue(Globals.oread.ReadLine)
            ' ParamValue returns a string, and assigning it to an Integer property converts it, so
            ' text such as 'abc' throws and aborts the whole load.
            Anzahl_Dokumente_Kleinauftrag = ParamValue(Globals.oread.ReadLine)  'Tabelle Applikation
            Anzahl_Dokumente_Druckjob = ParamValue(Globals.oread.ReadLine)  'Tabelle Applikation
            Anzahl_Dokumente_Auftrag = ParamValue(Globals.oread.ReadLine)  'Tabelle Applikation
            Pfad_EDKB08 = ParamValue(Globals.oread.ReadLine) 'Tabelle Applikation
            PrinterDriver = ParamValue(Globals.oread.ReadLine) 'Tabelle Applikation   nur in parameters.cfg
            MailEmpfanger = ParamValue(Globals.oread.ReadLine)


            ' Gross is read before Klein, so the file must list the large-order timeout first.
            TimeOutGrossAuftraege = ParamValue(Globals.oread.ReadLine) 'Tabelle Applikation
            TimeOutKleinAuftraege = ParamValue(Globals.oread.ReadLine) 'Tabelle Applikation


            ' ReadLine consumes the line before the value is parsed, so the following lines stay
            ' aligned even when the fallback is used; Wordwait then stores the fallback as the
            ' string '500'.
            Try
                Wordwait = ParamValue(Globals.oread.ReadLine)
            Catch
                Wordwait = 500
            End Try

            Try
                ' A value that doesn't convert to Integer, e.g. 'abc', lands in the Catch and
                ' MaxWait becomes 2.
                MaxWait = ParamValue(Globals.oread.ReadLine)
            Catch
                MaxWait = 2
            End Try

            ' Only the exact text 'True' after '=' sets the flag; 'yes' or an empty value leave it
            ' False.
            Office2010 = ParamValue(Globals.oread.ReadLine) = "True"

            ' This second read replaces the Pfad_Pdf value taken from the fourth line of the file,
            ' so the sixteenth line is the one that counts.
            Pfad_Pdf = ParamValue(Globals.oread.ReadLine)

            PPFileB = ParamValue(Globals.oread.ReadLine)
            PPFileA = ParamValue(Globals.oread.ReadLine)
            m_log = ParamValue(Globals.oread.ReadLine)
            LogPfad = ParamValue(Globals.oread.ReadLine)
            Globals.oread.Close()
            Return Nothing
        Catch ex As Exception
            ' If OpenText itself failed, oread still holds whatever it held before, possibly
            ' Nothing, hence the check.
            If Not Globals.oread Is Nothing Then Globals.oread.Close()
            Return ex.Message
        End Try


    End Function

    ''' <summary>
    ''' Splits on every '=' and returns the second piece, so 'Key=a=b' yields 'a' and anything after
    ''' a second '=' is lost. A line without '=', or Nothing at end of file, gives a one-element
    ''' array, and index 1 then throws, which the caller's Try handles.
    ''' </summary>
    Private Function ParamValue(sinput As String) As String
        Dim splitcfg() As String

        splitcfg = Split(sinput, "=")

        Return splitcfg(1)

    End Function

End Class
