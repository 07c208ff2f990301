Imports System.Data.SqlClient

Namespace edokadb
''' <summary>
'''  Class for table [dbo].[applikation]
''' </summary>
Public Class clsJournalApplikation
	Inherits clsDBInteractionBase

#Region " Private Member Variables "
	''' <summary>
	''' Both the lookup key and, after SelectOne, the value read back from the first row.
	''' </summary>
	Private m_iApplikationnr As System.Data.SqlTypes.SqlInt32
#End Region

#Region " SelectOne "
	''' <summary>
	''' Looks up one applikation row by m_iApplikationnr with pr_applikation_SelectOne and returns
	''' it; errors, including a non-zero procedure code, come out wrapped in one exception.
	''' </summary>
	Public Overrides Function SelectOne() As DataTable

		Dim cmdToExecute As SqlCommand = New SqlCommand

		cmdToExecute.CommandText = "dbo.[pr_applikation_SelectOne]"
		cmdToExecute.CommandType = CommandType.StoredProcedure

		Dim toReturn As New DataTable("applikation")
		Dim adapter As New SqlDataAdapter(cmdToExecute)

		' Use base class' connection object
		cmdToExecute.Connection = Me.m_scoMainConnection

		Try

			cmdToExecute.Parameters.Add(New SqlParameter("@iapplikationnr", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_iApplikationnr))
			cmdToExecute.Parameters.Add(New SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, m_iErrorCode))

			If Me.m_bMainConnectionIsCreatedLocal Then
				Me.m_scoMainConnection.Open()
			Else
				If Me.m_cpMainConnectionProvider.bIsTransactionPending Then
					cmdToExecute.Transaction = Me.m_cpMainConnectionProvider.stCurrentTransaction
				End If
			End If

			' Fill opens and closes a closed connection by itself, so no prior OpenConnection is
			' needed here.
			adapter.Fill(toReturn)

			' The output code is read after Fill because output parameters are filled only once
			' the reader is closed.
			Me.m_iErrorCode = New SqlTypes.SqlInt32(CType(CType(cmdToExecute.Parameters.Item("@iErrorCode").Value, SqlTypes.SqlInt32), Integer))
			If Me.m_iErrorCode.Equals(New SqlTypes.SqlInt32(0)) = False Then
				Throw New Exception("Stored Procedure 'pr_applikation_SelectOne' reported the ErrorCode: " & Me.m_iErrorCode.ToString)
			End If

			' An empty result leaves iApplikationnr unchanged and returns the empty table; a miss
			' shows only as Rows.Count = 0.
			If toReturn.Rows.Count > 0 Then
				m_iApplikationnr = CType(toReturn.Rows(0)("applikationnr"), Integer)
			End If

			Return toReturn

		Catch ex As Exception
			Throw New Exception("clsJournalApplikation::SelectOne::Error occured.", ex)
		Finally
			' Only the instance's own connection is closed; adapter and command are released
			' either way.
			If Me.m_bMainConnectionIsCreatedLocal Then
				Me.m_scoMainConnection.Close()
			End If
			cmdToExecute.Dispose()
			adapter.Dispose()
		End Try

	End Function
#End Region

#Region " Public Properties "
	''' <summary>
	''' Set before SelectOne as the key.
	''' </summary>
	Public Property iApplikationnr() As SqlTypes.SqlInt32
		Get
			Return Me.m_iApplikationnr
		End Get
		Set(ByVal Value As SqlTypes.SqlInt32)
			Me.m_iApplikationnr = Value
		End Set
	End Property 'iApplikationnr
#End Region

End Class
End Namespace
