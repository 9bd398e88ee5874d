Option Strict Off
Option Explicit On
Imports SerialNET

Partial Public Class CTR
	Inherits System.Windows.Forms.Form
End Class
