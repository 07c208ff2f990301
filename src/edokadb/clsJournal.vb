Imports System.Data.SqlClient

Namespace edokadb
''' <summary>
'''  Class for table [dbo].[journal]
''' </summary>
Public Class clsJournal
	Inherits clsDBInteractionBase

#Region " Private Member Variables "
	Private m_iJournalnr As System.Data.SqlTypes.SqlInt32
	Private m_iApplikationnr As System.Data.SqlTypes.SqlInt32
	Private m_daStart As System.Data.SqlTypes.SqlDateTime
	Private m_bFehlerhaft As System.Data.SqlTypes.SqlBoolean
	Private m_sFehlerbeschreibung As System.Data.SqlTypes.SqlString
#End Region

#Region " Insert "
	''' <summary>
	''' Inserts one row through pr_journal_Insert from the fields and stores the returned journal
	''' number. Unlike Fill, ExecuteNonQuery does not open a closed connection, so with a provider
	''' connection the caller must have opened it first.
	''' </summary>
	Public Overrides Function Insert() As Boolean

		Dim cmdToExecute As SqlCommand = New SqlCommand

		cmdToExecute.CommandText = "dbo.[pr_journal_Insert]"
		cmdToExecute.CommandType = CommandType.StoredProcedure

		' Use base class' connection object
		cmdToExecute.Connection = Me.m_scoMainConnection

		Try

			' The inputs are SqlTypes values, so a field left Null is sent to the procedure as
			' database NULL.
			cmdToExecute.Parameters.Add(New SqlParameter("@iApplikationnr", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, m_iApplikationnr))
			cmdToExecute.Parameters.Add(New SqlParameter("@daStart", SqlDbType.DateTime, 8, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_daStart))
			cmdToExecute.Parameters.Add(New SqlParameter("@bFehlerhaft", SqlDbType.Bit, 1, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_bFehlerhaft))
			' A description longer than 1024 characters is cut to that size by the parameter
			' before it is sent.
			cmdToExecute.Parameters.Add(New SqlParameter("@sFehlerbeschreibung", SqlDbType.VarChar, 1024, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sFehlerbeschreibung))
			cmdToExecute.Parameters.Add(New SqlParameter("@iJournalnr", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, m_iJournalnr))
			cmdToExecute.Parameters.Add(New SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, m_iErrorCode))

			If Me.m_bMainConnectionIsCreatedLocal Then
				Me.m_scoMainConnection.Open()
			Else
				' The command joins the provider's transaction only while one is flagged pending;
				' otherwise it runs on its own.
				If Me.m_cpMainConnectionProvider.bIsTransactionPending Then
					cmdToExecute.Transaction = Me.m_cpMainConnectionProvider.stCurrentTransaction
				End If
			End If

			cmdToExecute.ExecuteNonQuery()

			' DBNull values are retured as null
			Me.m_iJournalnr = New SqlTypes.SqlInt32(CType(CType(cmdToExecute.Parameters.Item("@iJournalnr").Value, SqlTypes.SqlInt32), Integer))
			' DBNull values are retured as null
			Me.m_iErrorCode = New SqlTypes.SqlInt32(CType(CType(cmdToExecute.Parameters.Item("@iErrorCode").Value, SqlTypes.SqlInt32), Integer))
			' Be sure no error occured
			If Me.m_iErrorCode.Equals(New SqlTypes.SqlInt32(0)) = False Then
				' Thrown inside the Try, so the Catch below wraps it and the caller finds this
				' text in InnerException.
				Throw New Exception("Stored Procedure 'pr_journal_Insert' reported the ErrorCode: " & Me.m_iErrorCode.ToString)
			End If

			' Success is only ever reported as True; every failure leaves as an exception, never
			' as False.
			Return True

		Catch ex As Exception
			Throw New Exception("clsJournal::Insert::Error occured.", ex)
		Finally
			' A provider's connection is not closed here; its owner closes it.
			If Me.m_bMainConnectionIsCreatedLocal Then
				Me.m_scoMainConnection.Close()
			End If
			cmdToExecute.Dispose()
		End Try

	End Function
#End Region

#Region " Public Properties "
	''' <summary>
	''' After a successful Insert it holds the new journal number, the kind of value
	''' clsJournaleintrag takes as its iJournalnr input.
	''' </summary>
	Public Property iJournalnr() As SqlTypes.SqlInt32
		Get
			Return Me.m_iJournalnr
		End Get
		Set(ByVal Value As SqlTypes.SqlInt32)
			Me.m_iJournalnr = Value
		End Set
	End Property 'iJournalnr
	Public Property iApplikationnr() As SqlTypes.SqlInt32
		Get
			Return Me.m_iApplikationnr
		End Get
		Set(ByVal Value As SqlTypes.SqlInt32)
			Me.m_iApplikationnr = Value
		End Set
	End Property 'iApplikationnr
	Public Property daStart() As SqlTypes.SqlDateTime
		Get
			Return Me.m_daStart
		End Get
		Set(ByVal Value As SqlTypes.SqlDateTime)
			Me.m_daStart = Value
		End Set
	End Property 'daStart
	''' <summary>
	''' Left unset, it stays SqlBoolean.Null and is sent as NULL.
	''' </summary>
	Public Property bFehlerhaft() As SqlTypes.SqlBoolean
		Get
			Return Me.m_bFehlerhaft
		End Get
		Set(ByVal Value As SqlTypes.SqlBoolean)
			Me.m_bFehlerhaft = Value
		End Set
	End Property 'bFehlerhaft
	Public Property sFehlerbeschreibung() As SqlTypes.SqlString
		Get
			Return Me.m_sFehlerbeschreibung
		End Get
		Set(ByVal Value As SqlTypes.SqlString)
			Me.m_sFehlerbeschreibung = Value
		End Set
	End Property 'sFehlerbeschreibung
#End Region

End Class
End Namespace
