Option Strict Off
Option Explicit On

Imports System.Threading
Imports Microsoft.VisualBasic
Imports System.Net.Sockets
Imports System.Text.ASCIIEncoding
Imports System.ComponentModel
Imports CTR_Rcvr.clsOzyModemF

Partial Public Class CTR
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region
End Class
