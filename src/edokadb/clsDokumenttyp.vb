Imports System.Data.SqlClient

Namespace edokadb
''' <summary>
'''  Class for table [dbo].[dokumenttyp]
''' </summary>
Public Class clsDokumenttyp
	Inherits clsDBInteractionBase

#Region " Private Member Variables "
	Private m_iDokumenttypnr As System.Data.SqlTypes.SqlInt32
	Private m_bNurnative As System.Data.SqlTypes.SqlBoolean
	Private m_iOffice_vorlagenr As System.Data.SqlTypes.SqlInt32
#End Region

#Region " SelectOne "
	''' <summary>
	''' Runs pr_dokumenttyp_SelectOne for m_iDokumenttypnr, returns the filled table and copies the
	''' first row into the fields; any failure, including a non-zero error code, comes out as one
	''' wrapped exception.
	''' </summary>
	Public Overrides Function SelectOne() As DataTable

		Dim cmdToExecute As SqlCommand = New SqlCommand

		cmdToExecute.CommandText = "dbo.[pr_dokumenttyp_SelectOne]"
		cmdToExecute.CommandType = CommandType.StoredProcedure

		Dim toReturn As New DataTable("dokumenttyp")
		' Fill opens a closed connection itself and closes it again, so this query also works on a
		' provider's connection that is not open.
		Dim adapter As New SqlDataAdapter(cmdToExecute)

		' Use base class' connection object
		cmdToExecute.Connection = Me.m_scoMainConnection

		Try

			' The key input, taken from iDokumenttypnr as set before the call.
			cmdToExecute.Parameters.Add(New SqlParameter("@idokumenttypnr", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_iDokumenttypnr))
			cmdToExecute.Parameters.Add(New SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, m_iErrorCode))

			If Me.m_bMainConnectionIsCreatedLocal Then
				Me.m_scoMainConnection.Open()
			Else
				' SqlClient refuses a command on a connection with a pending local transaction
				' unless the command carries it, hence the provider's transaction is attached.
				If Me.m_cpMainConnectionProvider.bIsTransactionPending Then
					cmdToExecute.Transaction = Me.m_cpMainConnectionProvider.stCurrentTransaction
				End If
			End If

			adapter.Fill(toReturn)

			' Output parameters hold their values only after Fill has closed its reader, so the
			' code is read here and not before.
			Me.m_iErrorCode = New SqlTypes.SqlInt32(CType(CType(cmdToExecute.Parameters.Item("@iErrorCode").Value, SqlTypes.SqlInt32), Integer))
			If Me.m_iErrorCode.Equals(New SqlTypes.SqlInt32(0)) = False Then
				Throw New Exception("Stored Procedure 'pr_dokumenttyp_SelectOne' reported the ErrorCode: " & Me.m_iErrorCode.ToString)
			End If

			' With no matching row the fields keep their previous values and an empty table is
			' returned; no exception marks the miss.
			If toReturn.Rows.Count > 0 Then
				m_iDokumenttypnr = CType(toReturn.Rows(0)("dokumenttypnr"), Integer)
				' A DBNull column becomes SqlBoolean.Null, on which reading Value throws.
				If toReturn.Rows(0)("nurnative") Is System.DBNull.Value Then
					m_bNurnative = SqlTypes.SqlBoolean.Null
				Else
					m_bNurnative = CType(toReturn.Rows(0)("nurnative"), Boolean)
				End If
				If toReturn.Rows(0)("office_vorlagenr") Is System.DBNull.Value Then
					m_iOffice_vorlagenr = SqlTypes.SqlInt32.Null
				Else
					m_iOffice_vorlagenr = CType(toReturn.Rows(0)("office_vorlagenr"), Integer)
				End If
			End If

			Return toReturn

		Catch ex As Exception
			Throw New Exception("clsDokumenttyp::SelectOne::Error occured.", ex)
		Finally
			' Only the own connection is closed; a provider's connection keeps the state it had.
			If Me.m_bMainConnectionIsCreatedLocal Then
				Me.m_scoMainConnection.Close()
			End If
			cmdToExecute.Dispose()
			adapter.Dispose()
		End Try

	End Function
#End Region

#Region " Public Properties "
	Public Property iDokumenttypnr() As SqlTypes.SqlInt32
		Get
			Return Me.m_iDokumenttypnr
		End Get
		Set(ByVal Value As SqlTypes.SqlInt32)
			Me.m_iDokumenttypnr = Value
		End Set
	End Property 'iDokumenttypnr
	Public Property bNurnative() As SqlTypes.SqlBoolean
		Get
			Return Me.m_bNurnative
		End Get
		Set(ByVal Value As SqlTypes.SqlBoolean)
			Me.m_bNurnative = Value
		End Set
	End Property 'bNurnative
	Public Property iOffice_vorlagenr() As SqlTypes.SqlInt32
		Get
			Return Me.m_iOffice_vorlagenr
		End Get
		Set(ByVal Value As SqlTypes.SqlInt32)
			Me.m_iOffice_vorlagenr = Value
		End Set
	End Property 'iOffice_vorlagenr
#End Region

End Class
End Namespace
