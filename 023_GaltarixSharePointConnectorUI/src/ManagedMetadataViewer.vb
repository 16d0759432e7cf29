Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Galtarix.SharePoint.Connector.Taxonomy

''' <summary>
''' Tree of a managed metadata term set, from the term set XML of the taxonomy service: the term
''' set (or the anchor term) at the root, each term below its parent term.
''' </summary>
Public Class ManagedMetadataViewer
    Inherits TreeView

    ''' <summary>
    ''' Node of one term.
    ''' </summary>
    Public Class TermTreeNode
        Inherits TreeNode

        Public Property Term As New Term

        Public Sub New()
        End Sub

        Public Sub New(ByVal term As Term)
            MyBase.New(term.Name)
            Me.Term = term
        End Sub
    End Class

    Public Sub New()
        HideSelection = False
    End Sub

    Public Sub New(ByVal container As IContainer)
        MyClass.New()
        If container IsNot Nothing Then
            container.Add(Me)
        End If
    End Sub

    ''' <summary>
    ''' The term of the selected node; Nothing when no term (or the term set) is selected.
    ''' </summary>
    Public ReadOnly Property SelectedTerm As Term
        Get
            Dim node = TryCast(SelectedNode, TermTreeNode)
            Return If(node Is Nothing, Nothing, node.Term)
        End Get
    End Property

    ''' <summary>
    ''' Shows the term set of termsXml (TS: a9 id, a12 name; T: a9 id, TL a32 label, TM a25 parent
    ''' id, a40 path). An anchorId other than an empty Guid roots the tree at that term.
    ''' </summary>
    Public Sub LoadData(ByVal termsXml As String, ByVal anchorId As String)
        Nodes.Clear()
        Dim doc As XElement = XElement.Parse(termsXml)
        Dim termSet As XElement = doc.Descendants("TS").FirstOrDefault()
        Dim root As New TreeNode(If(termSet Is Nothing, String.Empty, CStr(termSet.Attribute("a12"))))

        Dim termNodes As New Dictionary(Of String, TermTreeNode)(StringComparer.OrdinalIgnoreCase)
        Dim parents As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each t As XElement In doc.Descendants("T")
            Dim tm As XElement = t.Descendants("TM").FirstOrDefault()
            Dim term As New Term With {.Id = CStr(t.Attribute("a9")),
                                       .Name = CStr(t.Descendants("TL").First().Attribute("a32")),
                                       .Path = If(tm Is Nothing, Nothing, CStr(tm.Attribute("a40")))}
            termNodes(term.Id) = New TermTreeNode(term)
            parents(term.Id) = If(tm Is Nothing, Nothing, CStr(tm.Attribute("a25")))
        Next
        For Each pair In termNodes
            Dim parent As TermTreeNode = Nothing
            If Not String.IsNullOrEmpty(parents(pair.Key)) AndAlso termNodes.TryGetValue(parents(pair.Key), parent) Then
                parent.Nodes.Add(pair.Value)
            Else
                root.Nodes.Add(pair.Value)
            End If
        Next

        Dim anchor As TermTreeNode = Nothing
        Dim anchorGuid As Guid
        If Guid.TryParse(anchorId, anchorGuid) AndAlso anchorGuid <> Guid.Empty AndAlso termNodes.TryGetValue(anchorGuid.ToString(), anchor) Then
            anchor.Remove()
            Nodes.Add(anchor)
            anchor.Expand()
        Else
            Nodes.Add(root)
            root.Expand()
        End If
    End Sub

End Class
