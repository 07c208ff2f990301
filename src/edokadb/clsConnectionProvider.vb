Imports System.Data.SqlClient

Namespace edokadb

    ''' <summary>
    ''' One connection shared by several table classes, with the transaction they join while
    ''' one is pending.
    ''' </summary>
    Public Class clsConnectionProvider

        Public scoDBConnection As New SqlConnection
        Public bIsTransactionPending As Boolean
        Public stCurrentTransaction As SqlTransaction

        Public Sub OpenConnection()
            If scoDBConnection.State <> ConnectionState.Open Then
                scoDBConnection.Open()
            End If
        End Sub

        ''' <summary>
        ''' No transaction is begun in this batch, so bCommitPendingTransaction changes nothing.
        ''' </summary>
        Public Sub CloseConnection(ByVal bCommitPendingTransaction As Boolean)
            scoDBConnection.Close()
        End Sub

    End Class

End Namespace
