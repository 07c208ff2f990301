Imports System.Data.SqlClient
Imports System.Data.SqlTypes

Namespace edokadb

    ''' <summary>
    ''' Base of the table classes. An instance has a connection of its own until
    ''' cpMainConnectionProvider hands it the provider's connection; the table classes open and
    ''' close only a connection of their own.
    ''' </summary>
    Public MustInherit Class clsDBInteractionBase
        Implements ICommonDBAccess, IDisposable

        ''' <summary>
        ''' The connection every derived command runs on: the instance's own one from the
        ''' constructor, or the provider's once cpMainConnectionProvider is set.
        ''' </summary>
        Protected m_scoMainConnection As SqlConnection
        Protected m_iErrorCode As SqlInt32
        ''' <summary>
        ''' True while the connection is the instance's own; derived methods open and close it, and
        ''' Dispose disposes it, only in that case.
        ''' </summary>
        Protected m_bMainConnectionIsCreatedLocal As Boolean
        Protected m_cpMainConnectionProvider As clsConnectionProvider

        ''' <summary>
        ''' The global connection string is read once here, so reassigning sConnectionString_edoka
        ''' later does not reach an instance already created.
        ''' </summary>
        Public Sub New()
            m_scoMainConnection = New SqlConnection(sConnectionString_edoka)
            m_bMainConnectionIsCreatedLocal = True
            m_iErrorCode = New SqlInt32(LLBLError.AllOk)
        End Sub

        ''' <summary>
        ''' Each table class overrides only the operations it has; calling any other one throws.
        ''' </summary>
        Public Overridable Function Insert() As Boolean Implements ICommonDBAccess.Insert
            Throw New NotImplementedException()
        End Function

        Public Overridable Function Update() As Boolean Implements ICommonDBAccess.Update
            Throw New NotImplementedException()
        End Function

        Public Overridable Function Delete() As Boolean Implements ICommonDBAccess.Delete
            Throw New NotImplementedException()
        End Function

        Public Overridable Function SelectOne() As DataTable Implements ICommonDBAccess.SelectOne
            Throw New NotImplementedException()
        End Function

        Public Overridable Function SelectAll() As DataTable Implements ICommonDBAccess.SelectAll
            Throw New NotImplementedException()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If m_bMainConnectionIsCreatedLocal Then
                m_scoMainConnection.Dispose()
            End If
        End Sub

        ''' <summary>
        ''' Swaps in the provider's connection and clears the ownership flag, so from then on the
        ''' table classes leave opening, closing and disposal of that connection to its owner.
        ''' </summary>
        Public WriteOnly Property cpMainConnectionProvider() As clsConnectionProvider
            Set(ByVal Value As clsConnectionProvider)
                m_cpMainConnectionProvider = Value
                m_scoMainConnection = Value.scoDBConnection
                m_bMainConnectionIsCreatedLocal = False
            End Set
        End Property

    End Class

End Namespace
