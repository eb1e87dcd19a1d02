' Holds one M630 record as string properties with a fixed REG code; nothing here computes or
' checks the values.
Option Explicit On
Option Strict On

Namespace Registros

    <Microsoft.VisualBasic.ComClass()> _
    Public Class RegM630

        Public ReadOnly Property REG() As String
            Get
                REG = "M630"

            End Get
        End Property

        ''' <summary>
        ''' Stays Nothing until assigned, and no length or digit check is made here.
        ''' </summary>
        Public Property CNPJ() As String

        Public Property VL_VEND() As String

        Public Property VL_NAO_RECEB() As String


        Public Property VL_CONT_DIF() As String

        Public Property VL_CRED_DIF() As String

        Public Property COD_CRED() As String

    End Class

End Namespace
