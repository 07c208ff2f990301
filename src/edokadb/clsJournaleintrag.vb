Imports System.Data.SqlClient

Namespace edokadb
''' <summary>
'''  Class for table [dbo].[journaleintrag]
''' </summary>
Public Class clsJournaleintrag
	Inherits clsDBInteractionBase

#Region " Private Member Variables "
	Private m_iEintragnr As System.Data.SqlTypes.SqlInt32
	''' <summary>
	''' The journal the entry belongs to, of the type clsJournal.iJournalnr returns from its Insert.
	''' </summary>
	Private m_iJournalnr As System.Data.SqlTypes.SqlInt32
	Private m_daDatumzeit As System.Data.SqlTypes.SqlDateTime
	Private m_sEintrag As System.Data.SqlTypes.SqlString
#End Region

#Region " Insert "
	''' <summary>
	''' Writes one entry through pr_journaleintrag_Insert and keeps the returned entry number; a
	''' provider's connection must already be open, as ExecuteNonQuery does not open it.
	''' </summary>
	Public Overrides Function Insert() As Boolean

		Dim cmdToExecute As SqlCommand = New SqlCommand

		cmdToExecute.CommandText = "dbo.[pr_journaleintrag_Insert]"
		cmdToExecute.CommandType = CommandType.StoredProcedure

		' Use base class' connection object
		cmdToExecute.Connection = Me.m_scoMainConnection

		Try

			cmdToExecute.Parameters.Add(New SqlParameter("@iJournalnr", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, m_iJournalnr))
			' A Null date is sent as NULL; a set SqlDateTime must lie in the SQL Server datetime
			' range, which the SqlDateTime type enforces when it is built.
			cmdToExecute.Parameters.Add(New SqlParameter("@daDatumzeit", SqlDbType.DateTime, 8, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_daDatumzeit))
			' Entry text is cut to 1024 characters by the parameter size.
			cmdToExecute.Parameters.Add(New SqlParameter("@sEintrag", SqlDbType.VarChar, 1024, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sEintrag))
			cmdToExecute.Parameters.Add(New SqlParameter("@iEintragnr", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, m_iEintragnr))
			cmdToExecute.Parameters.Add(New SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, m_iErrorCode))

			If Me.m_bMainConnectionIsCreatedLocal Then
				Me.m_scoMainConnection.Open()
			Else
				If Me.m_cpMainConnectionProvider.bIsTransactionPending Then
					' Attaching the pending transaction keeps SqlClient from rejecting the command
					' on a connection that has one.
					cmdToExecute.Transaction = Me.m_cpMainConnectionProvider.stCurrentTransaction
				End If
			End If

			cmdToExecute.ExecuteNonQuery()

			' DBNull values are retured as null
			Me.m_iEintragnr = New SqlTypes.SqlInt32(CType(CType(cmdToExecute.Parameters.Item("@iEintragnr").Value, SqlTypes.SqlInt32), Integer))
			' DBNull values are retured as null
			Me.m_iErrorCode = New SqlTypes.SqlInt32(CType(CType(cmdToExecute.Parameters.Item("@iErrorCode").Value, SqlTypes.SqlInt32), Integer))
			' Be sure no error occured
			If Me.m_iErrorCode.Equals(New SqlTypes.SqlInt32(0)) = False Then
				' Any code other than 0 becomes an exception, wrapped again by the Catch so the
				' caller sees this text as InnerException.
				Throw New Exception("Stored Procedure 'pr_journaleintrag_Insert' reported the ErrorCode: " & Me.m_iErrorCode.ToString)
			End If

			' True is the only return value; failures never return False.
			Return True

		Catch ex As Exception
			Throw New Exception("clsJournaleintrag::Insert::Error occured.", ex)
		Finally
			' Only an instance-owned connection is closed, so every Insert without a provider
			' opens and closes its own connection once.
			If Me.m_bMainConnectionIsCreatedLocal Then
				Me.m_scoMainConnection.Close()
			End If
			cmdToExecute.Dispose()
		End Try

	End Function
#End Region

#Region " Public Properties "
	''' <summary>
	''' Meaningful only after a successful Insert.
	''' </summary>
	Public Property iEintragnr() As SqlTypes.SqlInt32
		Get
			Return Me.m_iEintragnr
		End Get
		Set(ByVal Value As SqlTypes.SqlInt32)
			Me.m_iEintragnr = Value
		End Set
	End Property 'iEintragnr
	Public Property iJournalnr() As SqlTypes.SqlInt32
		Get
			Return Me.m_iJournalnr
		End Get
		Set(ByVal Value As SqlTypes.SqlInt32)
			Me.m_iJournalnr = Value
		End Set
	End Property 'iJournalnr
	Public Property daDatumzeit() As SqlTypes.SqlDateTime
		Get
			Return Me.m_daDatumzeit
		End Get
		Set(ByVal Value As SqlTypes.SqlDateTime)
			Me.m_daDatumzeit = Value
		End Set
	End Property 'daDatumzeit
	Public Property sEintrag() As SqlTypes.SqlString
		Get
			Return Me.m_sEintrag
		End Get
		Set(ByVal Value As SqlTypes.SqlString)
			Me.m_sEintrag = Value
		End Set
	End Property 'sEintrag
#End Region

End Class
End Namespace
