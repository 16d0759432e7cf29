' Keeps a fixed two-way mapping between field type names and TypeEnum values, built once by the
' shared constructor and read by the two lookup functions.
Imports System.Collections.Generic
Imports Galtarix.SharePoint.ConnectorInterface.IBackendField


Public Class FieldTypeConverter
    ''' <summary>
    ''' Both maps are filled together by Add, so each name and its type appear in both or in
    ''' neither.
    ''' </summary>
    Private Shared ReadOnly StringToFieldType As New Dictionary(Of String, TypeEnum)
    Private Shared ReadOnly FieldTypeToString As New Dictionary(Of TypeEnum, String)

    Shared Sub New()
        Add("Boolean", TypeEnum.FieldTypeBoolean)
        Add("Choice", TypeEnum.FieldTypeChoice)
        Add("Computed", TypeEnum.FieldTypeComputed)
        Add("Currency", TypeEnum.FieldTypeCurrency)
        Add("DateTime", TypeEnum.FieldTypeDateTime)
        Add("File", TypeEnum.FieldTypeFile)
        Add("Lookup", TypeEnum.FieldTypeLookup)
        Add("LookupMulti", TypeEnum.FieldTypeLookupMulti)
        Add("MultiChoice", TypeEnum.FieldTypeMultiChoice)
        Add("Note", TypeEnum.FieldTypeNote)
        Add("Number", TypeEnum.FieldTypeNumber)
        Add("Text", TypeEnum.FieldTypeText)
        Add("URL", TypeEnum.FieldTypeURL)
        Add("User", TypeEnum.FieldTypeUser)
        Add("UserMulti", TypeEnum.FieldTypeUserMulti)
        Add("BusinessData", TypeEnum.FieldTypeBusinessData)
        Add("TaxonomyFieldType", TypeEnum.FieldTypeTaxonomy)
        Add("TaxonomyFieldTypeMulti", TypeEnum.FieldTypeTaxonomyMulti)
        Add("Counter", TypeEnum.FieldTypeCounter)
    End Sub

    ''' <summary>
    ''' Dictionary.Add throws on a repeated key, so a duplicate name or type here would make the
    ''' class's shared initialization fail.
    ''' </summary>
    Private Shared Sub Add(ByVal spName As String, ByVal spType As TypeEnum)
        StringToFieldType.Add(spName, spType)
        FieldTypeToString.Add(spType, spName)
    End Sub

    Public Shared Function GetFieldName(ByVal t As TypeEnum) As String
        ' The indexer throws KeyNotFoundException for a type with no entry, such as
        ' FieldTypeInvalid.
        Dim s = FieldTypeToString(t)
        ' The mapping is not round-trip here: FieldTypeBusinessData gives "Text", yet
        ' GetFieldType("BusinessData") still returns FieldTypeBusinessData.
        If s.Equals("BusinessData") Then
            '------------------------------------------------------------------------------------
            ' Return a dummy
            '------------------------------------------------------------------------------------
            Return "Text"
        End If

        Return s
    End Function

    Public Shared Function GetFieldType(ByVal spName As String) As TypeEnum
        Dim result As TypeEnum
        ' The lookup uses the default case-sensitive comparer, so "text" yields FieldTypeInvalid.
        If StringToFieldType.TryGetValue(spName, result) Then
            Return result
        End If

        Return TypeEnum.FieldTypeInvalid
    End Function
End Class
