Option Strict Off
Option Explicit On

Imports SerialNET
Imports System.Threading
Imports System.Net.Sockets
Imports ctrCommon.Utility

Partial Public Class CTR
    Inherits System.Windows.Forms.Form

End Class
