Namespace edokadb
''' <summary>
'''  Class for table [dbo].[office_vorlage]. The batch only carries the template number of the
'''  document type in it.
''' </summary>
Public Class clsOffice_vorlage
	Inherits clsDBInteractionBase

	Private m_iOffice_vorlagenr As System.Data.SqlTypes.SqlInt32

	Public Property iOffice_vorlagenr() As SqlTypes.SqlInt32
		Get
			Return Me.m_iOffice_vorlagenr
		End Get
		Set(ByVal Value As SqlTypes.SqlInt32)
			Me.m_iOffice_vorlagenr = Value
		End Set
	End Property 'iOffice_vorlagenr

End Class
End Namespace
