Imports System.Data.SqlClient

Namespace edokadb
''' <summary>
'''  Class for table [dbo].[mitarbeiter]
''' </summary>
Public Class clsMitarbeiter
	Inherits clsDBInteractionBase

#Region " Private Member Variables "
	''' <summary>
	''' Lookup key, replaced after SelectOne by the mitarbeiternr of the first returned row.
	''' </summary>
	Private m_iMitarbeiternr As System.Data.SqlTypes.SqlInt32
	''' <summary>
	''' Null when the row's tgnummer is DBNull or no row has been read yet.
	''' </summary>
	Private m_sTgnummer As System.Data.SqlTypes.SqlString
#End Region

#Region " SelectOne "
	''' <summary>
	''' Fetches one mitarbeiter row by m_iMitarbeiternr via pr_mitarbeiter_SelectOne, returns the
	''' table and copies mitarbeiternr and tgnummer into the fields; a non-zero error code or any
	''' other failure is rethrown wrapped.
	''' </summary>
	Public Overrides Function SelectOne() As DataTable

		Dim cmdToExecute As SqlCommand = New SqlCommand

		cmdToExecute.CommandText = "dbo.[pr_mitarbeiter_SelectOne]"
		cmdToExecute.CommandType = CommandType.StoredProcedure

		Dim toReturn As New DataTable("mitarbeiter")
		Dim adapter As New SqlDataAdapter(cmdToExecute)

		' Use base class' connection object
		cmdToExecute.Connection = Me.m_scoMainConnection

		Try

			cmdToExecute.Parameters.Add(New SqlParameter("@imitarbeiternr", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_iMitarbeiternr))
			cmdToExecute.Parameters.Add(New SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, m_iErrorCode))

			If Me.m_bMainConnectionIsCreatedLocal Then
				Me.m_scoMainConnection.Open()
			Else
				' With a provider, nothing is opened here; the pending transaction, if flagged, is
				' attached because SqlClient requires it on that connection.
				If Me.m_cpMainConnectionProvider.bIsTransactionPending Then
					cmdToExecute.Transaction = Me.m_cpMainConnectionProvider.stCurrentTransaction
				End If
			End If

			' Fill opens a closed connection for the duration of the fill, so a closed provider
			' connection still works.
			adapter.Fill(toReturn)

			Me.m_iErrorCode = New SqlTypes.SqlInt32(CType(CType(cmdToExecute.Parameters.Item("@iErrorCode").Value, SqlTypes.SqlInt32), Integer))
			If Me.m_iErrorCode.Equals(New SqlTypes.SqlInt32(0)) = False Then
				Throw New Exception("Stored Procedure 'pr_mitarbeiter_SelectOne' reported the ErrorCode: " & Me.m_iErrorCode.ToString)
			End If

			' No row means no field changes and an empty table back.
			If toReturn.Rows.Count > 0 Then
				m_iMitarbeiternr = CType(toReturn.Rows(0)("mitarbeiternr"), Integer)
				' DBNull maps to SqlString.Null rather than an empty string, so the two stay
				' distinguishable.
				If toReturn.Rows(0)("tgnummer") Is System.DBNull.Value Then
					m_sTgnummer = SqlTypes.SqlString.Null
				Else
					m_sTgnummer = CType(toReturn.Rows(0)("tgnummer"), String)
				End If
			End If

			Return toReturn

		Catch ex As Exception
			Throw New Exception("clsMitarbeiter::SelectOne::Error occured.", ex)
		Finally
			' The provider's connection is left to its owner.
			If Me.m_bMainConnectionIsCreatedLocal Then
				Me.m_scoMainConnection.Close()
			End If
			cmdToExecute.Dispose()
			adapter.Dispose()
		End Try

	End Function
#End Region

#Region " Public Properties "
	Public Property iMitarbeiternr() As SqlTypes.SqlInt32
		Get
			Return Me.m_iMitarbeiternr
		End Get
		Set(ByVal Value As SqlTypes.SqlInt32)
			Me.m_iMitarbeiternr = Value
		End Set
	End Property 'iMitarbeiternr
	Public Property sTgnummer() As SqlTypes.SqlString
		Get
			Return Me.m_sTgnummer
		End Get
		Set(ByVal Value As SqlTypes.SqlString)
			Me.m_sTgnummer = Value
		End Set
	End Property 'sTgnummer
#End Region

End Class
End Namespace
