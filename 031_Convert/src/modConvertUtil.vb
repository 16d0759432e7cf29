' Builds batch database file paths from batch IDs as eight-digit hex names.
Option Strict Off
Option Explicit On
Friend Module modConvertUtil
    Private Const THIS_FILE As String = "modConvertUtil"

    Private Const cm_strBatchDB As String = "BatchDB\"
    Private Const cm_strCatalog As String = "Catalog\"

    Public Function HexBatchNumber(ByVal lBatchID As Integer) As String
        Dim astrResult As String
        ' Hex gives uppercase digits; zeros pad the result, and Right keeps the last eight, so
        ' batch 26 gives "0000001A".
        astrResult = Right("00000000" & Hex(lBatchID), 8)
        HexBatchNumber = astrResult
    End Function

    Public Function GetBatchDBPath(ByVal strACPath As String, ByVal lBatchID As Integer) As String
        ' No separator is inserted, so strACPath must end with a backslash.
        Return strACPath & cm_strBatchDB & HexBatchNumber(lBatchID) & ".mdb"
    End Function

End Module
