' Holds one M611 record as string properties; REG is constant, and every other value stays Nothing
' until a caller assigns it.
Option Explicit On
Option Strict On

Namespace Registros

    <Microsoft.VisualBasic.ComClass()> _
    Public Class RegM611

        Public ReadOnly Property REG() As String
            Get
                REG = "M611"
            End Get
        End Property

        Public Property IND_TIP_COOP() As String

        Public Property VL_BC_CONT_ANT_EXC_COOP() As String

        Public Property VL_EXC_COOP_GER() As String

        Public Property VL_EXC_ESP_COOP() As String

        Public Property VL_BC_CONT() As String


    End Class

End Namespace
