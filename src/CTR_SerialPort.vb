' Holds the form's SerialNET serial port as a field of the partial CTR form class.
Imports System
Imports System.IO.Ports
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports System.Data.Odbc
Imports SerialNET
Imports System.Drawing
Imports System.Media

Partial Public Class CTR
    Inherits System.Windows.Forms.Form

#Region "Start-Up and Globals"

#Region "Serial Port Globals"

    ''' <summary>
    ''' WithEvents lets CTR methods handle the port's events with Handles clauses; the field is
    ''' Nothing until a port is assigned.
    ''' </summary>
    Public WithEvents SerialPort As SerialNET.Port

#End Region

#End Region

End Class
