Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Data.SqlTypes

Namespace edokadb

    Public Class clsApplikation
        Inherits clsDBInteractionBase

        ''' <summary>
        ''' SqlTypes structures default to their Null state. Any field never assigned or loaded is
        ''' therefore sent to the procedures as a database NULL rather than as 0, False or an empty
        ''' string.
        ''' </summary>
        Private m_bNet_use As SqlTypes.SqlBoolean
        Private m_bShowlogin As SqlTypes.SqlBoolean
        Private m_bAktiv As SqlTypes.SqlBoolean
        Private m_daLetzer_ams_run As SqlTypes.SqlDateTime
        Private m_daLetzter_rdm_run As SqlTypes.SqlDateTime
        Private m_daLetzter_host_run As SqlTypes.SqlDateTime
        Private m_daErstellt_am As SqlTypes.SqlDateTime
        Private m_daMutiert_am As SqlTypes.SqlDateTime
        Private m_daLetzter_cold_run As SqlTypes.SqlDateTime
        Private m_iZeitintervall_in_Minuten As SqlTypes.SqlInt32
        Private m_iAnzahl_Cold_Viewer As SqlTypes.SqlInt32
        ''' <summary>
        ''' Key of the settings row. Update, Delete and SelectOne select the row by this value, so
        ''' it must be set before calling them.
        ''' </summary>
        Private m_iApplikationsnr As SqlTypes.SqlInt32
        Private m_iBcfont_groesse As SqlTypes.SqlInt32
        ''' <summary>
        ''' Only Insert and Update send this value. Delete and SelectOne send the key alone, so this
        ''' value plays no part in choosing the row.
        ''' </summary>
        Private m_iMandantnr As SqlTypes.SqlInt32
        Private m_iColdstunden As SqlTypes.SqlInt32
        Private m_iRdmstunden As SqlTypes.SqlInt32
        Private m_iAmsstunden As SqlTypes.SqlInt32
        Private m_iMutierer As SqlTypes.SqlInt32
        Private m_iHoststunden As SqlTypes.SqlInt32
        Private m_sColdsystem As SqlTypes.SqlString
        Private m_sColduser As SqlTypes.SqlString
        Private m_sColdpassword As SqlTypes.SqlString
        Private m_sPfad_excel_vorlagen As SqlTypes.SqlString
        Private m_sPfad_word_vorlagen As SqlTypes.SqlString
        Private m_sPfad_dokumente As SqlTypes.SqlString
        Private m_sDokument_server As SqlTypes.SqlString
        Private m_sColdstart As SqlTypes.SqlString
        Private m_sVideomenu As SqlTypes.SqlString
        Private m_sColdgui As SqlTypes.SqlString
        Private m_sPasswort_vorlagenverwaltung As SqlTypes.SqlString
        Private m_sLogisches_laufwerk As SqlTypes.SqlString
        Private m_sPfad_temporaer_dokumente As SqlTypes.SqlString
        Private m_sPasswort_report As SqlTypes.SqlString
        Private m_sUser_report As SqlTypes.SqlString
        Private m_sPfad_reportdateien As SqlTypes.SqlString
        Private m_sBarcode_font As SqlTypes.SqlString
        Private m_sMailadresse As SqlTypes.SqlString
        Private m_sVersion As SqlTypes.SqlString
        Private m_sPasswort_wordvorlagen As SqlTypes.SqlString
        Private m_sPasswort_fileserver As SqlTypes.SqlString
        Private m_sUser_fileserver As SqlTypes.SqlString
        Private m_sReport_server As SqlTypes.SqlString
        Private m_sReport_db As SqlTypes.SqlString
        Private m_sPasswort_excelvorlagen As SqlTypes.SqlString

        ''' <summary>
        ''' Adds nothing to the base constructor. Every field starts Null, so a fresh object passed
        ''' straight to Insert sends NULL for each column, the key included.
        ''' </summary>
        Sub New()

            ' initialize base Class
            MyBase.New()

        End Sub

        Public Overrides Function Insert() As Boolean
            ' Created before the Try, so it always exists when the Finally block disposes it, even
            ' if building the parameters fails.
            Dim cmdToExecute As SqlCommand = New SqlCommand

            ' With CommandType.StoredProcedure this text is only the schema-qualified procedure
            ' name; every value travels as a parameter, never inside the text.
            cmdToExecute.CommandText = "dbo.[pr_applikation_Insert]"
            cmdToExecute.CommandType = CommandType.StoredProcedure

            ' use base class' connection object
            cmdToExecute.Connection = MyBase.m_scoMainConnection

            ' Everything from here on, including opening the connection, is covered. Any failure
            ' is wrapped with the method name, and the Finally block closes a locally created
            ' connection.
            Try
                ' Stored procedure parameters bind by name, so the order of these Add calls does
                ' not matter, but every name must exist on the procedure. The size argument caps
                ' what is sent: a VarChar(50) parameter given a 60-character value transmits only
                ' the first 50 characters.
                cmdToExecute.Parameters.Add(New SqlParameter("@iapplikationsnr", _
                    SqlDbType.Int, 4, _
                    ParameterDirection.Input, _
                    False, 10, 0, "", _
                    DataRowVersion.Proposed, m_iApplikationsnr))
                ' Size 4, so longer version text reaches the procedure cut to its first four
                ' characters.
                cmdToExecute.Parameters.Add(New SqlParameter("@sversion", _
                    SqlDbType.VarChar, 4, _
                    ParameterDirection.Input, _
                    True, 0, 0, "", _
                    DataRowVersion.Proposed, m_sVersion))
                ' Example: a 50-character server name passes whole, while a 51-character one
                ' reaches the procedure without its last character.
                cmdToExecute.Parameters.Add(New SqlParameter("@sdokument_server", _
                    SqlDbType.VarChar, 50, _
                    ParameterDirection.Input, _
                    True, 0, 0, "", _
                    DataRowVersion.Proposed, m_sDokument_server))
                ' A Null SqlBoolean sends NULL, which SelectOne later maps back to SqlBoolean.Null
                ' rather than to False.
                cmdToExecute.Parameters.Add(New SqlParameter("@bnet_use", _
                    SqlDbType.Bit, 1, _
                    ParameterDirection.Input, _
                    True, 1, 0, "", _
                    DataRowVersion.Proposed, m_bNet_use))
                ' Only ten characters fit here, against 50 for the path settings that follow.
                cmdToExecute.Parameters.Add(New SqlParameter("@slogisches_laufwerk", _
                    SqlDbType.VarChar, 10, _
                    ParameterDirection.Input, _
                    True, 0, 0, "", _
                    DataRowVersion.Proposed, m_sLogisches_laufwerk))
                ' Paths are passed through as text; nothing here checks that they exist or joins
                ' them with other settings.
                cmdToExecute.Parameters.Add(New SqlParameter("@spfad_dokumente", _
                    SqlDbType.VarChar, 50, _
                    ParameterDirection.Input, _
                    True, 0, 0, "", _
                    DataRowVersion.Proposed, m_sPfad_dokumente))
                cmdToExecute.Parameters.Add(New SqlParameter("@spfad_word_vorlagen", _
                    SqlDbType.VarChar, 50, _
                    ParameterDirection.Input, _
                    True, 0, 0, "", _
                    DataRowVersion.Proposed, m_sPfad_word_vorlagen))
                cmdToExecute.Parameters.Add(New SqlParameter("@spfad_excel_vorlagen", _
                    SqlDbType.VarChar, 50, _
                    ParameterDirection.Input, _
                    True, 0, 0, "", _
                    DataRowVersion.Proposed, m_sPfad_excel_vorlagen))
                cmdToExecute.Parameters.Add(New SqlParameter("@spfad_temporaer_dokumente", _
                    SqlDbType.VarChar, 50, _
                    ParameterDirection.Input, _
                    True, 0, 0, "", _
                    DataRowVersion.Proposed, m_sPfad_temporaer_dokumente))
                ' User and password pairs such as this one and the next are independent
                ' parameters; sending one without the other is not prevented.
                cmdToExecute.Parameters.Add(New SqlParameter("@suser_fileserver", _
                    SqlDbType.VarChar, 50, _
                    ParameterDirection.Input, _
                    True, 0, 0, "", _
                    DataRowVersion.Proposed, m_sUser_fileserver))
                cmdToExecute.Parameters.Add(New SqlParameter("@spasswort_fileserver", _
                    SqlDbType.VarChar, 50, _
                    ParameterDirection.Input, _
                    True, 0, 0, "", _
                    DataRowVersion.Proposed, m_sPasswort_fileserver))
                cmdToExecute.Parameters.Add(New SqlParameter("@spasswort_wordvorlagen", _
                    SqlDbType.VarChar, 50, _
                    ParameterDirection.Input, _
                    True, 0, 0, "", _
                    DataRowVersion.Proposed, m_sPasswort_wordvorlagen))
                cmdToExecute.Parameters.Add(New SqlParameter("@spasswort_excelvorlagen", _
                    SqlDbType.VarChar, 50, _
                    ParameterDirection.Input, _
                    True, 0, 0, "", _
                    DataRowVersion.Proposed, m_sPasswort_excelvorlagen))
                cmdToExecute.Parameters.Add(New SqlParameter("@sreport_db", _
                    SqlDbType.VarChar, 50, _
                    ParameterDirection.Input, _
                    True, 0, 0, "", _
                    DataRowVersion.Proposed, m_sReport_db))
                ' Same VarChar(50) cap as its neighbours; the extra indentation has no effect.
                cmdToExecute.Parameters.Add(New SqlParameter("@sreport_server", _
                        SqlDbType.VarChar, 50, _
                        ParameterDirection.Input, _
                        True, 0, 0, "", _
                        DataRowVersion.Proposed, m_sReport_server))
                cmdToExecute.Parameters.Add(New SqlParameter("@spfad_reportdateien", _
                    SqlDbType.VarChar, 50, _
                    ParameterDirection.Input, _
                    True, 0, 0, "", _
                    DataRowVersion.Proposed, m_sPfad_reportdateien))
                cmdToExecute.Parameters.Add(New SqlParameter("@suser_report", _
                    SqlDbType.VarChar, 50, _
                    ParameterDirection.Input, _
                    True, 0, 0, "", _
                    DataRowVersion.Proposed, m_sUser_report))
                cmdToExecute.Parameters.Add(New SqlParameter("@spasswort_report", _
                    SqlDbType.VarChar, 50, _
                    ParameterDirection.Input, _
                    True, 0, 0, "", _
                    DataRowVersion.Proposed, m_sPasswort_report))
                cmdToExecute.Parameters.Add(New SqlParameter("@sbarcode_font", _
                    SqlDbType.VarChar, 50, _
                    ParameterDirection.Input, _
                    True, 0, 0, "", _
                    DataRowVersion.Proposed, m_sBarcode_font))
                ' An Int parameter of size 4 takes the full 32-bit range, so every SqlInt32 value
                ' passes without being cut.
                cmdToExecute.Parameters.Add(New SqlParameter("@ibcfont_groesse", _
                    SqlDbType.Int, 4, _
                    ParameterDirection.Input, _
                    True, 10, 0, "", _
                    DataRowVersion.Proposed, m_iBcfont_groesse))
                cmdToExecute.Parameters.Add(New SqlParameter("@smailadresse", _
                    SqlDbType.VarChar, 50, _
                    ParameterDirection.Input, _
                    True, 0, 0, "", _
                    DataRowVersion.Proposed, m_sMailadresse))
                ' A Bit parameter carries True, False or NULL; SqlBoolean.Null becomes NULL, never
                ' False.
                cmdToExecute.Parameters.Add(New SqlParameter("@bshowlogin", _
                    SqlDbType.Bit, 1, _
                    ParameterDirection.Input, _
                    True, 1, 0, "", _
                    DataRowVersion.Proposed, m_bShowlogin))
                cmdToExecute.Parameters.Add(New SqlParameter("@imandantnr", _
                    SqlDbType.Int, 4, _
                    ParameterDirection.Input, _
                    True, 10, 0, "", _
                    DataRowVersion.Proposed, m_iMandantnr))
                ' Same three-state Bit handling as @bshowlogin.
                cmdToExecute.Parameters.Add(New SqlParameter("@baktiv", _
                    SqlDbType.Bit, 1, _
                    ParameterDirection.Input, _
                    True, 1, 0, "", _
                    DataRowVersion.Proposed, m_bAktiv))
                ' Precision 23 and scale 3 describe the SQL datetime type. SqlDateTime keeps time
                ' to 1/300 of a second, so 12:00:00.001 comes back as 12:00:00.000.
                cmdToExecute.Parameters.Add(New SqlParameter("@daerstellt_am", _
                    SqlDbType.DateTime, 8, _
                    ParameterDirection.Input, _
                    True, 23, 3, "", _
                    DataRowVersion.Proposed, m_daErstellt_am))
                ' Goes in exactly as the caller set it; Insert does not stamp the current time.
                cmdToExecute.Parameters.Add(New SqlParameter("@damutiert_am", _
                    SqlDbType.DateTime, 8, _
                    ParameterDirection.Input, _
                    True, 23, 3, "", _
                    DataRowVersion.Proposed, m_daMutiert_am))
                ' Sent as set. An Insert from a fresh object sends NULL here.
                cmdToExecute.Parameters.Add(New SqlParameter("@imutierer", _
                    SqlDbType.Int, 4, _
                    ParameterDirection.Input, _
                    True, 10, 0, "", _
                    DataRowVersion.Proposed, m_iMutierer))
                ' The four run timestamps below all share the DateTime precision noted above for
                ' @daerstellt_am.
                cmdToExecute.Parameters.Add(New SqlParameter("@daletzter_cold_run", _
                    SqlDbType.DateTime, 8, _
                    ParameterDirection.Input, _
                    True, 23, 3, "", _
                    DataRowVersion.Proposed, m_daLetzter_cold_run))
                cmdToExecute.Parameters.Add(New SqlParameter("@daletzer_ams_run", _
                    SqlDbType.DateTime, 8, _
                    ParameterDirection.Input, _
                    True, 23, 3, "", _
                    DataRowVersion.Proposed, m_daLetzer_ams_run))
                cmdToExecute.Parameters.Add(New SqlParameter("@daletzter_rdm_run", _
                    SqlDbType.DateTime, 8, _
                    ParameterDirection.Input, _
                    True, 23, 3, "", _
                    DataRowVersion.Proposed, m_daLetzter_rdm_run))
                cmdToExecute.Parameters.Add(New SqlParameter("@daletzter_host_run", _
                    SqlDbType.DateTime, 8, _
                    ParameterDirection.Input, _
                    True, 23, 3, "", _
                    DataRowVersion.Proposed, m_daLetzter_host_run))
                ' The four hour counts below go out unchecked as plain Int values.
                cmdToExecute.Parameters.Add(New SqlParameter("@irdmstunden", _
                    SqlDbType.Int, 4, _
                    ParameterDirection.Input, _
                    True, 10, 0, "", _
                    DataRowVersion.Proposed, m_iRdmstunden))
                cmdToExecute.Parameters.Add(New SqlParameter("@icoldstunden", _
                    SqlDbType.Int, 4, _
                    ParameterDirection.Input, _
                    True, 10, 0, "", _
                    DataRowVersion.Proposed, m_iColdstunden))
                cmdToExecute.Parameters.Add(New SqlParameter("@iamsstunden", _
                    SqlDbType.Int, 4, _
                    ParameterDirection.Input, _
                    True, 10, 0, "", _
                    DataRowVersion.Proposed, m_iAmsstunden))
                cmdToExecute.Parameters.Add(New SqlParameter("@ihoststunden", _
                    SqlDbType.Int, 4, _
                    ParameterDirection.Input, _
                    True, 10, 0, "", _
                    DataRowVersion.Proposed, m_iHoststunden))
                cmdToExecute.Parameters.Add(New SqlParameter("@scoldsystem", _
                    SqlDbType.VarChar, 50, _
                    ParameterDirection.Input, _
                    True, 0, 0, "", _
                    DataRowVersion.Proposed, m_sColdsystem))
                cmdToExecute.Parameters.Add(New SqlParameter("@scolduser", _
                    SqlDbType.VarChar, 50, _
                    ParameterDirection.Input, _
                    True, 0, 0, "", _
                    DataRowVersion.Proposed, m_sColduser))
                cmdToExecute.Parameters.Add(New SqlParameter("@scoldpassword", _
                    SqlDbType.VarChar, 50, _
                    ParameterDirection.Input, _
                    True, 0, 0, "", _
                    DataRowVersion.Proposed, m_sColdpassword))
                ' One of three VarChar(255) parameters; a 300-character value arrives as its first
                ' 255 characters.
                cmdToExecute.Parameters.Add(New SqlParameter("@scoldgui", _
                    SqlDbType.VarChar, 255, _
                    ParameterDirection.Input, _
                    True, 0, 0, "", _
                    DataRowVersion.Proposed, m_sColdgui))
                ' The parameter name starts with a capital letter, unlike most; it must match the
                ' procedure's own parameter name.
                cmdToExecute.Parameters.Add(New SqlParameter("@sPasswort_vorlagenverwaltung", _
                    SqlDbType.VarChar, 25, _
                    ParameterDirection.Input, _
                    True, 0, 0, "", _
                    DataRowVersion.Proposed, m_sPasswort_vorlagenverwaltung))
                ' Sent unchecked, so 0 or a negative count reaches the procedure as given.
                cmdToExecute.Parameters.Add(New SqlParameter("@iAnzahl_Cold_Viewer", _
                    SqlDbType.Int, 4, _
                    ParameterDirection.Input, _
                    True, 10, 0, "", _
                    DataRowVersion.Proposed, m_iAnzahl_Cold_Viewer))
                cmdToExecute.Parameters.Add(New SqlParameter("@iZeitintervall_in_Minuten", _
                    SqlDbType.Int, 4, _
                    ParameterDirection.Input, _
                    True, 10, 0, "", _
                    DataRowVersion.Proposed, m_iZeitintervall_in_Minuten))
                ' VarChar(255), as are @scoldgui and @svideomenu.
                cmdToExecute.Parameters.Add(New SqlParameter("@scoldstart", _
                    SqlDbType.VarChar, 255, _
                    ParameterDirection.Input, _
                    True, 0, 0, "", _
                    DataRowVersion.Proposed, m_sColdstart))
                cmdToExecute.Parameters.Add(New SqlParameter("@svideomenu", _
                    SqlDbType.VarChar, 255, _
                    ParameterDirection.Input, _
                    True, 0, 0, "", _
                    DataRowVersion.Proposed, m_sVideomenu))

                ' The value passed here is not sent, because the direction is Output; the
                ' procedure fills it and it is read after execution.
                cmdToExecute.Parameters.Add(New SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, m_iErrorCode))

                ' The connection is opened and closed here only when the base class created it for
                ' this object; otherwise its owner keeps it open. If that owner has a transaction
                ' running, the command must be given it, because SqlClient rejects a command on a
                ' connection with a pending local transaction unless its Transaction property is
                ' set.
                If (MyBase.m_bMainConnectionIsCreatedLocal = True) Then
                    ' If Open throws, the Catch wraps the error and the Finally block still calls
                    ' Close, which does nothing on a SqlConnection that never opened.
                    MyBase.m_scoMainConnection.Open()
                Else
                    ' Reached only when the connection comes from a provider. Its
                    ' pending-transaction flag decides whether this Insert joins the caller's
                    ' transaction and commits or rolls back with it.
                    If MyBase.m_cpMainConnectionProvider.bIsTransactionPending = True Then
                        cmdToExecute.Transaction = MyBase.m_cpMainConnectionProvider.stCurrentTransaction
                    End If
                End If

                ' The affected-row count is ignored; success is judged only by @iErrorCode.
                cmdToExecute.ExecuteNonQuery()

                ' Output parameters are only filled once the command has finished, so this read
                ' must come after ExecuteNonQuery.
                Me.m_iErrorCode = cmdToExecute.Parameters("@iErrorCode").Value

                ' Any code other than 0 is raised as an exception. Nothing is rolled back here, so
                ' whether the procedure's work stands depends on the procedure or on the owner of
                ' a pending transaction.
                If (Not Me.m_iErrorCode.Equals(New SqlInt32(0))) Then
                    ' Example: a procedure that sets @iErrorCode to 5 produces "Stored Procedure
                    ' 'pr_applikation_Insert' reported the ErrorCode: 5", and the Catch below
                    ' wraps it once more.
                    Throw New Exception("Stored Procedure 'pr_applikation_Insert' reported the ErrorCode: " & Me.m_iErrorCode.ToString())
                End If

                ' Reached only when the code equals 0, so a True result means the procedure ran
                ' and reported success.
                Return True
            Catch ex As Exception
                ' Every failure, including the error-code exception above, is wrapped once more.
                ' Callers find the procedure's code in InnerException.Message.
                Throw New Exception("clsApplikation::Insert::Error occured.", ex)

            Finally
                ' Mirrors the Open above: a connection created elsewhere is left open for its
                ' owner.
                If (MyBase.m_bMainConnectionIsCreatedLocal = True) Then
                    MyBase.m_scoMainConnection.Close()
                End If
                ' Disposing the command does not close the connection; the check above decides
                ' that.
                cmdToExecute.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Sends every field, including those still Null, for the row whose key is iApplikationsnr.
        ''' To change only some columns, load the row with SelectOne first so the other parameters
        ''' carry their stored values.
        ''' </summary>
        Public Overrides Function Update() As Boolean
            ' Same lifecycle as Insert: a new command for each call, with the connection handled
            ' by the local-or-shared rule and the command disposed in Finally.
            Dim cmdToExecute As SqlCommand = New SqlCommand

            ' Update has no separate key parameter; the procedure receives the same full field set
            ' as Insert.
            cmdToExecute.CommandText = "dbo.[pr_applikation_Update]"
            cmdToExecute.CommandType = CommandType.StoredProcedure

            ' use base class' connection object
            cmdToExecute.Connection = MyBase.m_scoMainConnection

            Try
                ' The key is both how the row is found and a value sent, so Update cannot move
                ' settings to a different key.
                cmdToExecute.Parameters.Add(New SqlParameter("@iapplikationsnr", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_iApplikationsnr))
                ' Each parameter here matches its Insert counterpart in name, type and size. A
                ' change to one list needs the same change in the other, or Insert and Update
                ' would cut the same value differently.
                cmdToExecute.Parameters.Add(New SqlParameter("@sversion", SqlDbType.VarChar, 4, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sVersion))
                cmdToExecute.Parameters.Add(New SqlParameter("@sdokument_server", SqlDbType.VarChar, 50, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sDokument_server))
                cmdToExecute.Parameters.Add(New SqlParameter("@bnet_use", SqlDbType.Bit, 1, ParameterDirection.Input, True, 1, 0, "", DataRowVersion.Proposed, m_bNet_use))
                cmdToExecute.Parameters.Add(New SqlParameter("@slogisches_laufwerk", SqlDbType.VarChar, 10, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sLogisches_laufwerk))
                cmdToExecute.Parameters.Add(New SqlParameter("@spfad_dokumente", SqlDbType.VarChar, 50, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sPfad_dokumente))
                cmdToExecute.Parameters.Add(New SqlParameter("@spfad_word_vorlagen", SqlDbType.VarChar, 50, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sPfad_word_vorlagen))
                cmdToExecute.Parameters.Add(New SqlParameter("@spfad_excel_vorlagen", SqlDbType.VarChar, 50, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sPfad_excel_vorlagen))
                cmdToExecute.Parameters.Add(New SqlParameter("@spfad_temporaer_dokumente", SqlDbType.VarChar, 50, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sPfad_temporaer_dokumente))
                cmdToExecute.Parameters.Add(New SqlParameter("@suser_fileserver", SqlDbType.VarChar, 50, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sUser_fileserver))
                cmdToExecute.Parameters.Add(New SqlParameter("@spasswort_fileserver", SqlDbType.VarChar, 50, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sPasswort_fileserver))
                cmdToExecute.Parameters.Add(New SqlParameter("@spasswort_wordvorlagen", SqlDbType.VarChar, 50, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sPasswort_wordvorlagen))
                cmdToExecute.Parameters.Add(New SqlParameter("@spasswort_excelvorlagen", SqlDbType.VarChar, 50, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sPasswort_excelvorlagen))
                cmdToExecute.Parameters.Add(New SqlParameter("@sreport_db", SqlDbType.VarChar, 50, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sReport_db))
                cmdToExecute.Parameters.Add(New SqlParameter("@sreport_server", SqlDbType.VarChar, 50, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sReport_server))
                cmdToExecute.Parameters.Add(New SqlParameter("@spfad_reportdateien", SqlDbType.VarChar, 50, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sPfad_reportdateien))
                cmdToExecute.Parameters.Add(New SqlParameter("@suser_report", SqlDbType.VarChar, 50, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sUser_report))
                cmdToExecute.Parameters.Add(New SqlParameter("@spasswort_report", SqlDbType.VarChar, 50, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sPasswort_report))
                cmdToExecute.Parameters.Add(New SqlParameter("@sbarcode_font", SqlDbType.VarChar, 50, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sBarcode_font))
                cmdToExecute.Parameters.Add(New SqlParameter("@ibcfont_groesse", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, m_iBcfont_groesse))
                cmdToExecute.Parameters.Add(New SqlParameter("@smailadresse", SqlDbType.VarChar, 50, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sMailadresse))
                cmdToExecute.Parameters.Add(New SqlParameter("@bshowlogin", SqlDbType.Bit, 1, ParameterDirection.Input, True, 1, 0, "", DataRowVersion.Proposed, m_bShowlogin))
                cmdToExecute.Parameters.Add(New SqlParameter("@imandantnr", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, m_iMandantnr))
                cmdToExecute.Parameters.Add(New SqlParameter("@baktiv", SqlDbType.Bit, 1, ParameterDirection.Input, True, 1, 0, "", DataRowVersion.Proposed, m_bAktiv))
                ' Sent on every Update. Loading the row with SelectOne first keeps the stored
                ' creation time instead of passing NULL.
                cmdToExecute.Parameters.Add(New SqlParameter("@daerstellt_am", SqlDbType.DateTime, 8, ParameterDirection.Input, True, 23, 3, "", DataRowVersion.Proposed, m_daErstellt_am))
                cmdToExecute.Parameters.Add(New SqlParameter("@damutiert_am", SqlDbType.DateTime, 8, ParameterDirection.Input, True, 23, 3, "", DataRowVersion.Proposed, m_daMutiert_am))
                cmdToExecute.Parameters.Add(New SqlParameter("@imutierer", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, m_iMutierer))
                ' Like the other run timestamps, sent as the field holds it; Update does not
                ' refresh it.
                cmdToExecute.Parameters.Add(New SqlParameter("@daletzter_cold_run", SqlDbType.DateTime, 8, ParameterDirection.Input, True, 23, 3, "", DataRowVersion.Proposed, m_daLetzter_cold_run))
                cmdToExecute.Parameters.Add(New SqlParameter("@daletzer_ams_run", SqlDbType.DateTime, 8, ParameterDirection.Input, True, 23, 3, "", DataRowVersion.Proposed, m_daLetzer_ams_run))
                cmdToExecute.Parameters.Add(New SqlParameter("@daletzter_rdm_run", SqlDbType.DateTime, 8, ParameterDirection.Input, True, 23, 3, "", DataRowVersion.Proposed, m_daLetzter_rdm_run))
                cmdToExecute.Parameters.Add(New SqlParameter("@daletzter_host_run", SqlDbType.DateTime, 8, ParameterDirection.Input, True, 23, 3, "", DataRowVersion.Proposed, m_daLetzter_host_run))
                cmdToExecute.Parameters.Add(New SqlParameter("@irdmstunden", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, m_iRdmstunden))
                cmdToExecute.Parameters.Add(New SqlParameter("@icoldstunden", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, m_iColdstunden))
                cmdToExecute.Parameters.Add(New SqlParameter("@iamsstunden", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, m_iAmsstunden))
                cmdToExecute.Parameters.Add(New SqlParameter("@ihoststunden", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, m_iHoststunden))
                cmdToExecute.Parameters.Add(New SqlParameter("@scoldsystem", SqlDbType.VarChar, 50, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sColdsystem))
                cmdToExecute.Parameters.Add(New SqlParameter("@scolduser", SqlDbType.VarChar, 50, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sColduser))
                cmdToExecute.Parameters.Add(New SqlParameter("@scoldpassword", SqlDbType.VarChar, 50, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sColdpassword))
                cmdToExecute.Parameters.Add(New SqlParameter("@scoldgui", SqlDbType.VarChar, 255, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sColdgui))
                ' VarChar(25) here as well, matching Insert.
                cmdToExecute.Parameters.Add(New SqlParameter("@sPasswort_vorlagenverwaltung", SqlDbType.VarChar, 25, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sPasswort_vorlagenverwaltung))
                cmdToExecute.Parameters.Add(New SqlParameter("@iAnzahl_Cold_Viewer", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, m_iAnzahl_Cold_Viewer))
                cmdToExecute.Parameters.Add(New SqlParameter("@iZeitintervall_in_Minuten", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, m_iZeitintervall_in_Minuten))
                cmdToExecute.Parameters.Add(New SqlParameter("@scoldstart", SqlDbType.VarChar, 255, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sColdstart))
                cmdToExecute.Parameters.Add(New SqlParameter("@svideomenu", SqlDbType.VarChar, 255, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sVideomenu))

                ' Read back after ExecuteNonQuery, as in Insert.
                cmdToExecute.Parameters.Add(New SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, m_iErrorCode))

                ' A locally owned connection is opened for this one call; a shared one is used as
                ' it is and may carry the caller's transaction.
                If (MyBase.m_bMainConnectionIsCreatedLocal = True) Then
                    MyBase.m_scoMainConnection.Open()
                Else
                    If MyBase.m_cpMainConnectionProvider.bIsTransactionPending = True Then
                        cmdToExecute.Transaction = MyBase.m_cpMainConnectionProvider.stCurrentTransaction
                    End If
                End If

                ' The row count is ignored, so an Update whose key matches no row still returns
                ' True unless the procedure sets a nonzero code.
                cmdToExecute.ExecuteNonQuery()

                Me.m_iErrorCode = cmdToExecute.Parameters("@iErrorCode").Value

                If (Not Me.m_iErrorCode.Equals(New SqlInt32(0))) Then
                    ' Example: code 3 gives "Stored Procedure 'pr_applikation_Update' reported the
                    ' ErrorCode: 3" as the inner message.
                    Throw New Exception("Stored Procedure 'pr_applikation_Update' reported the ErrorCode: " & Me.m_iErrorCode.ToString())
                End If

                ' Same contract as Insert: True or an exception, never False.
                Return True
            Catch ex As Exception
                ' A caller that logs only ex.Message sees just this fixed text; the procedure's
                ' code is one level down, in InnerException.
                Throw New Exception("clsApplikation::Update::Error occured.", ex)

            Finally
                ' Matches the Open in this method; a shared connection stays open for its owner.
                If (MyBase.m_bMainConnectionIsCreatedLocal = True) Then
                    MyBase.m_scoMainConnection.Close()
                End If
                cmdToExecute.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Removes the row with key iApplikationsnr. Only the key and the error code are exchanged;
        ''' the other fields of this object keep their values.
        ''' </summary>
        Public Overrides Function Delete() As Boolean
            ' Same command lifecycle as Insert and Update, with only two parameters.
            Dim cmdToExecute As SqlCommand = New SqlCommand

            cmdToExecute.CommandText = "dbo.[pr_applikation_Delete]"
            cmdToExecute.CommandType = CommandType.StoredProcedure

            ' use base class' connection object
            cmdToExecute.Connection = MyBase.m_scoMainConnection

            Try
                ' Only the key is sent. A key that was never assigned is still Null and goes out
                ' as NULL, because the False nullable flag on a SqlParameter does not stop a null
                ' value from being sent.
                cmdToExecute.Parameters.Add(New SqlParameter("@iapplikationsnr", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_iApplikationsnr))
                ' The procedure must declare @iErrorCode as an output parameter, as with the other
                ' four procedures.
                cmdToExecute.Parameters.Add(New SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, m_iErrorCode))

                ' Same connection rule as the other methods: open and close only a locally created
                ' connection, and join a pending transaction otherwise.
                If (MyBase.m_bMainConnectionIsCreatedLocal = True) Then
                    MyBase.m_scoMainConnection.Open()
                Else
                    If MyBase.m_cpMainConnectionProvider.bIsTransactionPending = True Then
                        cmdToExecute.Transaction = MyBase.m_cpMainConnectionProvider.stCurrentTransaction
                    End If
                End If

                ' The affected-row count is ignored here too. A key with no row counts as success
                ' unless the procedure reports a code.
                cmdToExecute.ExecuteNonQuery()

                ' Read only after the command has finished.
                Me.m_iErrorCode = cmdToExecute.Parameters("@iErrorCode").Value

                If (Not Me.m_iErrorCode.Equals(New SqlInt32(0))) Then
                    ' Example: code 2 produces "Stored Procedure 'pr_applikation_Delete' reported
                    ' the ErrorCode: 2" inside the wrapping exception.
                    Throw New Exception("Stored Procedure 'pr_applikation_Delete' reported the ErrorCode: " & Me.m_iErrorCode.ToString())
                End If

                ' The fields still hold the deleted row's values afterwards, so a following Insert
                ' would send the same row again under the same key.
                Return True
            Catch ex As Exception
                ' Wraps every failure with the method name, as the other methods do.
                Throw New Exception("clsApplikation::Delete::Error occured.", ex)

            Finally
                ' A connection supplied by a provider stays open, so further calls in the same
                ' transaction can follow.
                If (MyBase.m_bMainConnectionIsCreatedLocal = True) Then
                    MyBase.m_scoMainConnection.Close()
                End If
                ' The command is disposed on both the success and the failure path.
                cmdToExecute.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Loads the row for iApplikationsnr into the fields and also returns it as a DataTable
        ''' named "applikation". With no matching row the table is empty and the fields keep
        ''' whatever values they held before.
        ''' </summary>
        Public Overrides Function SelectOne() As DataTable

            ' SelectOne is the only method that copies column values into the fields; it needs
            ' iApplikationsnr set beforehand.
            Dim cmdToExecute As SqlCommand = New SqlCommand
            cmdToExecute.CommandText = "dbo.[pr_applikation_SelectOne]"
            cmdToExecute.CommandType = CommandType.StoredProcedure

            ' Fill creates the table's columns from the result set, so its schema comes entirely
            ' from the procedure. The table name "applikation" is fixed here and in SelectAll.
            Dim tblToReturn As DataTable = New DataTable("applikation")
            ' The adapter holds cmdToExecute itself, so the connection and transaction assigned to
            ' the command below also apply to Fill.
            Dim apdToFillTable As SqlDataAdapter = New SqlDataAdapter(cmdToExecute)

            ' use base class' connection object
            cmdToExecute.Connection = MyBase.m_scoMainConnection

            Try
                ' The key is the only input; its current field value selects the row.
                cmdToExecute.Parameters.Add(New SqlParameter("@iapplikationsnr", _
                    SqlDbType.Int, 4, _
                    ParameterDirection.Input, _
                    False, 10, 0, "", _
                    DataRowVersion.Proposed, m_iApplikationsnr))
                ' Declared before Fill so that the value can be read from the collection once the
                ' reader is closed.
                cmdToExecute.Parameters.Add(New SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, m_iErrorCode))

                ' Opening a local connection before Fill means Fill finds it already open and
                ' leaves it open; the Finally block closes it.
                If (MyBase.m_bMainConnectionIsCreatedLocal = True) Then
                    MyBase.m_scoMainConnection.Open()
                Else
                    If MyBase.m_cpMainConnectionProvider.bIsTransactionPending = True Then
                        ' Needed because the adapter runs this same command; without it Fill would
                        ' fail on a shared connection with a pending transaction.
                        cmdToExecute.Transaction = MyBase.m_cpMainConnectionProvider.stCurrentTransaction
                    End If
                End If

                ' Fill reads the whole result set and closes its reader, which is what makes
                ' @iErrorCode readable below. Fill also opens a closed connection itself and
                ' closes it again afterwards.
                apdToFillTable.Fill(tblToReturn)

                ' Read only after Fill; a nonzero code here discards the filled table and throws.
                Me.m_iErrorCode = cmdToExecute.Parameters("@iErrorCode").Value

                If (Not Me.m_iErrorCode.Equals(New SqlInt32(0))) Then
                    ' Example: code 1 gives "Stored Procedure 'pr_applikation_SelectOne' reported
                    ' the ErrorCode: 1"; by then the fields may not have been touched, because
                    ' loading starts only below this check.
                    Throw New Exception("Stored Procedure 'pr_applikation_SelectOne' reported the ErrorCode: " & Me.m_iErrorCode.ToString())
                End If


                ' Only the first row is used. Columns are looked up by name, so a column the
                ' procedure no longer returns raises an error here.
                If (tblToReturn.Rows.Count > 0) Then
                    ' The key is converted without a DBNull check, so the procedure must return it
                    ' non-NULL.
                    Me.m_iApplikationsnr = New SqlInt32(CInt(tblToReturn.Rows(0)("applikationsnr")))
                    ' Each nullable column follows the same pattern: DBNull becomes the matching
                    ' SqlTypes Null value, anything else is converted and wrapped. A NULL read
                    ' here is therefore sent back as NULL by a later Update.
                    If tblToReturn.Rows(0)("version") Is DBNull.Value Then
                        ' From here on a field changes only when the row exists, so each column
                        ' replaces its field with either a value or Null.
                        Me.m_sVersion = System.Data.SqlTypes.SqlString.Null
                    Else
                        ' CStr returns the string value unchanged; length is not checked on read,
                        ' so a longer stored value is kept whole in the field.
                        Me.m_sVersion = New SqlString(CStr(tblToReturn.Rows(0)("version")))
                    End If
                    If tblToReturn.Rows(0)("dokument_server") Is DBNull.Value Then
                        Me.m_sDokument_server = System.Data.SqlTypes.SqlString.Null
                    Else
                        ' Same pattern as version, for the document server name.
                        Me.m_sDokument_server = New SqlString(CStr(tblToReturn.Rows(0)("dokument_server")))
                    End If
                    If tblToReturn.Rows(0)("net_use") Is DBNull.Value Then
                        Me.m_bNet_use = System.Data.SqlTypes.SqlBoolean.Null
                    Else
                        ' A bit column arrives as a Boolean, and CBool keeps True and False as
                        ' they are.
                        Me.m_bNet_use = New SqlBoolean(CBool(tblToReturn.Rows(0)("net_use")))
                    End If
                    If tblToReturn.Rows(0)("logisches_laufwerk") Is DBNull.Value Then
                        Me.m_sLogisches_laufwerk = System.Data.SqlTypes.SqlString.Null
                    Else
                        ' The text is loaded in full, even past the ten characters Insert and
                        ' Update would send.
                        Me.m_sLogisches_laufwerk = New SqlString(CStr(tblToReturn.Rows(0)("logisches_laufwerk")))
                    End If
                    If tblToReturn.Rows(0)("pfad_dokumente") Is DBNull.Value Then
                        Me.m_sPfad_dokumente = System.Data.SqlTypes.SqlString.Null
                    Else
                        Me.m_sPfad_dokumente = New SqlString(CStr(tblToReturn.Rows(0)("pfad_dokumente")))
                    End If
                    If tblToReturn.Rows(0)("pfad_word_vorlagen") Is DBNull.Value Then
                        Me.m_sPfad_word_vorlagen = System.Data.SqlTypes.SqlString.Null
                    Else
                        Me.m_sPfad_word_vorlagen = New SqlString(CStr(tblToReturn.Rows(0)("pfad_word_vorlagen")))
                    End If
                    If tblToReturn.Rows(0)("pfad_excel_vorlagen") Is DBNull.Value Then
                        Me.m_sPfad_excel_vorlagen = System.Data.SqlTypes.SqlString.Null
                    Else
                        Me.m_sPfad_excel_vorlagen = New SqlString(CStr(tblToReturn.Rows(0)("pfad_excel_vorlagen")))
                    End If
                    If tblToReturn.Rows(0)("pfad_temporaer_dokumente") Is DBNull.Value Then
                        Me.m_sPfad_temporaer_dokumente = System.Data.SqlTypes.SqlString.Null
                    Else
                        ' Same null-to-Null pattern as the other path columns.
                        Me.m_sPfad_temporaer_dokumente = New SqlString(CStr(tblToReturn.Rows(0)("pfad_temporaer_dokumente")))
                    End If
                    If tblToReturn.Rows(0)("user_fileserver") Is DBNull.Value Then
                        Me.m_sUser_fileserver = System.Data.SqlTypes.SqlString.Null
                    Else
                        Me.m_sUser_fileserver = New SqlString(CStr(tblToReturn.Rows(0)("user_fileserver")))
                    End If
                    If tblToReturn.Rows(0)("passwort_fileserver") Is DBNull.Value Then
                        Me.m_sPasswort_fileserver = System.Data.SqlTypes.SqlString.Null
                    Else
                        ' Loaded as plain text into the field, like the other password columns.
                        Me.m_sPasswort_fileserver = New SqlString(CStr(tblToReturn.Rows(0)("passwort_fileserver")))
                    End If
                    If tblToReturn.Rows(0)("passwort_wordvorlagen") Is DBNull.Value Then
                        Me.m_sPasswort_wordvorlagen = System.Data.SqlTypes.SqlString.Null
                    Else
                        Me.m_sPasswort_wordvorlagen = New SqlString(CStr(tblToReturn.Rows(0)("passwort_wordvorlagen")))
                    End If
                    If tblToReturn.Rows(0)("passwort_excelvorlagen") Is DBNull.Value Then
                        Me.m_sPasswort_excelvorlagen = System.Data.SqlTypes.SqlString.Null
                    Else
                        Me.m_sPasswort_excelvorlagen = New SqlString(CStr(tblToReturn.Rows(0)("passwort_excelvorlagen")))
                    End If
                    If tblToReturn.Rows(0)("report_db") Is DBNull.Value Then
                        Me.m_sReport_db = System.Data.SqlTypes.SqlString.Null
                    Else
                        Me.m_sReport_db = New SqlString(CStr(tblToReturn.Rows(0)("report_db")))
                    End If

                    ' Same pattern as report_db; the blank line above has no effect.
                    If tblToReturn.Rows(0)("report_server") Is DBNull.Value Then
                        Me.m_sReport_server = System.Data.SqlTypes.SqlString.Null
                    Else
                        Me.m_sReport_server = New SqlString(CStr(tblToReturn.Rows(0)("report_server")))
                    End If

                    If tblToReturn.Rows(0)("pfad_reportdateien") Is DBNull.Value Then
                        Me.m_sPfad_reportdateien = System.Data.SqlTypes.SqlString.Null
                    Else
                        Me.m_sPfad_reportdateien = New SqlString(CStr(tblToReturn.Rows(0)("pfad_reportdateien")))
                    End If
                    If tblToReturn.Rows(0)("user_report") Is DBNull.Value Then
                        Me.m_sUser_report = System.Data.SqlTypes.SqlString.Null
                    Else
                        Me.m_sUser_report = New SqlString(CStr(tblToReturn.Rows(0)("user_report")))
                    End If
                    If tblToReturn.Rows(0)("passwort_report") Is DBNull.Value Then
                        Me.m_sPasswort_report = System.Data.SqlTypes.SqlString.Null
                    Else
                        Me.m_sPasswort_report = New SqlString(CStr(tblToReturn.Rows(0)("passwort_report")))
                    End If
                    If tblToReturn.Rows(0)("barcode_font") Is DBNull.Value Then
                        Me.m_sBarcode_font = System.Data.SqlTypes.SqlString.Null
                    Else
                        Me.m_sBarcode_font = New SqlString(CStr(tblToReturn.Rows(0)("barcode_font")))
                    End If
                    If tblToReturn.Rows(0)("bcfont_groesse") Is DBNull.Value Then
                        Me.m_iBcfont_groesse = System.Data.SqlTypes.SqlInt32.Null
                    Else
                        ' CInt unboxes an int column unchanged; a column of another numeric type
                        ' would be converted and could be rounded.
                        Me.m_iBcfont_groesse = New SqlInt32(CInt(tblToReturn.Rows(0)("bcfont_groesse")))
                    End If
                    If tblToReturn.Rows(0)("mailadresse") Is DBNull.Value Then
                        Me.m_sMailadresse = System.Data.SqlTypes.SqlString.Null
                    Else
                        Me.m_sMailadresse = New SqlString(CStr(tblToReturn.Rows(0)("mailadresse")))
                    End If
                    If tblToReturn.Rows(0)("showlogin") Is DBNull.Value Then
                        Me.m_bShowlogin = System.Data.SqlTypes.SqlBoolean.Null
                    Else
                        ' Same three-state mapping as net_use: DBNull becomes Null and a bit
                        ' becomes True or False.
                        Me.m_bShowlogin = New SqlBoolean(CBool(tblToReturn.Rows(0)("showlogin")))
                    End If
                    If tblToReturn.Rows(0)("mandantnr") Is DBNull.Value Then
                        Me.m_iMandantnr = System.Data.SqlTypes.SqlInt32.Null
                    Else
                        Me.m_iMandantnr = New SqlInt32(CInt(tblToReturn.Rows(0)("mandantnr")))
                    End If
                    If tblToReturn.Rows(0)("aktiv") Is DBNull.Value Then
                        Me.m_bAktiv = System.Data.SqlTypes.SqlBoolean.Null
                    Else
                        Me.m_bAktiv = New SqlBoolean(CBool(tblToReturn.Rows(0)("aktiv")))
                    End If
                    If tblToReturn.Rows(0)("erstellt_am") Is DBNull.Value Then
                        Me.m_daErstellt_am = System.Data.SqlTypes.SqlDateTime.Null
                    Else
                        ' SqlDateTime only takes values from SqlDateTime.MinValue to
                        ' SqlDateTime.MaxValue, so a date read from a wider column type outside
                        ' that range would throw here and be wrapped by the Catch.
                        Me.m_daErstellt_am = New SqlDateTime(CDate(tblToReturn.Rows(0)("erstellt_am")))
                    End If
                    If tblToReturn.Rows(0)("mutiert_am") Is DBNull.Value Then
                        Me.m_daMutiert_am = System.Data.SqlTypes.SqlDateTime.Null
                    Else
                        Me.m_daMutiert_am = New SqlDateTime(CDate(tblToReturn.Rows(0)("mutiert_am")))
                    End If
                    If tblToReturn.Rows(0)("mutierer") Is DBNull.Value Then
                        Me.m_iMutierer = System.Data.SqlTypes.SqlInt32.Null
                    Else
                        ' Loaded like the other Int columns; the class never fills this value
                        ' itself.
                        Me.m_iMutierer = New SqlInt32(CInt(tblToReturn.Rows(0)("mutierer")))
                    End If
                    If tblToReturn.Rows(0)("letzter_cold_run") Is DBNull.Value Then
                        Me.m_daLetzter_cold_run = System.Data.SqlTypes.SqlDateTime.Null
                    Else
                        Me.m_daLetzter_cold_run = New SqlDateTime(CDate(tblToReturn.Rows(0)("letzter_cold_run")))
                    End If
                    If tblToReturn.Rows(0)("letzer_ams_run") Is DBNull.Value Then
                        Me.m_daLetzer_ams_run = System.Data.SqlTypes.SqlDateTime.Null
                    Else
                        ' Uses the column name letzer_ams_run exactly, matching the field and the
                        ' Insert parameter.
                        Me.m_daLetzer_ams_run = New SqlDateTime(CDate(tblToReturn.Rows(0)("letzer_ams_run")))
                    End If
                    If tblToReturn.Rows(0)("letzter_rdm_run") Is DBNull.Value Then
                        Me.m_daLetzter_rdm_run = System.Data.SqlTypes.SqlDateTime.Null
                    Else
                        Me.m_daLetzter_rdm_run = New SqlDateTime(CDate(tblToReturn.Rows(0)("letzter_rdm_run")))
                    End If
                    If tblToReturn.Rows(0)("letzter_host_run") Is DBNull.Value Then
                        Me.m_daLetzter_host_run = System.Data.SqlTypes.SqlDateTime.Null
                    Else
                        Me.m_daLetzter_host_run = New SqlDateTime(CDate(tblToReturn.Rows(0)("letzter_host_run")))
                    End If
                    If tblToReturn.Rows(0)("rdmstunden") Is DBNull.Value Then
                        Me.m_iRdmstunden = System.Data.SqlTypes.SqlInt32.Null
                    Else
                        ' The four hour counts follow the same Int pattern, each checked
                        ' separately for DBNull.
                        Me.m_iRdmstunden = New SqlInt32(CInt(tblToReturn.Rows(0)("rdmstunden")))
                    End If
                    If tblToReturn.Rows(0)("coldstunden") Is DBNull.Value Then
                        Me.m_iColdstunden = System.Data.SqlTypes.SqlInt32.Null
                    Else
                        Me.m_iColdstunden = New SqlInt32(CInt(tblToReturn.Rows(0)("coldstunden")))
                    End If
                    If tblToReturn.Rows(0)("amsstunden") Is DBNull.Value Then
                        Me.m_iAmsstunden = System.Data.SqlTypes.SqlInt32.Null
                    Else
                        Me.m_iAmsstunden = New SqlInt32(CInt(tblToReturn.Rows(0)("amsstunden")))
                    End If
                    If tblToReturn.Rows(0)("hoststunden") Is DBNull.Value Then
                        Me.m_iHoststunden = System.Data.SqlTypes.SqlInt32.Null
                    Else
                        Me.m_iHoststunden = New SqlInt32(CInt(tblToReturn.Rows(0)("hoststunden")))
                    End If
                    If tblToReturn.Rows(0)("coldsystem") Is DBNull.Value Then
                        Me.m_sColdsystem = System.Data.SqlTypes.SqlString.Null
                    Else
                        Me.m_sColdsystem = New SqlString(CStr(tblToReturn.Rows(0)("coldsystem")))
                    End If
                    If tblToReturn.Rows(0)("colduser") Is DBNull.Value Then
                        Me.m_sColduser = System.Data.SqlTypes.SqlString.Null
                    Else
                        Me.m_sColduser = New SqlString(CStr(tblToReturn.Rows(0)("colduser")))
                    End If
                    If tblToReturn.Rows(0)("coldpassword") Is DBNull.Value Then
                        Me.m_sColdpassword = System.Data.SqlTypes.SqlString.Null
                    Else
                        Me.m_sColdpassword = New SqlString(CStr(tblToReturn.Rows(0)("coldpassword")))
                    End If
                    If tblToReturn.Rows(0)("coldgui") Is DBNull.Value Then
                        Me.m_sColdgui = System.Data.SqlTypes.SqlString.Null
                    Else
                        Me.m_sColdgui = New SqlString(CStr(tblToReturn.Rows(0)("coldgui")))
                    End If
                    ' The mixed-case column names below are found by the DataRow lookup even if
                    ' the procedure returns them in another case, as long as the spelling matches.
                    If tblToReturn.Rows(0)("Passwort_vorlagenverwaltung") Is DBNull.Value Then
                        Me.m_sPasswort_vorlagenverwaltung = System.Data.SqlTypes.SqlString.Null
                    Else
                        Me.m_sPasswort_vorlagenverwaltung = New SqlString(CStr(tblToReturn.Rows(0)("Passwort_vorlagenverwaltung")))
                    End If
                    If tblToReturn.Rows(0)("Anzahl_Cold_Viewer") Is DBNull.Value Then
                        Me.m_iAnzahl_Cold_Viewer = System.Data.SqlTypes.SqlInt32.Null
                    Else
                        ' A NULL count is loaded as SqlInt32.Null, not as 0.
                        Me.m_iAnzahl_Cold_Viewer = New SqlInt32(CInt(tblToReturn.Rows(0)("Anzahl_Cold_Viewer")))
                    End If
                    If tblToReturn.Rows(0)("Zeitintervall_in_Minuten") Is DBNull.Value Then
                        Me.m_iZeitintervall_in_Minuten = System.Data.SqlTypes.SqlInt32.Null
                    Else
                        ' Same DBNull check as the other Int columns.
                        Me.m_iZeitintervall_in_Minuten = New SqlInt32(CInt(tblToReturn.Rows(0)("Zeitintervall_in_Minuten")))
                    End If
                    If tblToReturn.Rows(0)("coldstart") Is DBNull.Value Then
                        Me.m_sColdstart = System.Data.SqlTypes.SqlString.Null
                    Else
                        Me.m_sColdstart = New SqlString(CStr(tblToReturn.Rows(0)("coldstart")))
                    End If
                    If tblToReturn.Rows(0)("videomenu") Is DBNull.Value Then
                        Me.m_sVideomenu = System.Data.SqlTypes.SqlString.Null
                    Else
                        ' The last column read. A new column added to the procedure's result needs
                        ' its own field, a parameter in Insert and Update, and a block here.
                        Me.m_sVideomenu = New SqlString(CStr(tblToReturn.Rows(0)("videomenu")))
                    End If

                End If
                ' Returned even when empty; callers check Rows.Count to tell a missing row from a
                ' loaded one.
                Return tblToReturn
            Catch ex As Exception
                ' Also wraps any error from reading a column, such as a name the result set no
                ' longer contains.
                Throw New Exception("clsApplikation::SelectOne::Error occured.", ex)

            Finally
                ' Matches the Open above. For a shared connection it stays open for its owner.
                If (MyBase.m_bMainConnectionIsCreatedLocal = True) Then
                    MyBase.m_scoMainConnection.Close()
                End If
                ' The command is disposed before the adapter that held it; neither is used
                ' afterwards.
                cmdToExecute.Dispose()
                ' The returned DataTable does not depend on the adapter or the command and stays
                ' usable after both are disposed.
                apdToFillTable.Dispose()
            End Try
        End Function


        ''' <summary>
        ''' Returns every row from pr_applikation_SelectAll without touching the fields of this
        ''' object.
        ''' </summary>
        Public Overrides Function SelectAll() As DataTable

            ' Same structure as SelectOne, but with no input parameter and no copying into fields.
            Dim cmdToExecute As SqlCommand = New SqlCommand
            ' Fixed procedure name with schema and brackets, as in the other methods.
            cmdToExecute.CommandText = "dbo.[pr_applikation_SelectAll]"
            cmdToExecute.CommandType = CommandType.StoredProcedure

            ' The same table name as in SelectOne, so tables from either method look alike to
            ' callers that go by name.
            Dim tblToReturn As DataTable = New DataTable("applikation")
            ' The adapter runs this command, so the connection and transaction set on it below
            ' also apply to Fill.
            Dim apdToFillTable As SqlDataAdapter = New SqlDataAdapter(cmdToExecute)

            ' use base class' connection object
            cmdToExecute.Connection = MyBase.m_scoMainConnection

            Try
                ' Even with no input parameters, the error code is still read after Fill. A
                ' procedure reporting a code raises an exception instead of returning its table.
                cmdToExecute.Parameters.Add(New SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, m_iErrorCode))

                ' Same connection rule as SelectOne; a local connection opened here is left open
                ' by Fill and closed in Finally.
                If (MyBase.m_bMainConnectionIsCreatedLocal = True) Then
                    MyBase.m_scoMainConnection.Open()
                Else
                    If MyBase.m_cpMainConnectionProvider.bIsTransactionPending = True Then
                        ' Required for the same reason as in SelectOne: the adapter runs this
                        ' command inside the caller's transaction.
                        cmdToExecute.Transaction = MyBase.m_cpMainConnectionProvider.stCurrentTransaction
                    End If
                End If

                ' Reads every row the procedure returns; an empty result gives a table with its
                ' columns but no rows.
                apdToFillTable.Fill(tblToReturn)

                ' Readable only because Fill has finished reading the results.
                Me.m_iErrorCode = cmdToExecute.Parameters("@iErrorCode").Value

                If (Not Me.m_iErrorCode.Equals(New SqlInt32(0))) Then
                    ' Example: code 4 gives "Stored Procedure 'pr_applikation_SelectAll' reported
                    ' the ErrorCode: 4"; the filled table is then dropped.
                    Throw New Exception("Stored Procedure 'pr_applikation_SelectAll' reported the ErrorCode: " & Me.m_iErrorCode.ToString())
                End If


                ' Returned even with zero rows; only the error code decides between a result and
                ' an exception.
                Return tblToReturn
            Catch ex As Exception
                ' Same outer message pattern as the other methods, with the cause in
                ' InnerException.
                Throw New Exception("clsApplikation::SelectAll::Error occured.", ex)

            Finally
                ' Closes only a connection this object created.
                If (MyBase.m_bMainConnectionIsCreatedLocal = True) Then
                    MyBase.m_scoMainConnection.Close()
                End If
                ' The returned table does not depend on the command or the adapter disposed here.
                cmdToExecute.Dispose()
                apdToFillTable.Dispose()
            End Try
        End Function


        ''' <summary>
        ''' The key is the only property that refuses Null, since Update, Delete and SelectOne
        ''' identify the row by it. A field that was never assigned is still Null, and this setter
        ''' cannot catch that case.
        ''' </summary>
        Public Property iApplikationsnr() As SqlTypes.SqlInt32
            Get
                ' Returns whatever was last set or loaded; before either it is SqlInt32.Null.
                Return Me.m_iApplikationsnr
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                ' IsNull is the only check; 0 and negative keys are accepted and sent as they are.
                If (Value.IsNull = True) Then
                    ' ArgumentOutOfRangeException is thrown here, not ArgumentNullException;
                    ' callers catching by exception type need this one.
                    Throw New ArgumentOutOfRangeException("iApplikationsnr", "iApplikationsnr can't be NULL")
                End If

                ' Setting a new key on a loaded object points the next Update or Delete at that
                ' key while the other fields still hold the old row's values.
                m_iApplikationsnr = Value

            End Set
        End Property

        ''' <summary>
        ''' Sent as VarChar(4); at most four characters reach the procedure through Insert or
        ''' Update.
        ''' </summary>
        Public Property sVersion() As SqlTypes.SqlString
            Get
                Return Me.m_sVersion
            End Get
            Set(ByVal Value As SqlTypes.SqlString)

                ' No length check here. A five-character value stays whole in this object and is
                ' cut to four only when Insert or Update sends it, so the getter and the stored
                ' row can disagree until the next SelectOne.
                m_sVersion = Value

            End Set
        End Property

        ''' <summary>
        ''' Sent as VarChar(50), like most text settings; longer values are cut to 50 characters.
        ''' </summary>
        Public Property sDokument_server() As SqlTypes.SqlString
            Get
                Return Me.m_sDokument_server
            End Get
            Set(ByVal Value As SqlTypes.SqlString)

                ' Example: a 60-character name is kept whole here, but the procedure receives its
                ' first 50 characters; a later SelectOne replaces the field with what was stored.
                m_sDokument_server = Value

            End Set
        End Property

        ''' <summary>
        ''' Null is sent as a NULL bit, which is distinct from False.
        ''' </summary>
        Public Property bNet_use() As SqlTypes.SqlBoolean
            Get
                Return Me.m_bNet_use
            End Get
            Set(ByVal Value As SqlTypes.SqlBoolean)

                ' A plain Boolean converted to SqlBoolean is never Null, so NULL can only be sent
                ' by assigning SqlBoolean.Null.
                m_bNet_use = Value

            End Set
        End Property

        ''' <summary>
        ''' Sent as VarChar(10); a 12-character value arrives as its first 10 characters.
        ''' </summary>
        Public Property sLogisches_laufwerk() As SqlTypes.SqlString
            Get
                Return Me.m_sLogisches_laufwerk
            End Get
            Set(ByVal Value As SqlTypes.SqlString)

                ' Accepted at any length; the ten-character cap applies only when the value is
                ' sent.
                m_sLogisches_laufwerk = Value

            End Set
        End Property

        ''' <summary>
        ''' Any value, including SqlString.Null, is accepted. Null makes the next Insert or Update
        ''' send NULL for pfad_dokumente.
        ''' </summary>
        Public Property sPfad_dokumente() As SqlTypes.SqlString
            Get
                Return Me.m_sPfad_dokumente
            End Get
            Set(ByVal Value As SqlTypes.SqlString)

                m_sPfad_dokumente = Value

            End Set
        End Property

        ''' <summary>
        ''' Sent as VarChar(50). Nothing checks that the text is a path.
        ''' </summary>
        Public Property sPfad_word_vorlagen() As SqlTypes.SqlString
            Get
                Return Me.m_sPfad_word_vorlagen
            End Get
            Set(ByVal Value As SqlTypes.SqlString)

                m_sPfad_word_vorlagen = Value

            End Set
        End Property

        ''' <summary>
        ''' Same behaviour as sPfad_word_vorlagen, for its own column.
        ''' </summary>
        Public Property sPfad_excel_vorlagen() As SqlTypes.SqlString
            Get
                Return Me.m_sPfad_excel_vorlagen
            End Get
            Set(ByVal Value As SqlTypes.SqlString)

                m_sPfad_excel_vorlagen = Value

            End Set
        End Property

        ''' <summary>
        ''' Capped at 50 characters when sent.
        ''' </summary>
        Public Property sPfad_temporaer_dokumente() As SqlTypes.SqlString
            Get
                Return Me.m_sPfad_temporaer_dokumente
            End Get
            Set(ByVal Value As SqlTypes.SqlString)

                m_sPfad_temporaer_dokumente = Value

            End Set
        End Property

        ''' <summary>
        ''' Stored and sent independently of sPasswort_fileserver.
        ''' </summary>
        Public Property sUser_fileserver() As SqlTypes.SqlString
            Get
                Return Me.m_sUser_fileserver
            End Get
            Set(ByVal Value As SqlTypes.SqlString)

                m_sUser_fileserver = Value

            End Set
        End Property

        ''' <summary>
        ''' Kept as plain text in this object and sent as VarChar(50).
        ''' </summary>
        Public Property sPasswort_fileserver() As SqlTypes.SqlString
            Get
                Return Me.m_sPasswort_fileserver
            End Get
            Set(ByVal Value As SqlTypes.SqlString)

                m_sPasswort_fileserver = Value

            End Set
        End Property

        ''' <summary>
        ''' Same 50-character cap as the other passwords except sPasswort_vorlagenverwaltung.
        ''' </summary>
        Public Property sPasswort_wordvorlagen() As SqlTypes.SqlString
            Get
                Return Me.m_sPasswort_wordvorlagen
            End Get
            Set(ByVal Value As SqlTypes.SqlString)

                m_sPasswort_wordvorlagen = Value

            End Set
        End Property

        ''' <summary>
        ''' Same handling as sPasswort_wordvorlagen.
        ''' </summary>
        Public Property sPasswort_excelvorlagen() As SqlTypes.SqlString
            Get
                Return Me.m_sPasswort_excelvorlagen
            End Get
            Set(ByVal Value As SqlTypes.SqlString)

                m_sPasswort_excelvorlagen = Value

            End Set
        End Property

        ''' <summary>
        ''' Sent as VarChar(50); this class does not use it to open any connection.
        ''' </summary>
        Public Property sReport_db() As SqlTypes.SqlString
            Get
                Return Me.m_sReport_db
            End Get
            Set(ByVal Value As SqlTypes.SqlString)

                m_sReport_db = Value

            End Set
        End Property

        ''' <summary>
        ''' Stored and sent only; this class connects through the base class connection, never
        ''' through this value.
        ''' </summary>
        Public Property sReport_server() As SqlTypes.SqlString
            Get
                Return Me.m_sReport_server
            End Get
            Set(ByVal Value As SqlTypes.SqlString)

                m_sReport_server = Value

            End Set
        End Property

        ''' <summary>
        ''' Sent as VarChar(50), like the other path settings.
        ''' </summary>
        Public Property sPfad_reportdateien() As SqlTypes.SqlString
            Get
                Return Me.m_sPfad_reportdateien
            End Get
            Set(ByVal Value As SqlTypes.SqlString)

                m_sPfad_reportdateien = Value

            End Set
        End Property

        ''' <summary>
        ''' Paired in practice with sPasswort_report, but each is sent on its own.
        ''' </summary>
        Public Property sUser_report() As SqlTypes.SqlString
            Get
                Return Me.m_sUser_report
            End Get
            Set(ByVal Value As SqlTypes.SqlString)

                m_sUser_report = Value

            End Set
        End Property

        ''' <summary>
        ''' Sent as VarChar(50).
        ''' </summary>
        Public Property sPasswort_report() As SqlTypes.SqlString
            Get
                Return Me.m_sPasswort_report
            End Get
            Set(ByVal Value As SqlTypes.SqlString)

                m_sPasswort_report = Value

            End Set
        End Property

        ''' <summary>
        ''' Sent as VarChar(50); iBcfont_groesse is kept separately.
        ''' </summary>
        Public Property sBarcode_font() As SqlTypes.SqlString
            Get
                Return Me.m_sBarcode_font
            End Get
            Set(ByVal Value As SqlTypes.SqlString)

                m_sBarcode_font = Value

            End Set
        End Property

        ''' <summary>
        ''' No range check on the barcode font size; it is sent as an Int exactly as set.
        ''' </summary>
        Public Property iBcfont_groesse() As SqlTypes.SqlInt32
            Get
                Return Me.m_iBcfont_groesse
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                ' Null is accepted and sent as NULL.
                m_iBcfont_groesse = Value

            End Set
        End Property

        ''' <summary>
        ''' Any text is accepted and capped at 50 characters when sent.
        ''' </summary>
        Public Property sMailadresse() As SqlTypes.SqlString
            Get
                Return Me.m_sMailadresse
            End Get
            Set(ByVal Value As SqlTypes.SqlString)

                m_sMailadresse = Value

            End Set
        End Property

        ''' <summary>
        ''' Three states: True, False or Null, each sent as given.
        ''' </summary>
        Public Property bShowlogin() As SqlTypes.SqlBoolean
            Get
                Return Me.m_bShowlogin
            End Get
            Set(ByVal Value As SqlTypes.SqlBoolean)

                m_bShowlogin = Value

            End Set
        End Property

        ''' <summary>
        ''' No range check; sent with Insert and Update only.
        ''' </summary>
        Public Property iMandantnr() As SqlTypes.SqlInt32
            Get
                Return Me.m_iMandantnr
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                m_iMandantnr = Value

            End Set
        End Property

        ''' <summary>
        ''' Null, True and False are all accepted; Null is sent as NULL, not as False.
        ''' </summary>
        Public Property bAktiv() As SqlTypes.SqlBoolean
            Get
                Return Me.m_bAktiv
            End Get
            Set(ByVal Value As SqlTypes.SqlBoolean)

                m_bAktiv = Value

            End Set
        End Property

        ''' <summary>
        ''' This class never sets daErstellt_am or daMutiert_am itself. They are written as the
        ''' caller set them, or as NULL.
        ''' </summary>
        Public Property daErstellt_am() As SqlTypes.SqlDateTime
            Get
                Return Me.m_daErstellt_am
            End Get
            Set(ByVal Value As SqlTypes.SqlDateTime)

                ' A Date converted to SqlDateTime before this setter runs throws if it lies
                ' outside the SqlDateTime range, so the setter itself never sees such a value.
                m_daErstellt_am = Value

            End Set
        End Property

        ''' <summary>
        ''' Same handling as daErstellt_am: stored as given and sent as NULL when never set.
        ''' </summary>
        Public Property daMutiert_am() As SqlTypes.SqlDateTime
            Get
                Return Me.m_daMutiert_am
            End Get
            Set(ByVal Value As SqlTypes.SqlDateTime)

                m_daMutiert_am = Value

            End Set
        End Property

        ''' <summary>
        ''' Sent exactly as set; nothing here fills it from the current user.
        ''' </summary>
        Public Property iMutierer() As SqlTypes.SqlInt32
            Get
                Return Me.m_iMutierer
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                ' Null is accepted and sent as NULL.
                m_iMutierer = Value

            End Set
        End Property

        ''' <summary>
        ''' The four run timestamps are sent as set; this class never updates them on its own.
        ''' </summary>
        Public Property daLetzter_cold_run() As SqlTypes.SqlDateTime
            Get
                Return Me.m_daLetzter_cold_run
            End Get
            Set(ByVal Value As SqlTypes.SqlDateTime)

                ' The value is rounded to SqlDateTime precision when it is converted, before it is
                ' stored here.
                m_daLetzter_cold_run = Value

            End Set
        End Property

        ''' <summary>
        ''' Spelled daLetzer_ams_run, matching its field, parameter and column.
        ''' </summary>
        Public Property daLetzer_ams_run() As SqlTypes.SqlDateTime
            Get
                Return Me.m_daLetzer_ams_run
            End Get
            Set(ByVal Value As SqlTypes.SqlDateTime)

                m_daLetzer_ams_run = Value

            End Set
        End Property

        ''' <summary>
        ''' Same handling as the other run timestamps.
        ''' </summary>
        Public Property daLetzter_rdm_run() As SqlTypes.SqlDateTime
            Get
                Return Me.m_daLetzter_rdm_run
            End Get
            Set(ByVal Value As SqlTypes.SqlDateTime)

                m_daLetzter_rdm_run = Value

            End Set
        End Property

        ''' <summary>
        ''' Same handling as the other run timestamps.
        ''' </summary>
        Public Property daLetzter_host_run() As SqlTypes.SqlDateTime
            Get
                Return Me.m_daLetzter_host_run
            End Get
            Set(ByVal Value As SqlTypes.SqlDateTime)

                m_daLetzter_host_run = Value

            End Set
        End Property

        ''' <summary>
        ''' The four hour counts are passed on without a range check; 0 and negative values reach
        ''' the procedure unchanged.
        ''' </summary>
        Public Property iRdmstunden() As SqlTypes.SqlInt32
            Get
                Return Me.m_iRdmstunden
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                ' Stored as given, with no link to daLetzter_rdm_run.
                m_iRdmstunden = Value

            End Set
        End Property

        Public Property iColdstunden() As SqlTypes.SqlInt32
            Get
                Return Me.m_iColdstunden
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                ' Same unchecked Int handling as iRdmstunden.
                m_iColdstunden = Value

            End Set
        End Property

        Public Property iAmsstunden() As SqlTypes.SqlInt32
            Get
                Return Me.m_iAmsstunden
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                ' Same unchecked Int handling as iRdmstunden.
                m_iAmsstunden = Value

            End Set
        End Property

        Public Property iHoststunden() As SqlTypes.SqlInt32
            Get
                Return Me.m_iHoststunden
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                ' Same unchecked Int handling as iRdmstunden.
                m_iHoststunden = Value

            End Set
        End Property

        Public Property sColdsystem() As SqlTypes.SqlString
            Get
                Return Me.m_sColdsystem
            End Get
            Set(ByVal Value As SqlTypes.SqlString)

                ' Sent as VarChar(50).
                m_sColdsystem = Value

            End Set
        End Property

        Public Property sColduser() As SqlTypes.SqlString
            Get
                Return Me.m_sColduser
            End Get
            Set(ByVal Value As SqlTypes.SqlString)

                ' Sent as VarChar(50) and stored apart from sColdpassword.
                m_sColduser = Value

            End Set
        End Property

        Public Property sColdpassword() As SqlTypes.SqlString
            Get
                Return Me.m_sColdpassword
            End Get
            Set(ByVal Value As SqlTypes.SqlString)

                ' Sent as VarChar(50), like the other passwords except
                ' sPasswort_vorlagenverwaltung.
                m_sColdpassword = Value

            End Set
        End Property

        ''' <summary>
        ''' Sent as VarChar(255), as are sColdstart and sVideomenu; the other text settings are
        ''' capped at 50 or fewer.
        ''' </summary>
        Public Property sColdgui() As SqlTypes.SqlString
            Get
                Return Me.m_sColdgui
            End Get
            Set(ByVal Value As SqlTypes.SqlString)

                ' A 300-character value is kept whole here and cut to 255 only when sent.
                m_sColdgui = Value

            End Set
        End Property

        ''' <summary>
        ''' Sent as VarChar(25), unlike the other passwords at 50; a 30-character value arrives as
        ''' its first 25 characters.
        ''' </summary>
        Public Property sPasswort_vorlagenverwaltung() As SqlTypes.SqlString
            Get
                Return Me.m_sPasswort_vorlagenverwaltung
            End Get
            Set(ByVal Value As SqlTypes.SqlString)

                ' Any length is accepted here; the 25-character cap applies only to Insert and
                ' Update.
                m_sPasswort_vorlagenverwaltung = Value

            End Set
        End Property

        ''' <summary>
        ''' No range check: the viewer count is stored as given, including 0.
        ''' </summary>
        Public Property iAnzahl_Cold_Viewer() As SqlTypes.SqlInt32
            Get
                Return Me.m_iAnzahl_Cold_Viewer
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                ' Null is sent as NULL and stays distinct from 0.
                m_iAnzahl_Cold_Viewer = Value

            End Set
        End Property

        ''' <summary>
        ''' No range check: 0 or a negative interval is stored as given.
        ''' </summary>
        Public Property iZeitintervall_in_Minuten() As SqlTypes.SqlInt32
            Get
                Return Me.m_iZeitintervall_in_Minuten
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)

                ' Stored as given; nothing in this class uses it to schedule anything.
                m_iZeitintervall_in_Minuten = Value

            End Set
        End Property

        ''' <summary>
        ''' Sent as VarChar(255), like sColdgui.
        ''' </summary>
        Public Property sColdstart() As SqlTypes.SqlString
            Get
                Return Me.m_sColdstart
            End Get
            Set(ByVal Value As SqlTypes.SqlString)

                m_sColdstart = Value

            End Set
        End Property


        ''' <summary>
        ''' The last wide text setting, also VarChar(255).
        ''' </summary>
        Public Property sVideomenu() As SqlTypes.SqlString
            Get
                Return Me.m_sVideomenu
            End Get
            Set(ByVal Value As SqlTypes.SqlString)

                ' Assigned without checks, like every setter except iApplikationsnr.
                m_sVideomenu = Value

            End Set
        End Property
    End Class

End Namespace
