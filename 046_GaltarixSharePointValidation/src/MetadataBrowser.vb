' Lets the user browse one managed metadata term set, pick a term from it, or add a new term to
' it. LoadData must run first, after Connector and Field are set, because every handler reads the
' viewer it fills or the term-set source it points to. Choosing a term passes its name and id on
' through OnValueChanged. Adding a term puts a blank child node under the current node and opens
' it for editing. When the edit ends, the label is sent to the taxonomy web service and the
' returned id is stored on the node, or the node is dropped.
Imports System.Xml
Imports System.Xml.Linq
Imports Galtarix.SharePoint.Connector
Imports Galtarix.SharePoint.Connector.Taxonomy
Imports Galtarix.SharePoint.Connector.UI
Imports Galtarix.SharePoint.Validation.Interfaces

Public Class MetadataBrowser
    Inherits Interfaces.BrowseControl

    Public Property Connector As Galtarix.SharePoint.Connector.Connector
    Public Property Field As TaxonomyBackendField

    Public Sub LoadData()
        ' The term set is fetched in the current UI culture's LCID, the same locale later used
        ' when adding terms, so new labels match the names shown.
        Dim termsData As String = Connector.GetTermSet(Field.TaxSource, System.Globalization.CultureInfo.CurrentUICulture.LCID, False)
        metadataViewer.LoadData(termsData, Field.TaxSource.AnchorId)

        ' New terms can only be added to a term set whose source is flagged Open.
        addButton.Visible = Field.TaxSource.Open
    End Sub

    Private Sub selectButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles selectButton.Click
        If metadataViewer.SelectedTerm Is Nothing Then
            MessageBox.Show(My.Resources.InvalidTermSelected, My.Resources.MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.[Error])
            Return
        End If

        ' Value carries the display name and Tag carries the term id, the same shape
        ' MetadataValidator.GetValues produces.
        Dim result As ValidationMatch = New ValidationMatch
        result.Value = metadataViewer.SelectedTerm.Name
        result.Tag = metadataViewer.SelectedTerm.Id

        OnValueChanged(result)
    End Sub

    Private Sub addButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles addButton.Click
        ' The blank node needs a parent, so a node must be selected; the parent term itself may
        ' still be absent (see the parent id below).
        If metadataViewer.SelectedNode Is Nothing Then
            MessageBox.Show(My.Resources.InvalidTermSelected, My.Resources.MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.[Error])
            Return
        End If

        Dim newTerm = New ManagedMetadataViewer.TermTreeNode()

        newTerm.ImageKey = "term"
        newTerm.SelectedImageKey = "term"

        metadataViewer.SelectedNode.Nodes.Add(newTerm)
        metadataViewer.SelectedNode.Expand()
        ' Label editing stays off except between this point and the end of AfterLabelEdit, so
        ' existing nodes cannot be renamed.
        metadataViewer.LabelEdit = True
        newTerm.BeginEdit()
    End Sub

    Private Sub metadataViewer_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles metadataViewer.AfterLabelEdit
        ' A Nothing label means the edit was cancelled or the text left unchanged; the new node
        ' starts empty, so it is removed and no term is created.
        If e.Label Is Nothing Then
            e.Node.Remove()

        ElseIf e.Label.Length > 0 Then
            Try
                Dim taxonomyService As Galtarix.SharePoint.Connector.SP.Taxonomy.TaxonomywebserviceSoapClient = Connector.GetTaxonomyService(Connector.SiteUrl)

                ' With no term selected, for example at the term set root, Guid.Empty is sent as
                ' parentTermId.
                Dim parentId As Guid = If(metadataViewer.SelectedTerm Is Nothing, Guid.Empty, New Guid(metadataViewer.SelectedTerm.Id))

                ' The label goes in through an embedded expression, so the XML API escapes it; one
                ' term goes per request, tagged with the fixed clientId "1".
                Dim doc As XElement = <newTerms><newTerm label=<%= e.Label %> clientId="1" parentTermId=<%= parentId %>/></newTerms>
                Dim termsString As String = doc.ToString(SaveOptions.DisableFormatting)


                Dim res As String = taxonomyService.AddTerms(New Guid(Field.TaxSource.SspId), New Guid(Field.TaxSource.TermSetId), System.Globalization.CultureInfo.CurrentUICulture.LCID, termsString)

                Dim resXml As XmlDocument = New XmlDocument
                resXml.LoadXml(res)

                ' The new term's id is read from the "a9" attribute of the first TermStore/T
                ' element of the service's reply.
                Dim newTermId As String = resXml.SelectSingleNode("TermStore/T").Attributes("a9").Value

                ' The edit is committed before the text is set, and the term's Id and Name are
                ' updated so that a later select reports the stored term.
                e.Node.EndEdit(False)
                e.Node.Text = e.Label

                Dim termNode = DirectCast(e.Node, ManagedMetadataViewer.TermTreeNode)
                termNode.Term.Id = newTermId
                termNode.Term.Name = e.Label

            Catch ex As Exception
                MessageBox.Show("Error creating new term: " + ex.Message, My.Resources.MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                e.CancelEdit = True
                e.Node.Remove()
            End Try
        Else
            e.CancelEdit = True
        End If

        metadataViewer.LabelEdit = False
    End Sub
End Class
