Imports System.IO

Namespace EDOKA

    ''' <summary>
    ''' Reads connection.cfg beside the exe through Globals.oread1: the connection string of the
    ''' EDOKA database on the first line, that of the journal database on the second. It sets the
    ''' global strings and the connections of conn_edoka and conn_journale. A missing file leaves
    ''' them empty, and the first database call of the run fails.
    ''' </summary>
    Public Class DB_Connection

        Public Sub New()
            Try
                Globals.oread1 = File.OpenText(Globals.ApplicationPath() & "connection.cfg")
                sConnectionString_edoka = Globals.oread1.ReadLine
                sConnectionString_journale = Globals.oread1.ReadLine
                Globals.oread1.Close()
                conn_edoka.scoDBConnection.ConnectionString = sConnectionString_edoka
                conn_journale.scoDBConnection.ConnectionString = sConnectionString_journale
            Catch ex As Exception
                Console.WriteLine("connection.cfg: " & ex.Message)
            End Try
        End Sub

    End Class

End Namespace
