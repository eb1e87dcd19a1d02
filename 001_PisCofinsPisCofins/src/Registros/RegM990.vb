' Holds the M990 record: a fixed REG code plus one string property, QTD_LIN_M, that callers set
' and that is never checked here.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic

Namespace Registros

    <ComClass()> Public Class RegM990

        Public ReadOnly Property REG() As String
            Get
                REG = "M990"

            End Get
        End Property

        Public Property QTD_LIN_M() As String


    End Class
End Namespace
