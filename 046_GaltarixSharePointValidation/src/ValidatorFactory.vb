' Picks the validator for an external field from its backend field's type, and hands the same
' connector and field to the chosen validator. The single and multi variants of each type share
' one validator.
Imports Galtarix.SharePoint.Validation.Interfaces

Public Class ValidatorFactory
	Public Shared Function GetValidator(ByVal connector As Galtarix.SharePoint.Connector.Connector, ByVal extField As SpExternalField) As IValidate
		Select Case extField.BackendField.Type
			Case ConnectorInterface.IBackendField.TypeEnum.Taxonomy, ConnectorInterface.IBackendField.TypeEnum.MultiTaxonomy
				' DirectCast throws if a taxonomy-typed backend field is not a
				' TaxonomyBackendField; keyword fields go to TaxonomyValidator, all others to
				' MetadataValidator.
				Dim tfield As Galtarix.SharePoint.Connector.TaxonomyBackendField = DirectCast(extField.BackendField, Galtarix.SharePoint.Connector.TaxonomyBackendField)
				If (tfield.IsKeywords) Then
					Return New TaxonomyValidator(connector, extField)
				Else
					Return New MetadataValidator(connector, extField)
				End If
			Case ConnectorInterface.IBackendField.TypeEnum.Lookup, ConnectorInterface.IBackendField.TypeEnum.MultiLookup
				Return New LookupValidator(connector, extField)
			Case ConnectorInterface.IBackendField.TypeEnum.Choice, ConnectorInterface.IBackendField.TypeEnum.MultiChoice
				Return New ChoiceValidator(connector, extField)

			' Callers must expect Nothing for any other backend field type.
			Case Else
				' No validator
				Return Nothing
		End Select
	End Function
End Class
