' Declares a text box, a button and a group box for the partial Form1 class with WithEvents, so
' that Handles clauses in the class can bind to their events.
Imports canlibCLSNET
Imports System.IO.Ports
Imports System.Drawing.Drawing2D

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer에 지원되는 코드 "

    Friend WithEvents txtSupplierAccessCode As System.Windows.Forms.TextBox
    Friend WithEvents btnSupplierAccessCodeSend As System.Windows.Forms.Button
    Friend WithEvents gboxSecurityAccess As System.Windows.Forms.GroupBox

#End Region
End Class
