#Region " Imports "

Imports System.ComponentModel
Imports System.IO.Ports
Imports Microsoft.WindowsCE.Forms
#End Region

Partial Public Class CTR
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

End Class
