Option Strict On
Option Explicit On 

Imports SerialNET
Imports System
Imports System.Windows.Forms

Partial Public Class CTR
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

End Class
