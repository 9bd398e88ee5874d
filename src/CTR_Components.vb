#Region " Imports "

Option Strict On
Imports System.ComponentModel
Imports System
Imports System.Math
Imports System.Drawing.Color
Imports System.Environment
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports ctrCommon.Utility
Imports System.Text.ASCIIEncoding
Imports CTR_Rcvr.clsOzyModemF

#End Region

Partial Public Class CTR
    Inherits System.Windows.Forms.Form

#Region "Form Designer Variables"

    ''' <summary>
    ''' Container for the form's designer components, typed as the IContainer interface; it starts
    ''' as Nothing, since this declaration gives it no value.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

#End Region

End Class
