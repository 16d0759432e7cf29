' Turns the display names held by a taxonomy field into the lookup values stored with the item.
' ProcessValues gets one Term per name, either from ValidationData or through GetTermsFromBackend.
' It then queries the site's TaxonomyHiddenList for the item IDs of those terms. From these it
' builds this field's ValueString and the "Name|Id" list in RelatedFields(0), so that related
' field must exist before ProcessValues is called.
Imports System.Linq
Imports System.Runtime.Serialization
Imports Microsoft.SharePoint.Client
Imports Galtarix.SharePoint.ConnectorInterface
Imports Galtarix.SharePoint.Connector.Taxonomy

<DataContract()> _
Public Class TaxonomyBackendField
	Inherits BackendField

	''' <summary>
	''' Starts with an empty TaxonomySource, so GetTermsFromBackend can read _taxSource on a newly
	''' built field.
	''' </summary>
	Public Sub New()
		MyBase.New()
		TaxSource = New TaxonomySource()
	End Sub
	''' <summary>
	''' Keyword fields take a different term lookup and a different TaxonomyHiddenList filter from
	''' other taxonomy fields.
	''' </summary>
	Public ReadOnly Property IsKeywords() As Boolean
		Get
			Return Name = "TaxKeyword"
		End Get
	End Property

	''' <summary>
	''' Only the backing field is a DataMember, and only code in this assembly can replace the
	''' source.
	''' </summary>
	<DataMember()> Private _taxSource As TaxonomySource
	Public Property TaxSource() As TaxonomySource
		Get
			Return _taxSource
		End Get
		Friend Set(value As TaxonomySource)
			_taxSource = value
		End Set
	End Property

	Friend Overrides Sub ProcessValues(ByVal connector As Connector, ByVal lcid As Integer)
		Dim terms As List(Of Term)
		' Stored IDs are paired with the display names by position, so the i-th ";"-separated ID
		' belongs to the i-th name.
		If Not String.IsNullOrEmpty(ValidationData) Then
			Dim displayNames() As String = SplitValue
			Dim ids() As String = ValidationData.Split(";"c)
			terms = New List(Of Term)()
			For i As Integer = 0 To displayNames.Length - 1
				Dim term As New Term
				term.Name = displayNames(i)
				term.Id = ids(i)
				terms.Add(term)
			Next
		Else
			' With no stored IDs, each name must be resolved live, which can throw.
			terms = GetTermsFromBackend(connector, lcid)
		End If

		Dim client As ClientContext = connector.GetNewClientContext(connector.SiteURL)
		Dim targetList As List = client.Site.RootWeb.Lists.GetByTitle("TaxonomyHiddenList")


		Dim query As CamlQuery = New CamlQuery
		' The filter on the term-set column is Eq for keyword fields and Neq otherwise, and it is
		' ANDed with an In list of every resolved term ID.
		query.ViewXml = <View>
												<Query>
													<Where>
														<And>
															<%= If(IsKeywords = False, _
																		<Neq>
																			<FieldRef Name="IdForTermSet"/>
																			<Value Type="Text">00000000-0000-0000-0000-000000000000</Value>
																		</Neq>, _
																		<Eq>
																			<FieldRef Name="IdForTermSet"/>
																			<Value Type="Text">00000000-0000-0000-0000-000000000000</Value>
																		</Eq>) %>
															<In>
																<FieldRef Name="IdForTerm"/>
																<Values>
																	<%= From term In terms _
																			Select <Value Type="Text"><%= term.Id %></Value> %>
																</Values>
															</In>
														</And>
													</Where>
												</Query>
											</View>.ToString()

		Dim listItems As ListItemCollection = targetList.GetItems(query)
		client.Load(listItems)
		client.ExecuteQuery()

		Dim listItemsDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)()
		For index As Integer = 0 To listItems.Count() - 1
			Dim termId As String = listItems(index)("IdForTerm").ToString()

			' A term ID can appear on several hidden-list rows. Only the first row's ID is kept.
			If listItemsDictionary.ContainsKey(termId) = False Then
				listItemsDictionary.Add(termId, listItems(index)("ID").ToString())
			End If
		Next

		' One term can appear several times on two or more list items (for multiple related list items)
		' All such list items are consecutive. So need only one delimiter (";#") between terms.

		ValueString = String.Empty
		' For example, term A found at row 5 and term B not found give "5;#A;#-1;#B|b" here and
		' "A|a;B|b" in RelatedFields(0).
		For Each Term As Term In terms
			If ValueString <> String.Empty Then
				ValueString = ValueString & ";#"
				RelatedFields(0).ValueString = RelatedFields(0).ValueString & ";"
			End If

			If listItemsDictionary.ContainsKey(Term.Id) Then
				ValueString = ValueString & listItemsDictionary(Term.Id) & ";#" & Term.Name
			Else
				' we didn't find metadata in list, so there is no suitable item in lookup list
				ValueString = ValueString & "-1" & ";#" & Term.Name & "|" & Term.Id
			End If

			RelatedFields(0).ValueString = RelatedFields(0).ValueString & Term.Name & "|" & Term.Id
		Next
	End Sub

	Private Function GetTermsFromBackend(ByVal connector As Connector, ByVal lcid As Integer) As List(Of Term)
		Dim displayNames() As String = SplitValue
		' A Managed field takes a single term, so more than one name fails before any lookup is
		' done.
		If (MyBase.Type = IBackendField.TypeEnum.Managed And displayNames.Length > 1) Then
			Throw New Exception(String.Format(My.Resources.MultiValueNotSupported, DisplayName))
		End If

		Dim queryResult As QueryResult
		If IsKeywords = True Then
			queryResult = connector.GetTermIdsKeywords(displayNames, displayNames.Length + 1, lcid, Connector.MatchType.ExactMatch, _taxSource.Open)
		Else
			queryResult = connector.GetTermIdsMetadata(displayNames, _taxSource, Connector.MatchType.ExactMatch, lcid, True)
		End If

		Dim terms = New List(Of Term)
		' Each name must match exactly one term. No match or several matches throw, naming the
		' term.
		For Each name As String In displayNames
			Dim possibleMatches = queryResult.GetTerms(name)
			If IsNothing(possibleMatches) OrElse possibleMatches.Count = 0 Then
				Throw New TermNotFoundException(My.Resources.CannotFindTerm & name, name)
			ElseIf possibleMatches.Count > 1 Then
				Throw New AmbiguousMatchException(My.Resources.MultipleMatchesTerm & name, name)
			Else
				terms.Add(possibleMatches.First)
			End If
		Next

		Return terms
	End Function
End Class
