' Holds one field mapping entry that links an XML attribute to an SQL column, with type, length,
' default value and import/export flags. A value of -1 or an empty string marks an entry that is
' not set.
Option Explicit On
Imports System.Data.Odbc

Public Class fieldMappingInfoClass

    Public TagID As Long = -1
    Public PostransName As String = ""
    Public DefaultValue As String = ""
    Public XMLAtribute As String = ""
    Public SQLName As String = ""
    Public InOut As String = ""
    Public DataTypeID As Long = -1
    Public TextLen As Long = 0
    Public Description As String = ""
    Public ConversionList As String = ""
    Public ConversionListName As String = ""
    Public ConID As Long = -1
    Public STOPcode As Boolean = False
    Public ProcessManuallyImport As Boolean = False
    Public SQLPrimaryKey As Boolean = False
    Public Export As Boolean = False
    Public ExportOutstandingInvoices As Boolean = False
    Public ExportOutstandingOrders As Boolean = False

End Class
