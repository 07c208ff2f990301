' Maps one row of the edex_sb_serienbrief table onto nullable SqlTypes fields and moves it to and
' from SQL Server only through the dbo.pr_edex_sb_serienbrief_* stored procedures. Callers fill
' the fields through the properties and call Insert or Update, or set iSerienbriefnr and call
' SelectOne or Delete, while SelectAll returns every row without touching the fields. Each of the
' five methods builds its own SqlCommand, then either opens the inherited main connection itself
' or joins the provider's pending transaction. Each reads the @iErrorCode output into m_iErrorCode
' and turns a nonzero code, or any other failure, into a wrapped exception.
Option Explicit On
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.ComponentModel.TypeConverter
Imports System.Collections

Namespace edokadb
    ''' <summary>
    ''' The fields hold the column values between calls, and each one starts as its SqlTypes
    ''' default, which is Null, so a fresh object sends NULL for every column it was not given.
    ''' Insert writes the generated number back into m_iSerienbriefnr and SelectOne overwrites the
    ''' fields from the first returned row. Because of this, the same instance can be inserted and
    ''' then updated or deleted without setting the key again. All five database methods share the
    ''' inherited connection, provider, local-creation flag and m_iErrorCode, so m_iErrorCode only
    ''' reflects the most recent call.
    ''' </summary>
    Public Class clsEdex_sb_serienbrief
        Inherits clsDBInteractionBase
        'locals which holds the property values
        'bound columns
        Private m_iSerienbriefnr As SqlTypes.SqlInt32
        'bound columns
        Private m_sBezeichnung As SqlTypes.SqlString
        'bound columns
        Private m_iVerantwortlich As SqlTypes.SqlInt32
        'bound columns
        Private m_iPostzustellung As SqlTypes.SqlInt32
        'bound columns
        Private m_daDokumentdatum As SqlTypes.SqlDateTime
        'bound columns
        Private m_iZustaendig As SqlTypes.SqlInt32
        'bound columns
        Private m_iUnterschriftlinks As SqlTypes.SqlInt32
        'bound columns
        Private m_iUnterschriftrechts As SqlTypes.SqlInt32
        'bound columns
        Private m_iTeam As SqlTypes.SqlInt32
        'bound columns
        Private m_daArchivdatum As SqlTypes.SqlDateTime
        'bound columns
        Private m_daTermin As SqlTypes.SqlDateTime
        'bound columns
        Private m_sBemerkung As SqlTypes.SqlString
        'bound columns
        Private m_daErstellt_am As SqlTypes.SqlDateTime
        'bound columns
        Private m_daMutiert_am As SqlTypes.SqlDateTime
        'bound columns
        Private m_iMutierer As SqlTypes.SqlInt32
        'bound columns
        Private m_bAktiv As SqlTypes.SqlBoolean
        'bound columns
        Private m_iStatus As SqlTypes.SqlInt32
        'bound columns
        Private m_iDokumenttypnr As SqlTypes.SqlInt32
        'bound columns
        Private m_iWindowwidth As SqlTypes.SqlInt32
        'bound columns
        Private m_iWindowheight As SqlTypes.SqlInt32
        'bound columns
        Private m_iTreewidth As SqlTypes.SqlInt32
        'bound columns
        Private m_iFehlerhaft As SqlTypes.SqlInt32
        'bound columns
        Private m_iInBearbeitung As SqlTypes.SqlInt32
        'bound columns
        Private m_iErstellt As SqlTypes.SqlInt32
        'bound columns
        Private m_iGedruckt As SqlTypes.SqlInt32
        'bound columns
        Private m_iBestaetigt As SqlTypes.SqlInt32
        'bound columns
        Private m_iAusgeloest As SqlTypes.SqlInt32
        'bound columns
        Private m_iBldossier As SqlTypes.SqlInt32
        ' Comments ------------------------------------------------------------------ 
        '     Procedure         : Public Function Insert()
        '     Comment(((Purpose)))   : inserts values into the respective table
        '     Created at        : 22.04.2005 00:00:00
        ' ---------------------------------------------------------------------------
        Public Overrides Function Insert() As Boolean
            ' A new command is built on every call and disposed in Finally, so no parameter list
            ' or transaction setting carries over from one call to the next.
            Dim cmdToExecute As SqlCommand = New SqlClient.SqlCommand()
            ' With CommandType.StoredProcedure, SqlClient sends the parameters below by name.
            ' Their order in this list therefore does not have to follow the order in the
            ' procedure's declaration.
            cmdToExecute.CommandText = "dbo.[pr_edex_sb_serienbrief_Insert]"
            cmdToExecute.CommandType = CommandType.StoredProcedure
            ' m_scoMainConnection belongs to the base class. Whether this method also opens and
            ' closes it is decided further down by m_bMainConnectionIsCreatedLocal.
            cmdToExecute.Connection = m_scoMainConnection
            Try
                ' parameters
                cmdToExecute.Parameters.Add(New SqlParameter("@sbezeichnung", SqlDbType.VarChar, 255, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, Me.m_sBezeichnung))
                ' Every data column except the key is added as an input parameter carrying the
                ' field's SqlTypes value as it stands. A field still at its Null value therefore
                ' reaches the procedure as SQL NULL, not as 0 or an empty string.
                cmdToExecute.Parameters.Add(New SqlParameter("@iverantwortlich", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iVerantwortlich))
                cmdToExecute.Parameters.Add(New SqlParameter("@ipostzustellung", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iPostzustellung))
                ' Date columns are passed as SqlDateTime. A caller-set value outside the range
                ' SqlDateTime can hold already fails when the property value is constructed,
                ' before this method runs.
                cmdToExecute.Parameters.Add(New SqlParameter("@dadokumentdatum", SqlDbType.DateTime, 8, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, Me.m_daDokumentdatum))
                cmdToExecute.Parameters.Add(New SqlParameter("@izustaendig", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iZustaendig))
                cmdToExecute.Parameters.Add(New SqlParameter("@iunterschriftlinks", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iUnterschriftlinks))
                cmdToExecute.Parameters.Add(New SqlParameter("@iunterschriftrechts", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iUnterschriftrechts))
                cmdToExecute.Parameters.Add(New SqlParameter("@iteam", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iTeam))
                cmdToExecute.Parameters.Add(New SqlParameter("@daarchivdatum", SqlDbType.DateTime, 8, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, Me.m_daArchivdatum))
                cmdToExecute.Parameters.Add(New SqlParameter("@datermin", SqlDbType.DateTime, 8, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, Me.m_daTermin))
                ' For variable-length types, Size caps what is transmitted. A 1500-character
                ' remark is sent as its first 1024 characters, and @sbezeichnung above is capped
                ' the same way at 255, so long texts are cut rather than rejected.
                cmdToExecute.Parameters.Add(New SqlParameter("@sbemerkung", SqlDbType.VarChar, 1024, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, Me.m_sBemerkung))
                cmdToExecute.Parameters.Add(New SqlParameter("@daerstellt_am", SqlDbType.DateTime, 8, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, Me.m_daErstellt_am))
                cmdToExecute.Parameters.Add(New SqlParameter("@damutiert_am", SqlDbType.DateTime, 8, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, Me.m_daMutiert_am))
                cmdToExecute.Parameters.Add(New SqlParameter("@imutierer", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iMutierer))
                ' @baktiv is the only Bit parameter. SqlBoolean.True goes as 1, False as 0 and
                ' SqlBoolean.Null as NULL.
                cmdToExecute.Parameters.Add(New SqlParameter("@baktiv", SqlDbType.Bit, 1, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, Me.m_bAktiv))
                cmdToExecute.Parameters.Add(New SqlParameter("@istatus", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iStatus))
                cmdToExecute.Parameters.Add(New SqlParameter("@idokumenttypnr", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iDokumenttypnr))
                ' The integer columns from here on have no range checks in this class. Zero or
                ' negative values set by a caller are passed to the procedure exactly as given.
                cmdToExecute.Parameters.Add(New SqlParameter("@iwindowwidth", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iWindowwidth))
                cmdToExecute.Parameters.Add(New SqlParameter("@iwindowheight", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iWindowheight))
                cmdToExecute.Parameters.Add(New SqlParameter("@itreewidth", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iTreewidth))
                cmdToExecute.Parameters.Add(New SqlParameter("@ifehlerhaft", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iFehlerhaft))
                cmdToExecute.Parameters.Add(New SqlParameter("@iinBearbeitung", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iInBearbeitung))
                cmdToExecute.Parameters.Add(New SqlParameter("@ierstellt", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iErstellt))
                cmdToExecute.Parameters.Add(New SqlParameter("@igedruckt", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iGedruckt))
                cmdToExecute.Parameters.Add(New SqlParameter("@ibestaetigt", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iBestaetigt))
                cmdToExecute.Parameters.Add(New SqlParameter("@iausgeloest", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iAusgeloest))
                ' After this, @iserienbriefnr is added as an Output parameter. The number the
                ' procedure supplies there becomes the object's key, whatever m_iSerienbriefnr
                ' held before the call.
                cmdToExecute.Parameters.Add(New SqlParameter("@ibldossier", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iBldossier))
                ' output
                cmdToExecute.Parameters.Add(New SqlParameter("@iserienbriefnr", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iSerienbriefnr))
                ' @iErrorCode is the procedure's status channel. It is read back after execution,
                ' and any value other than 0 is treated as failure below.
                cmdToExecute.Parameters.Add(New SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iErrorCode))
                ' A connection this object created is opened here and closed again in Finally. A
                ' provider-owned connection is neither opened nor closed by this method, and it
                ' must already be open because ExecuteNonQuery needs an open connection.
                If Me.m_bMainConnectionIsCreatedLocal Then
                    m_scoMainConnection.Open()
                Else
                    ' When the provider has a transaction running, the command is enlisted in it.
                    ' SqlClient refuses to execute a command on a connection with a pending local
                    ' transaction unless the command's Transaction is set to that transaction, and
                    ' enlisting also lets the insert commit or roll back together with the
                    ' provider's other work.
                    If Me.m_cpMainConnectionProvider.bIsTransactionPending Then
                        cmdToExecute.Transaction = Me.m_cpMainConnectionProvider.stCurrentTransaction
                    End If
                End If

                ' Output parameter values are only filled in once this call has returned, which is
                ' why both outputs are read after it.
                cmdToExecute.ExecuteNonQuery()
                'update the primary key fields
                'this field is a output-only field
                Me.m_iSerienbriefnr = New SqlTypes.SqlInt32(CInt(CType(cmdToExecute.Parameters("@iserienbriefnr").Value, SqlTypes.SqlInt32)))

                'update at least the return code-fields
                Me.m_iErrorCode = New SqlTypes.SqlInt32(CInt(CType(cmdToExecute.Parameters("@iErrorCode").Value, SqlTypes.SqlInt32)))
                ' The new key has already been copied into m_iSerienbriefnr before this check, so
                ' a call that fails here can still leave the key changed. If the procedure left
                ' either output NULL, the CInt conversion above has already thrown
                ' SqlNullValueException. For example, an @iErrorCode of 50000 makes m_iErrorCode
                ' 50000 and raises here.
                If Not Me.m_iErrorCode.Equals(New SqlInt32(0)) Then
                    Throw New Exception("Stored Procedure 'pr_edex_sb_serienbrief_Insert' reported the ErrorCode: " & Me.m_iErrorCode.ToString)
                End If

                ' This line is reached only when the error code is exactly 0. Every other path
                ' ends in the Catch below, so a caller sees either True or an exception, never
                ' False.
                Insert = True
            Catch ex As Exception
                'setting up a custom exception message which can be handled better up the stack than a butt-ugly sql server message
                'rethrowing the exception to the caller
                Throw New Exception("clsEdex_sb_serienbrief::Insert::" & "Error occured.", ex)
            Finally
                ' tidy up
                If Me.m_bMainConnectionIsCreatedLocal Then
                    ' Only a locally created connection is closed. A provider-owned one stays open
                    ' so that later calls inside the same transaction can still use it.
                    m_scoMainConnection.Close()
                End If
                ' The command is disposed on success and on failure alike. Its parameter values,
                ' including the outputs, have already been copied into the fields by then.
                cmdToExecute.Dispose()
            End Try
        End Function

        ' Comments ------------------------------------------------------------------ 
        '     Procedure         : Public Function Update()
        '     Comment(((Purpose)))   : Update a unique Record in the respective table
        '     Created at        : 22.04.2005 00:00:00
        ' ---------------------------------------------------------------------------
        Public Overrides Function Update() As Boolean
            ' This follows the same command pattern as Insert, but the key is an input selecting
            ' the row, and only the error code comes back.
            Dim cmdToExecute As SqlCommand = New SqlCommand
            cmdToExecute.CommandText = "dbo.[pr_edex_sb_serienbrief_Update]"
            cmdToExecute.CommandType = CommandType.StoredProcedure
            cmdToExecute.Connection = m_scoMainConnection
            Try
                ' parameters
                cmdToExecute.Parameters.Add(New SqlParameter("@iserienbriefnr", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, Me.m_iSerienbriefnr))
                ' The row selector @iserienbriefnr above is taken from m_iSerienbriefnr, which is
                ' set by the property, by Insert or by SelectOne. If none of these ran, the
                ' field's Null default is what gets sent. Every column is sent on each call, not
                ' only the changed ones, so loading the row with SelectOne first means untouched
                ' columns go out with the values just read.
                cmdToExecute.Parameters.Add(New SqlParameter("@sbezeichnung", SqlDbType.VarChar, 255, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, Me.m_sBezeichnung))
                cmdToExecute.Parameters.Add(New SqlParameter("@iverantwortlich", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iVerantwortlich))
                cmdToExecute.Parameters.Add(New SqlParameter("@ipostzustellung", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iPostzustellung))
                cmdToExecute.Parameters.Add(New SqlParameter("@dadokumentdatum", SqlDbType.DateTime, 8, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, Me.m_daDokumentdatum))
                cmdToExecute.Parameters.Add(New SqlParameter("@izustaendig", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iZustaendig))
                cmdToExecute.Parameters.Add(New SqlParameter("@iunterschriftlinks", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iUnterschriftlinks))
                cmdToExecute.Parameters.Add(New SqlParameter("@iunterschriftrechts", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iUnterschriftrechts))
                cmdToExecute.Parameters.Add(New SqlParameter("@iteam", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iTeam))
                cmdToExecute.Parameters.Add(New SqlParameter("@daarchivdatum", SqlDbType.DateTime, 8, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, Me.m_daArchivdatum))
                cmdToExecute.Parameters.Add(New SqlParameter("@datermin", SqlDbType.DateTime, 8, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, Me.m_daTermin))
                ' The same 1024-character cap as in Insert applies here, so an overlong remark is
                ' also cut on update.
                cmdToExecute.Parameters.Add(New SqlParameter("@sbemerkung", SqlDbType.VarChar, 1024, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, Me.m_sBemerkung))
                cmdToExecute.Parameters.Add(New SqlParameter("@daerstellt_am", SqlDbType.DateTime, 8, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, Me.m_daErstellt_am))
                cmdToExecute.Parameters.Add(New SqlParameter("@damutiert_am", SqlDbType.DateTime, 8, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, Me.m_daMutiert_am))
                cmdToExecute.Parameters.Add(New SqlParameter("@imutierer", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iMutierer))
                ' A Null m_bAktiv is sent as NULL here as well. It is not turned into False.
                cmdToExecute.Parameters.Add(New SqlParameter("@baktiv", SqlDbType.Bit, 1, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, Me.m_bAktiv))
                cmdToExecute.Parameters.Add(New SqlParameter("@istatus", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iStatus))
                cmdToExecute.Parameters.Add(New SqlParameter("@idokumenttypnr", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iDokumenttypnr))
                cmdToExecute.Parameters.Add(New SqlParameter("@iwindowwidth", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iWindowwidth))
                cmdToExecute.Parameters.Add(New SqlParameter("@iwindowheight", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iWindowheight))
                cmdToExecute.Parameters.Add(New SqlParameter("@itreewidth", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iTreewidth))
                cmdToExecute.Parameters.Add(New SqlParameter("@ifehlerhaft", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iFehlerhaft))
                cmdToExecute.Parameters.Add(New SqlParameter("@iinBearbeitung", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iInBearbeitung))
                cmdToExecute.Parameters.Add(New SqlParameter("@ierstellt", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iErstellt))
                cmdToExecute.Parameters.Add(New SqlParameter("@igedruckt", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iGedruckt))
                cmdToExecute.Parameters.Add(New SqlParameter("@ibestaetigt", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iBestaetigt))
                cmdToExecute.Parameters.Add(New SqlParameter("@iausgeloest", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iAusgeloest))
                cmdToExecute.Parameters.Add(New SqlParameter("@ibldossier", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iBldossier))
                ' output
                cmdToExecute.Parameters.Add(New SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iErrorCode))
                ' The connection rule is the same as in Insert: open only a connection this object
                ' created, otherwise join the provider's pending transaction so the update shares
                ' its commit or rollback.
                If Me.m_bMainConnectionIsCreatedLocal Then
                    m_scoMainConnection.Open()
                Else
                    If Me.m_cpMainConnectionProvider.bIsTransactionPending Then
                        cmdToExecute.Transaction = Me.m_cpMainConnectionProvider.stCurrentTransaction
                    End If
                End If

                ' The procedure runs once. Its row count is not examined, so the outcome depends
                ' solely on @iErrorCode.
                cmdToExecute.ExecuteNonQuery()
                'update at least the return code-fields
                Me.m_iErrorCode = New SqlTypes.SqlInt32(CInt(CType(cmdToExecute.Parameters("@iErrorCode").Value, SqlTypes.SqlInt32)))
                ' Unlike Insert, nothing but m_iErrorCode is refreshed after the call. The fields
                ' keep exactly the values that were sent.
                If Not Me.m_iErrorCode.Equals(New SqlInt32(0)) Then
                    Throw New Exception("Stored Procedure 'pr_edex_sb_serienbrief_Update' reported the ErrorCode: " & Me.m_iErrorCode.ToString)
                End If

                ' This is reached only with an error code of 0. Every other case leaves through
                ' the wrapped exception.
                Update = True
            Catch ex As Exception
                'setting up a custom exception message which can be handled better up the stack than a butt-ugly sql server message
                'rethrowing the exception to the caller
                Throw New Exception("clsEdex_sb_serienbrief::Update::" & "Error occured.", ex)
            Finally
                ' tidy up
                If Me.m_bMainConnectionIsCreatedLocal Then
                    ' A provider-owned connection stays open after the update, ready for the next
                    ' command in its transaction.
                    m_scoMainConnection.Close()
                End If
                ' The command is disposed in every case, including when the procedure reported an
                ' error.
                cmdToExecute.Dispose()
            End Try
        End Function

        ' Comments ------------------------------------------------------------------ 
        '     Procedure         : Public Function Delete()
        '     Comment(((Purpose)))   : Delete a unique Record in the respective table
        '     Created at        : 22.04.2005 00:00:00
        ' ---------------------------------------------------------------------------
        Public Overrides Function Delete() As Boolean
            ' Delete sends only the key. All the column fields keep their old values after a
            ' successful delete, so a later Insert on this object would send them again and
            ' receive a new number.
            Dim cmdToExecute As SqlCommand = New SqlCommand
            cmdToExecute.CommandText = "dbo.[pr_edex_sb_serienbrief_Delete]"
            cmdToExecute.CommandType = CommandType.StoredProcedure
            cmdToExecute.Connection = m_scoMainConnection
            ' Parameters are added inside the Try, so a failure while building them is wrapped
            ' like any other error.
            Try
                ' parameters
                cmdToExecute.Parameters.Add(New SqlParameter("@iserienbriefnr", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, Me.m_iSerienbriefnr))
                ' output
                cmdToExecute.Parameters.Add(New SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iErrorCode))
                ' The ownership rule is the same as in the other methods: open only a connection
                ' created locally, otherwise enlist in the provider's pending transaction so the
                ' delete can be rolled back with it.
                If Me.m_bMainConnectionIsCreatedLocal Then
                    m_scoMainConnection.Open()
                Else
                    If Me.m_cpMainConnectionProvider.bIsTransactionPending Then
                        cmdToExecute.Transaction = Me.m_cpMainConnectionProvider.stCurrentTransaction
                    End If
                End If

                ' The affected row count is ignored. Success is judged only by the error code read
                ' next, so a key that matches no row is not reported by this method unless the
                ' procedure sets a nonzero code.
                cmdToExecute.ExecuteNonQuery()
                'update at least the return code-fields
                Me.m_iErrorCode = New SqlTypes.SqlInt32(CInt(CType(cmdToExecute.Parameters("@iErrorCode").Value, SqlTypes.SqlInt32)))
                ' A nonzero code throws here and is rewrapped by the Catch, with this message kept
                ' as the inner exception.
                If Not Me.m_iErrorCode.Equals(New SqlInt32(0)) Then
                    Throw New Exception("Stored Procedure 'pr_edex_sb_serienbrief_Delete' reported the ErrorCode: " & Me.m_iErrorCode.ToString)
                End If

                ' The function returns True only when the error code is 0. No path returns False.
                Delete = True
            Catch ex As Exception
                'setting up a custom exception message which can be handled better up the stack than a butt-ugly sql server message
                'rethrowing the exception to the caller
                Throw New Exception("clsEdex_sb_serienbrief::Delete::" & "Error occured.", ex)
            Finally
                ' tidy up
                If Me.m_bMainConnectionIsCreatedLocal Then
                    ' Only a locally created connection is closed. The provider's connection keeps
                    ' serving its transaction.
                    m_scoMainConnection.Close()
                End If
                cmdToExecute.Dispose()
            End Try
        End Function

        ' Comments ------------------------------------------------------------------ 
        '     Procedure         : Public Function SelectOne() As DataTable
        '     Comment(((Purpose)))   : Returns one unique filled record of the respective table
        '     Created at        : 22.04.2005 00:00:00
        ' ---------------------------------------------------------------------------
        Public Overrides Function SelectOne() As DataTable
            ' SelectOne both returns the result table and copies its first row into the fields, so
            ' the key must be set before the call, through the property or a prior Insert.
            Dim cmdToExecute As SqlCommand = New SqlCommand
            cmdToExecute.CommandText = "dbo.[pr_edex_sb_serienbrief_SelectOne]"
            cmdToExecute.CommandType = CommandType.StoredProcedure
            ' The copying below looks up columns by name, so the procedure's result must contain
            ' every column named there. A missing one makes the DataRow indexer throw
            ' ArgumentException, which is then wrapped.
            Dim oResultTable As DataTable = New DataTable("edex_sb_serienbrief")
            ' The adapter runs the same command object, so the connection, parameters and
            ' transaction set below all apply to Fill.
            Dim oResultAdapter As SqlDataAdapter = New SqlDataAdapter(cmdToExecute)
            ' connect
            cmdToExecute.Connection = m_scoMainConnection
            ' From here on, any error, including a failed column lookup during copying, leaves the
            ' fields partly overwritten and surfaces as the wrapped exception.
            Try
                ' parameters
                cmdToExecute.Parameters.Add(New SqlParameter("@iserienbriefnr", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, Me.m_iSerienbriefnr))
                ' output
                cmdToExecute.Parameters.Add(New SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iErrorCode))
                If Me.m_bMainConnectionIsCreatedLocal Then
                    m_scoMainConnection.Open()
                Else
                    If Me.m_cpMainConnectionProvider.bIsTransactionPending Then
                        cmdToExecute.Transaction = Me.m_cpMainConnectionProvider.stCurrentTransaction
                    End If
                End If

                ' Fill runs the procedure and reads the whole result set before it returns.
                ' Because its reader is closed by then, the @iErrorCode output can be read next.
                ' With a connection that is already open, Fill leaves it open, so closing is still
                ' decided in Finally.
                oResultAdapter.Fill(oResultTable)
                'update at least the return code-fields
                Me.m_iErrorCode = New SqlTypes.SqlInt32(CInt(CType(cmdToExecute.Parameters("@iErrorCode").Value, SqlTypes.SqlInt32)))
                ' The error code is checked before any field is touched, so a nonzero code leaves
                ' the fields as they were before the call.
                If Not Me.m_iErrorCode.Equals(New SqlInt32(0)) Then
                    Throw New Exception("Stored Procedure 'pr_edex_sb_serienbrief_SelectOne' reported the ErrorCode: " & Me.m_iErrorCode.ToString)
                End If


                ' With zero rows, every field keeps its previous value and the empty table is
                ' returned. With several rows, only the first is copied into the fields, while all
                ' of them stay in the returned table.
                If oResultTable.Rows.Count > 0 Then
                    ' serienbriefnr is converted without a DBNull test, unlike every other column.
                    ' It is written straight to the field, bypassing the property setter's Null
                    ' check.
                    Me.m_iSerienbriefnr = New SqlTypes.SqlInt32(CInt(oResultTable.Rows(0)("serienbriefnr")))
                    ' Each nullable column maps DBNull to the matching SqlTypes Null. For example,
                    ' a NULL bezeichnung read here becomes SqlString.Null, and a later Update
                    ' sends it back as NULL instead of an empty string.
                    If oResultTable.Rows(0)("bezeichnung") Is DBNull.Value Then
                        Me.m_sBezeichnung = SqlTypes.SqlString.Null
                    Else
                        Me.m_sBezeichnung = New SqlTypes.SqlString(CStr(oResultTable.Rows(0)("bezeichnung")))
                    End If
                    If oResultTable.Rows(0)("verantwortlich") Is DBNull.Value Then
                        Me.m_iVerantwortlich = SqlTypes.SqlInt32.Null
                    Else
                        Me.m_iVerantwortlich = New SqlTypes.SqlInt32(CInt(oResultTable.Rows(0)("verantwortlich")))
                    End If
                    If oResultTable.Rows(0)("postzustellung") Is DBNull.Value Then
                        Me.m_iPostzustellung = SqlTypes.SqlInt32.Null
                    Else
                        Me.m_iPostzustellung = New SqlTypes.SqlInt32(CInt(oResultTable.Rows(0)("postzustellung")))
                    End If
                    If oResultTable.Rows(0)("dokumentdatum") Is DBNull.Value Then
                        Me.m_daDokumentdatum = SqlTypes.SqlDateTime.Null
                    Else
                        ' The value passes through a Date into SqlDateTime. SqlDateTime stores
                        ' time of day in 1/300-second ticks, so a value keeps its exact time
                        ' through a save and reload only at that precision.
                        Me.m_daDokumentdatum = New SqlTypes.SqlDateTime(CDate(oResultTable.Rows(0)("dokumentdatum")))
                    End If
                    If oResultTable.Rows(0)("zustaendig") Is DBNull.Value Then
                        Me.m_iZustaendig = SqlTypes.SqlInt32.Null
                    Else
                        Me.m_iZustaendig = New SqlTypes.SqlInt32(CInt(oResultTable.Rows(0)("zustaendig")))
                    End If
                    If oResultTable.Rows(0)("unterschriftlinks") Is DBNull.Value Then
                        Me.m_iUnterschriftlinks = SqlTypes.SqlInt32.Null
                    Else
                        Me.m_iUnterschriftlinks = New SqlTypes.SqlInt32(CInt(oResultTable.Rows(0)("unterschriftlinks")))
                    End If
                    If oResultTable.Rows(0)("unterschriftrechts") Is DBNull.Value Then
                        Me.m_iUnterschriftrechts = SqlTypes.SqlInt32.Null
                    Else
                        Me.m_iUnterschriftrechts = New SqlTypes.SqlInt32(CInt(oResultTable.Rows(0)("unterschriftrechts")))
                    End If
                    If oResultTable.Rows(0)("team") Is DBNull.Value Then
                        Me.m_iTeam = SqlTypes.SqlInt32.Null
                    Else
                        Me.m_iTeam = New SqlTypes.SqlInt32(CInt(oResultTable.Rows(0)("team")))
                    End If
                    If oResultTable.Rows(0)("archivdatum") Is DBNull.Value Then
                        Me.m_daArchivdatum = SqlTypes.SqlDateTime.Null
                    Else
                        Me.m_daArchivdatum = New SqlTypes.SqlDateTime(CDate(oResultTable.Rows(0)("archivdatum")))
                    End If
                    If oResultTable.Rows(0)("termin") Is DBNull.Value Then
                        Me.m_daTermin = SqlTypes.SqlDateTime.Null
                    Else
                        Me.m_daTermin = New SqlTypes.SqlDateTime(CDate(oResultTable.Rows(0)("termin")))
                    End If
                    If oResultTable.Rows(0)("bemerkung") Is DBNull.Value Then
                        Me.m_sBemerkung = SqlTypes.SqlString.Null
                    Else
                        Me.m_sBemerkung = New SqlTypes.SqlString(CStr(oResultTable.Rows(0)("bemerkung")))
                    End If
                    If oResultTable.Rows(0)("erstellt_am") Is DBNull.Value Then
                        Me.m_daErstellt_am = SqlTypes.SqlDateTime.Null
                    Else
                        Me.m_daErstellt_am = New SqlTypes.SqlDateTime(CDate(oResultTable.Rows(0)("erstellt_am")))
                    End If
                    If oResultTable.Rows(0)("mutiert_am") Is DBNull.Value Then
                        Me.m_daMutiert_am = SqlTypes.SqlDateTime.Null
                    Else
                        Me.m_daMutiert_am = New SqlTypes.SqlDateTime(CDate(oResultTable.Rows(0)("mutiert_am")))
                    End If
                    If oResultTable.Rows(0)("mutierer") Is DBNull.Value Then
                        Me.m_iMutierer = SqlTypes.SqlInt32.Null
                    Else
                        Me.m_iMutierer = New SqlTypes.SqlInt32(CInt(oResultTable.Rows(0)("mutierer")))
                    End If
                    If oResultTable.Rows(0)("aktiv") Is DBNull.Value Then
                        Me.m_bAktiv = SqlTypes.SqlBoolean.Null
                    Else
                        ' aktiv is the only column converted with CBool. A bit column arrives as a
                        ' Boolean, and DBNull maps to SqlBoolean.Null rather than False.
                        Me.m_bAktiv = New SqlTypes.SqlBoolean(CBool(oResultTable.Rows(0)("aktiv")))
                    End If
                    If oResultTable.Rows(0)("status") Is DBNull.Value Then
                        Me.m_iStatus = SqlTypes.SqlInt32.Null
                    Else
                        Me.m_iStatus = New SqlTypes.SqlInt32(CInt(oResultTable.Rows(0)("status")))
                    End If
                    If oResultTable.Rows(0)("dokumenttypnr") Is DBNull.Value Then
                        Me.m_iDokumenttypnr = SqlTypes.SqlInt32.Null
                    Else
                        Me.m_iDokumenttypnr = New SqlTypes.SqlInt32(CInt(oResultTable.Rows(0)("dokumenttypnr")))
                    End If
                    If oResultTable.Rows(0)("windowwidth") Is DBNull.Value Then
                        Me.m_iWindowwidth = SqlTypes.SqlInt32.Null
                    Else
                        Me.m_iWindowwidth = New SqlTypes.SqlInt32(CInt(oResultTable.Rows(0)("windowwidth")))
                    End If
                    If oResultTable.Rows(0)("windowheight") Is DBNull.Value Then
                        Me.m_iWindowheight = SqlTypes.SqlInt32.Null
                    Else
                        Me.m_iWindowheight = New SqlTypes.SqlInt32(CInt(oResultTable.Rows(0)("windowheight")))
                    End If
                    If oResultTable.Rows(0)("treewidth") Is DBNull.Value Then
                        Me.m_iTreewidth = SqlTypes.SqlInt32.Null
                    Else
                        Me.m_iTreewidth = New SqlTypes.SqlInt32(CInt(oResultTable.Rows(0)("treewidth")))
                    End If
                    If oResultTable.Rows(0)("fehlerhaft") Is DBNull.Value Then
                        Me.m_iFehlerhaft = SqlTypes.SqlInt32.Null
                    Else
                        Me.m_iFehlerhaft = New SqlTypes.SqlInt32(CInt(oResultTable.Rows(0)("fehlerhaft")))
                    End If
                    ' DataColumnCollection lookups first try an exact-case match and then a
                    ' case-insensitive one. So "inBearbeitung" still finds the column if the
                    ' result spells it differently.
                    If oResultTable.Rows(0)("inBearbeitung") Is DBNull.Value Then
                        Me.m_iInBearbeitung = SqlTypes.SqlInt32.Null
                    Else
                        Me.m_iInBearbeitung = New SqlTypes.SqlInt32(CInt(oResultTable.Rows(0)("inBearbeitung")))
                    End If
                    If oResultTable.Rows(0)("erstellt") Is DBNull.Value Then
                        Me.m_iErstellt = SqlTypes.SqlInt32.Null
                    Else
                        Me.m_iErstellt = New SqlTypes.SqlInt32(CInt(oResultTable.Rows(0)("erstellt")))
                    End If
                    If oResultTable.Rows(0)("gedruckt") Is DBNull.Value Then
                        Me.m_iGedruckt = SqlTypes.SqlInt32.Null
                    Else
                        Me.m_iGedruckt = New SqlTypes.SqlInt32(CInt(oResultTable.Rows(0)("gedruckt")))
                    End If
                    If oResultTable.Rows(0)("bestaetigt") Is DBNull.Value Then
                        Me.m_iBestaetigt = SqlTypes.SqlInt32.Null
                    Else
                        Me.m_iBestaetigt = New SqlTypes.SqlInt32(CInt(oResultTable.Rows(0)("bestaetigt")))
                    End If
                    If oResultTable.Rows(0)("ausgeloest") Is DBNull.Value Then
                        Me.m_iAusgeloest = SqlTypes.SqlInt32.Null
                    Else
                        Me.m_iAusgeloest = New SqlTypes.SqlInt32(CInt(oResultTable.Rows(0)("ausgeloest")))
                    End If
                    If oResultTable.Rows(0)("bldossier") Is DBNull.Value Then
                        Me.m_iBldossier = SqlTypes.SqlInt32.Null
                    Else
                        Me.m_iBldossier = New SqlTypes.SqlInt32(CInt(oResultTable.Rows(0)("bldossier")))
                    End If
                End If
                ' The whole filled table is returned even when it has no rows, so callers must
                ' check Rows.Count rather than test for Nothing.
                SelectOne = oResultTable
            Catch ex As Exception
                'setting up a custom exception message which can be handled better up the stack than a butt-ugly sql server message
                Throw New Exception("clsEdex_sb_serienbrief::SelectOne::" & "Error occured.", ex)
            Finally
                ' tidy up
                If Me.m_bMainConnectionIsCreatedLocal Then
                    m_scoMainConnection.Close()
                End If
                cmdToExecute.Dispose()
                ' The adapter is disposed together with the command. The returned DataTable does
                ' not depend on either of them.
                oResultAdapter.Dispose()


            End Try
        End Function

        ' Comments ------------------------------------------------------------------ 
        '     Procedure         : Public Function SelectAll() As DataTable
        '     Comment(((Purpose)))   : Returns all records of the respective table
        '     Created at        : 22.04.2005 00:00:00
        ' ---------------------------------------------------------------------------
        Public Overrides Function SelectAll() As DataTable
            ' SelectAll reads every row into a new DataTable and copies none of them into the
            ' fields. m_iErrorCode is the only member of this object it changes.
            Dim cmdToExecute As SqlCommand = New SqlCommand
            cmdToExecute.CommandText = "dbo.[pr_edex_sb_serienbrief_SelectAll]"
            cmdToExecute.CommandType = CommandType.StoredProcedure
            Dim oResultTable As DataTable = New DataTable("edex_sb_serienbrief")
            Dim oResultAdapter As SqlDataAdapter = New SqlDataAdapter(cmdToExecute)
            ' connect
            cmdToExecute.Connection = m_scoMainConnection
            ' This procedure takes no input parameters. Only the status output is added.
            Try
                ' parameters
                ' output
                cmdToExecute.Parameters.Add(New SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, Me.m_iErrorCode))
                If Me.m_bMainConnectionIsCreatedLocal Then
                    m_scoMainConnection.Open()
                Else
                    If Me.m_cpMainConnectionProvider.bIsTransactionPending Then
                        cmdToExecute.Transaction = Me.m_cpMainConnectionProvider.stCurrentTransaction
                    End If
                End If

                ' As in SelectOne, Fill has read the full result and closed its reader before the
                ' status output is read on the next step.
                oResultAdapter.Fill(oResultTable)
                'update at least the return code-fields
                Me.m_iErrorCode = New SqlTypes.SqlInt32(CInt(CType(cmdToExecute.Parameters("@iErrorCode").Value, SqlTypes.SqlInt32)))
                If Not Me.m_iErrorCode.Equals(New SqlInt32(0)) Then
                    Throw New Exception("Stored Procedure 'pr_edex_sb_serienbrief_SelectAll' reported the ErrorCode: " & Me.m_iErrorCode.ToString)
                End If

                ' The table is returned only after the error code is confirmed as 0. A nonzero
                ' code discards it and throws instead.
                SelectAll = oResultTable
            Catch ex As Exception
                'setting up a custom exception message which can be handled better up the stack than a butt-ugly sql server message
                Throw New Exception("clsEdex_sb_serienbrief::SelectAll::" & "Error occured.", ex)
            Finally
                ' tidy up
                If Me.m_bMainConnectionIsCreatedLocal Then
                    m_scoMainConnection.Close()
                End If
                cmdToExecute.Dispose()
                ' Both the command and the adapter are disposed on every path. The returned table
                ' stays usable after that.
                oResultAdapter.Dispose()
            End Try
        End Function

#Region " columns, link mode, default "
        'getter,setter for bound primary key columns
        Public Property iSerienbriefnr() As SqlTypes.SqlInt32
            Get
                ' The key getter returns the SqlInt32 as stored. It is Null until the property,
                ' Insert or SelectOne has set it, so callers can test IsNull before calling
                ' Update, Delete or SelectOne.
                Return m_iSerienbriefnr
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                ' Null is rejected, and every other assignment in this class also stores a
                ' non-Null number, so once the key is set it never returns to Null. For example,
                ' setting SqlInt32.Null throws ArgumentOutOfRangeException, while setting New
                ' SqlInt32(7) stores 7 for the next Update, Delete or SelectOne.
                If Value.IsNull Then
                    Throw New ArgumentOutOfRangeException("iSerienbriefnr", "iSerienbriefnr can't be NULL")
                Else

                    m_iSerienbriefnr = Value
                End If
            End Set
        End Property

        'getter,setter for bound columns
        Public Property sBezeichnung() As SqlTypes.SqlString
            Get
                Return m_sBezeichnung
            End Get
            Set(ByVal Value As SqlTypes.SqlString)

                ' From this setter on, no setter validates anything. Null, empty, zero or negative
                ' values are stored as given and sent to the procedures unchanged by Insert and
                ' Update.
                m_sBezeichnung = Value
            End Set
        End Property

        'getter,setter for bound columns
        Public Property iVerantwortlich() As SqlTypes.SqlInt32
            Get
                Return m_iVerantwortlich
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                m_iVerantwortlich = Value
            End Set
        End Property

        'getter,setter for bound columns
        Public Property iPostzustellung() As SqlTypes.SqlInt32
            Get
                Return m_iPostzustellung
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                m_iPostzustellung = Value
            End Set
        End Property

        'getter,setter for bound columns
        Public Property daDokumentdatum() As SqlTypes.SqlDateTime
            Get
                ' m_daDokumentdatum is written by SelectOne from the dokumentdatum column and sent
                ' as @dadokumentdatum by Insert and Update. Delete and SelectAll leave it
                ' untouched.
                Return m_daDokumentdatum
            End Get
            Set(ByVal Value As SqlTypes.SqlDateTime)

                m_daDokumentdatum = Value
            End Set
        End Property

        'getter,setter for bound columns
        Public Property iZustaendig() As SqlTypes.SqlInt32
            Get
                Return m_iZustaendig
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                ' Assigning a value here changes only the field. Nothing reaches the database
                ' until Insert or Update is called.
                m_iZustaendig = Value
            End Set
        End Property

        'getter,setter for bound columns
        Public Property iUnterschriftlinks() As SqlTypes.SqlInt32
            Get
                Return m_iUnterschriftlinks
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                m_iUnterschriftlinks = Value
            End Set
        End Property

        'getter,setter for bound columns
        Public Property iUnterschriftrechts() As SqlTypes.SqlInt32
            Get
                Return m_iUnterschriftrechts
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                m_iUnterschriftrechts = Value
            End Set
        End Property

        'getter,setter for bound columns
        Public Property iTeam() As SqlTypes.SqlInt32
            Get
                Return m_iTeam
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                m_iTeam = Value
            End Set
        End Property

        'getter,setter for bound columns
        Public Property daArchivdatum() As SqlTypes.SqlDateTime
            Get
                Return m_daArchivdatum
            End Get
            Set(ByVal Value As SqlTypes.SqlDateTime)

                ' A Null value assigned here is sent as NULL for @daarchivdatum on the next Insert
                ' or Update.
                m_daArchivdatum = Value
            End Set
        End Property

        'getter,setter for bound columns
        Public Property daTermin() As SqlTypes.SqlDateTime
            Get
                Return m_daTermin
            End Get
            Set(ByVal Value As SqlTypes.SqlDateTime)

                m_daTermin = Value
            End Set
        End Property

        'getter,setter for bound columns
        Public Property sBemerkung() As SqlTypes.SqlString
            Get
                Return m_sBemerkung
            End Get
            Set(ByVal Value As SqlTypes.SqlString)

                m_sBemerkung = Value
            End Set
        End Property

        'getter,setter for bound columns
        Public Property daErstellt_am() As SqlTypes.SqlDateTime
            Get
                Return m_daErstellt_am
            End Get
            Set(ByVal Value As SqlTypes.SqlDateTime)

                ' The creation and change timestamps are plain columns in this class, filled from
                ' whatever the caller assigns. Neither Insert nor Update sets them to the current
                ' time itself.
                m_daErstellt_am = Value
            End Set
        End Property

        'getter,setter for bound columns
        Public Property daMutiert_am() As SqlTypes.SqlDateTime
            Get
                Return m_daMutiert_am
            End Get
            Set(ByVal Value As SqlTypes.SqlDateTime)

                m_daMutiert_am = Value
            End Set
        End Property

        'getter,setter for bound columns
        Public Property iMutierer() As SqlTypes.SqlInt32
            Get
                Return m_iMutierer
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                ' m_iMutierer is sent as @imutierer on every Insert and Update, so it keeps
                ' whatever value it last had unless the caller changes it.
                m_iMutierer = Value
            End Set
        End Property

        'getter,setter for bound columns
        Public Property bAktiv() As SqlTypes.SqlBoolean
            Get
                Return m_bAktiv
            End Get
            Set(ByVal Value As SqlTypes.SqlBoolean)

                ' The three-state SqlBoolean lets the caller keep NULL apart from False. SelectOne
                ' preserves that difference when it reads the aktiv column.
                m_bAktiv = Value
            End Set
        End Property

        'getter,setter for bound columns
        Public Property iStatus() As SqlTypes.SqlInt32
            Get
                Return m_iStatus
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                m_iStatus = Value
            End Set
        End Property

        'getter,setter for bound columns
        Public Property iDokumenttypnr() As SqlTypes.SqlInt32
            Get
                Return m_iDokumenttypnr
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                ' m_iDokumenttypnr is stored and sent like the other integer columns, with no
                ' lookup or range check in this class.
                m_iDokumenttypnr = Value
            End Set
        End Property

        'getter,setter for bound columns
        Public Property iWindowwidth() As SqlTypes.SqlInt32
            Get
                Return m_iWindowwidth
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                ' The width, height and tree-width values are saved with the row like any other
                ' column. Insert and Update send them as given, and SelectOne restores them from
                ' windowwidth, windowheight and treewidth.
                m_iWindowwidth = Value
            End Set
        End Property

        'getter,setter for bound columns
        Public Property iWindowheight() As SqlTypes.SqlInt32
            Get
                Return m_iWindowheight
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                m_iWindowheight = Value
            End Set
        End Property

        'getter,setter for bound columns
        Public Property iTreewidth() As SqlTypes.SqlInt32
            Get
                Return m_iTreewidth
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                m_iTreewidth = Value
            End Set
        End Property

        'getter,setter for bound columns
        Public Property iFehlerhaft() As SqlTypes.SqlInt32
            Get
                Return m_iFehlerhaft
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                ' m_iFehlerhaft and the following counters or flags are integers, not booleans.
                ' Any Int32 value, including negative ones, is accepted and sent unchanged.
                m_iFehlerhaft = Value
            End Set
        End Property

        'getter,setter for bound columns
        Public Property iInBearbeitung() As SqlTypes.SqlInt32
            Get
                Return m_iInBearbeitung
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                m_iInBearbeitung = Value
            End Set
        End Property

        'getter,setter for bound columns
        Public Property iErstellt() As SqlTypes.SqlInt32
            Get
                Return m_iErstellt
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                m_iErstellt = Value
            End Set
        End Property

        'getter,setter for bound columns
        Public Property iGedruckt() As SqlTypes.SqlInt32
            Get
                Return m_iGedruckt
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                ' m_iGedruckt is written by SelectOne from the gedruckt column and sent as
                ' @igedruckt by Insert and Update.
                m_iGedruckt = Value
            End Set
        End Property

        'getter,setter for bound columns
        Public Property iBestaetigt() As SqlTypes.SqlInt32
            Get
                Return m_iBestaetigt
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                m_iBestaetigt = Value
            End Set
        End Property

        'getter,setter for bound columns
        Public Property iAusgeloest() As SqlTypes.SqlInt32
            Get
                Return m_iAusgeloest
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                m_iAusgeloest = Value
            End Set
        End Property

        'getter,setter for bound columns
        Public Property iBldossier() As SqlTypes.SqlInt32
            Get
                Return m_iBldossier
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                ' m_iBldossier is the last column sent by Insert and Update, as @ibldossier, and
                ' the last one SelectOne reads back, from bldossier.
                m_iBldossier = Value
            End Set
        End Property
#End Region
    End Class
End Namespace
