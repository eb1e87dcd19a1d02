Imports PisCofins.PisCofins
Namespace Global.PisCofins
''' <summary>
''' Holds one field entry: a field name, its value as text, and a TipoCampos classification. Each
''' property reads and writes its own private backing field and does no validation.
''' </summary>
Public Class Parametros
    Public Property Campo() As String
        Get
            Return m_Campo
        End Get
        Set(ByVal value As String)
            m_Campo = value
        End Set
    End Property
    Private m_Campo As String

    Public Property ValorCampo() As String
        Get
            Return m_ValorCampo
        End Get
        Set(ByVal value As String)
            m_ValorCampo = value
        End Set
    End Property
    Private m_ValorCampo As String

    ''' <summary>
    ''' The property has the same name as its type. In the As clauses, TipoCampos still names the
    ''' type.
    ''' </summary>
    Public Property TipoCampos() As TipoCampos
        Get
            Return m_TipoCampos
        End Get
        Set(ByVal value As TipoCampos)
            m_TipoCampos = value
        End Set
    End Property
    Private m_TipoCampos As TipoCampos
End Class
End Namespace
