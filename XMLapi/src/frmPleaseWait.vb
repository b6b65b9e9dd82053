' Declares a class with no members defined in this code.
Option Explicit On

Public Class frmPleaseWait

End Class
