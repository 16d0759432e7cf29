Imports System.Runtime.Serialization
Imports System.IO
Imports System.Xml
Imports Galtarix.SharePoint.Connector
Imports Galtarix.SharePoint.ConnectorInterface.Validation
Imports Galtarix.SharePoint.ConnectorInterface
Imports System.Windows.Forms

<DataContract()> _
<KnownType(GetType(BackendField))> _
Public Class SpExternalField
    Implements IExternalField
    ''' <summary>
    ''' Width returns this as a Short, so it must stay at or below 32767.
    ''' </summary>
    Const absFIELD_VALUE_MAXLEN As Integer = 25000
    Const SQL_VARCHAR As Integer = 12 '' to use SQL_WVARCHAR we'd be most probably need to set Unicode capabilities ON for corresp. fields at Field Factory. For now we are not going to do it!!!

    ''' <summary>
    ''' The DataMember names make up the XML that ToXml writes and FromXml reads back. Renaming or
    ''' removing one breaks settings that were saved earlier.
    ''' </summary>
    <DataMember()> Friend Property BackendField As BackendField
    <DataMember()> Friend Property Location As SharePointLocation
    ''' <summary>
    ''' DataContractSerializer does not run these initializers when it reads. A saved setting that
    ''' lacks the member comes back as 0, not as this default.
    ''' </summary>
    <DataMember()> Friend Property DropdownLimit As Integer = 10
    <DataMember()> Friend Property MaxSuggestions As Integer = 250
    
    Public ReadOnly Property SupportsDropdown Implements IExternalField.SupportsDropdown 'Taxonomy is treated as Lookup. For simplicity Lookup fields do not support dropdown. Like on UI! For CMIS migration this can be easily relaxed
        Get 
        	' The cases are tested in order, so any multi-value field returns False before its
        	' type is checked.
        	Select Case true
        		Case Me.MultiValue
        			Return False
        		Case (BackendField.Type = IBackendField.TypeEnum.MetadataTaxonomy ) OrElse ( BackendField.Type = IBackendField.TypeEnum.KeywordsTaxonomy ) 
        			Return False
        		Case Else
        			return True
        	End Select
        End Get 
    End Property
    Public ReadOnly Property Name() As String Implements IExternalField.Name
    	Get
    		return BackendField.DisplayName
    	End Get
    End Property        
        
    Public ReadOnly Property MultiValue As Boolean Implements IExternalField.MultiValue
    	Get
    		' A type added here also loses dropdown support through SupportsDropdown.
    		select case BackendField.Type 
    			case IBackendField.TypeEnum.MultiValueChoice, _
				 IBackendField.TypeEnum.LookupMulti, _
				 IBackendField.TypeEnum.KeywordsTaxonomy
				return true
    			case else
                     return false
    		end select
    	End Get	
    End Property

    Public ReadOnly Property Width() As Short Implements IExternalField.Width
        Get
            Return absFIELD_VALUE_MAXLEN
        End Get
    End Property

    Public ReadOnly Property SqlType() As Short Implements IExternalField.SqlType
        Get
            Return SQL_VARCHAR
        End Get
    End Property

    Public Function ToXml() As String Implements IExternalField.ToXml
        Dim oSerializer As New DataContractSerializer(GetType(SpExternalField))
        Dim oStream As New StringWriter
        Dim oXmlWriter As New XmlTextWriter(oStream)
        oSerializer.WriteObject(oXmlWriter, Me)
        Return oStream.ToString()
    End Function

    Public Function ShowProperties() As Boolean Implements IExternalField.ShowProperties
        Dim fldProp As New FieldProperties(Me)
        fldProp.StartPosition = FormStartPosition.CenterParent
        ' True only when the dialog closes with OK. Cancel or close gives False.
        Return fldProp.ShowDialog = Windows.Forms.DialogResult.OK
    End Function

    Public ReadOnly Property AllowsFillIn() As Boolean Implements IExternalField.AllowsFillIn
        Get
            Select Case Me.BackendField.Type
                Case IBackendField.TypeEnum.MetadataTaxonomy,
                        IBackendField.TypeEnum.KeywordsTaxonomy
                    'Fill-in is only allowed for keyword fields whose term source accepts new entries.
                    Dim taxBF As TaxonomyBackendField = Me.BackendField
                    If Not taxBF.IsKeywords OrElse Not taxBF.TaxSource.Open Then
                        Return False
                    End If
                    Return True

                Case IBackendField.TypeEnum.MetadataSingleChoice,
						 IBackendField.TypeEnum.MultiValueChoice
                    Dim cbf As ChoiceBackendField = Me.BackendField
					Return cbf.FillIn

                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' The SharePoint 'web' the user wants to use to determine values from
    ''' </summary>
    Property TargetUrl() As String Implements IExternalField.TargetUrl
        Get
            ' Location must be set before this is read. Create always sets it.
            Return Me.Location.TargetUrl.ToString()
        End Get
        Set(ByVal Value As String)
            ' Throws for Nothing or for a string that is not an absolute URI, and the old target
            ' stays in place. DoSubstitution relies on this throw to report a failure.
            Me.Location.TargetUrl = New System.Uri(Value)
        End Set
    End Property
End Class
