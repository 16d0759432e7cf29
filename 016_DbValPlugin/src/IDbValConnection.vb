' Contract a data source connection meets so callers can reuse it for a matching config, fill
' table and column objects from it, and let users pick a source through an owned dialog.
Imports System.Windows.Forms

Friend Interface IDbValConnection
    Inherits IDisposable

    Function ShouldUseAsSame(config As DbValConnectionConfig) As Boolean

    ReadOnly Property IsValid As Boolean


    Sub LoadTables(ByRef oTableCollection As Dictionary(Of String, DbValTable),
                   Optional oSelectedTable As DbValTable = Nothing)

    Sub LoadColumns(ByRef oTable As DbValTable)

    Function Browse(owner As IWin32Window, ByRef strConnection As String, ByRef strUserName As String,
                    ByRef strPassword As String, ByRef strSelectedTable As String) As DialogResult

End Interface
