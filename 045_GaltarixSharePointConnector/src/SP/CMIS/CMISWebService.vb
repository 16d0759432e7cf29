' Models CMIS property definitions, type definitions and their allowed-value choice lists as
' XML-serializable classes in the CMIS core namespace, so that XmlSerializer can read and write
' them as elements. Each class keeps its data in private fields behind public properties. Every
' setter stores the value first and then raises PropertyChanged with the property's name, through
' a RaisePropertyChanged method. That method is declared in cmisPropertyDefinitionType or comes
' from cmisChoice or cmisTypeDefinitionType. Each per-type property definition derives from
' cmisPropertyDefinitionType and adds a default value and an array of choices of the matching
' cmisChoice subclass. Those choices can nest further choices of the same kind. Optional
' value-type elements rely on paired Specified flags that decide whether they appear in the XML at
' all.
Imports System.ServiceModel
Imports System.Xml.Serialization

Namespace SP.CMIS

''' <summary>
''' One allowed-value entry for a URI property. value holds URI strings and choice holds nested
''' entries of this same class, so entries form a tree of any depth that ends wherever choice is
''' Nothing.
''' </summary>
<System.Xml.Serialization.XmlType(Namespace:="http://docs.oasis-open.org/ns/cmis/core/200908/"), _
 System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class cmisChoiceUri
    Inherits cmisChoice

    ''' <summary>
    ''' The setter keeps the caller's array by reference, so later changes to its elements alter
    ''' this object without raising PropertyChanged.
    ''' </summary>
    Private valueField() As String

    Private choiceField() As cmisChoiceUri

    ''' <summary>
    ''' DataType anyURI makes XmlSerializer treat each string as xs:anyURI. A named XmlElement on an
    ''' array writes one flat value element per item with no wrapper, so two strings give two
    ''' sibling value elements.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("value", DataType:="anyURI", Order:=0)> _
    Public Property value() As String()
        Get
            Return Me.valueField
        End Get
        Set(ByVal value() As String)
            Me.valueField = value
            ' Fires after the store, so a handler that reads value already sees the new array. It
            ' also fires when the same array is assigned again, since nothing compares the old and
            ' new values.
            Me.RaisePropertyChanged("value")
        End Set
    End Property

    ''' <summary>
    ''' Order 1 places every choice element after all value elements. Once any member uses Order,
    ''' XmlSerializer requires it on every serialized member, so a member added here needs its own
    ''' Order.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("choice", Order:=1)> _
    Public Property choice() As cmisChoiceUri()
        Get
            Return Me.choiceField
        End Get
        Set(ByVal value() As cmisChoiceUri)
            Me.choiceField = value
            Me.RaisePropertyChanged("choice")
        End Set
    End Property
End Class

''' <summary>
''' Same shape as cmisChoiceUri, but value carries no DataType, so each string is written as plain
''' xs:string text.
''' </summary>
<System.Xml.Serialization.XmlType(Namespace:="http://docs.oasis-open.org/ns/cmis/core/200908/"), _
 System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class cmisChoiceString
    Inherits cmisChoice

    Private valueField() As String

    ''' <summary>
    ''' Nested entries are typed to this class, so a tree of string choices cannot hold entries of
    ''' another choice type.
    ''' </summary>
    Private choiceField() As cmisChoiceString

    <System.Xml.Serialization.XmlElementAttribute("value", Order:=0)> _
    Public Property value() As String()
        Get
            Return Me.valueField
        End Get
        Set(ByVal value() As String)
            Me.valueField = value
            Me.RaisePropertyChanged("value")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("choice", Order:=1)> _
    Public Property choice() As cmisChoiceString()
        Get
            Return Me.choiceField
        End Get
        Set(ByVal value() As cmisChoiceString)
            Me.choiceField = value
            Me.RaisePropertyChanged("choice")
        End Set
    End Property
End Class

''' <summary>
''' HTML choices keep their values as plain strings, and XmlSerializer escapes any markup characters
''' in them as text rather than writing child elements.
''' </summary>
<System.Xml.Serialization.XmlType(Namespace:="http://docs.oasis-open.org/ns/cmis/core/200908/"), _
 System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class cmisChoiceHtml
    Inherits cmisChoice

    Private valueField() As String

    Private choiceField() As cmisChoiceHtml

    <System.Xml.Serialization.XmlElementAttribute("value", Order:=0)> _
    Public Property value() As String()
        Get
            Return Me.valueField
        End Get
        Set(ByVal value() As String)
            Me.valueField = value
            Me.RaisePropertyChanged("value")
        End Set
    End Property

    ''' <summary>
    ''' Nested HTML choices follow every value element and repeat flat under the parent with the
    ''' name choice.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("choice", Order:=1)> _
    Public Property choice() As cmisChoiceHtml()
        Get
            Return Me.choiceField
        End Get
        Set(ByVal value() As cmisChoiceHtml)
            Me.choiceField = value
            Me.RaisePropertyChanged("choice")
        End Set
    End Property
End Class

''' <summary>
''' XmlSerializer reads and writes each value as xs:decimal, so element text that does not parse as
''' a decimal makes deserialization throw instead of being kept.
''' </summary>
<System.Xml.Serialization.XmlType(Namespace:="http://docs.oasis-open.org/ns/cmis/core/200908/"), _
 System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class cmisChoiceDecimal
    Inherits cmisChoice

    ''' <summary>
    ''' The elements are plain Decimal, not nullable, so an individual value entry cannot be empty;
    ''' only the whole array can be Nothing.
    ''' </summary>
    Private valueField() As Decimal

    Private choiceField() As cmisChoiceDecimal

    <System.Xml.Serialization.XmlElementAttribute("value", Order:=0)> _
    Public Property value() As Decimal()
        Get
            Return Me.valueField
        End Get
        Set(ByVal value() As Decimal)
            Me.valueField = value
            Me.RaisePropertyChanged("value")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("choice", Order:=1)> _
    Public Property choice() As cmisChoiceDecimal()
        Get
            Return Me.choiceField
        End Get
        Set(ByVal value() As cmisChoiceDecimal)
            Me.choiceField = value
            Me.RaisePropertyChanged("choice")
        End Set
    End Property
End Class

''' <summary>
''' Values are written in xs:dateTime form, and the Kind of each Date decides whether a time-zone
''' part appears in the text.
''' </summary>
<System.Xml.Serialization.XmlType(Namespace:="http://docs.oasis-open.org/ns/cmis/core/200908/"), _
 System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class cmisChoiceDateTime
    Inherits cmisChoice

    ''' <summary>
    ''' Plain Date elements, so one entry cannot be left empty; only the whole array can be Nothing.
    ''' </summary>
    Private valueField() As Date

    Private choiceField() As cmisChoiceDateTime

    <System.Xml.Serialization.XmlElementAttribute("value", Order:=0)> _
    Public Property value() As Date()
        Get
            Return Me.valueField
        End Get
        Set(ByVal value() As Date)
            Me.valueField = value
            Me.RaisePropertyChanged("value")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("choice", Order:=1)> _
    Public Property choice() As cmisChoiceDateTime()
        Get
            Return Me.choiceField
        End Get
        Set(ByVal value() As cmisChoiceDateTime)
            Me.choiceField = value
            Me.RaisePropertyChanged("choice")
        End Set
    End Property
End Class

''' <summary>
''' Integer choices are held as strings because XmlSerializer maps DataType integer, the unbounded
''' xs:integer, onto String. For example, 12345678901234567890 fits here although it would overflow
''' Long.
''' </summary>
<System.Xml.Serialization.XmlType(Namespace:="http://docs.oasis-open.org/ns/cmis/core/200908/"), _
 System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class cmisChoiceInteger
    Inherits cmisChoice

    ''' <summary>
    ''' Callers must parse these strings before using them as numbers, since nothing in this class
    ''' converts them.
    ''' </summary>
    Private valueField() As String

    Private choiceField() As cmisChoiceInteger

    <System.Xml.Serialization.XmlElementAttribute("value", DataType:="integer", Order:=0)> _
    Public Property value() As String()
        Get
            Return Me.valueField
        End Get
        Set(ByVal value() As String)
            Me.valueField = value
            Me.RaisePropertyChanged("value")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("choice", Order:=1)> _
    Public Property choice() As cmisChoiceInteger()
        Get
            Return Me.choiceField
        End Get
        Set(ByVal value() As cmisChoiceInteger)
            Me.choiceField = value
            Me.RaisePropertyChanged("choice")
        End Set
    End Property
End Class

''' <summary>
''' Identifier choices carry no DataType, so any text is accepted and written back unchanged.
''' </summary>
<System.Xml.Serialization.XmlType(Namespace:="http://docs.oasis-open.org/ns/cmis/core/200908/"), _
 System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class cmisChoiceId
    Inherits cmisChoice

    Private valueField() As String

    Private choiceField() As cmisChoiceId

    <System.Xml.Serialization.XmlElementAttribute("value", Order:=0)> _
    Public Property value() As String()
        Get
            Return Me.valueField
        End Get
        Set(ByVal value() As String)
            Me.valueField = value
            Me.RaisePropertyChanged("value")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("choice", Order:=1)> _
    Public Property choice() As cmisChoiceId()
        Get
            Return Me.choiceField
        End Get
        Set(ByVal value() As cmisChoiceId)
            Me.choiceField = value
            Me.RaisePropertyChanged("choice")
        End Set
    End Property
End Class

''' <summary>
''' Common part of every property definition, and owner of the PropertyChanged event that all
''' subclass setters raise. The XmlInclude list names the eight per-type subclasses, so that
''' XmlSerializer can write and read them with an xsi:type attribute wherever a member is declared
''' as this base type. A new subclass missing from this list fails to serialize through such a
''' member.
''' </summary>
<System.Xml.Serialization.XmlInclude(GetType(cmisPropertyUriDefinitionType)), _
 System.Xml.Serialization.XmlInclude(GetType(cmisPropertyBooleanDefinitionType)), _
 System.Xml.Serialization.XmlInclude(GetType(cmisPropertyIdDefinitionType)), _
 System.Xml.Serialization.XmlInclude(GetType(cmisPropertyStringDefinitionType)), _
 System.Xml.Serialization.XmlInclude(GetType(cmisPropertyIntegerDefinitionType)), _
 System.Xml.Serialization.XmlInclude(GetType(cmisPropertyDateTimeDefinitionType)), _
 System.Xml.Serialization.XmlInclude(GetType(cmisPropertyDecimalDefinitionType)), _
 System.Xml.Serialization.XmlInclude(GetType(cmisPropertyHtmlDefinitionType)), _
 Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"), _
 System.Xml.Serialization.XmlType(Namespace:="http://docs.oasis-open.org/ns/cmis/core/200908/"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class cmisPropertyDefinitionType : Implements System.ComponentModel.INotifyPropertyChanged

    Private idField As String

    Private localNameField As String

    Private localNamespaceField As String

    Private displayNameField As String

    Private queryNameField As String

    Private descriptionField As String

    ''' <summary>
    ''' The enum-typed fields have no Specified partner, so each is always written, and a new
    ''' instance emits whatever value the field holds by default.
    ''' </summary>
    Private propertyTypeField As enumPropertyType

    Private cardinalityField As enumCardinality

    Private updatabilityField As enumUpdatability

    ''' <summary>
    ''' Pairs with inheritedFieldSpecified. The element is written only when that flag is True, and
    ''' reading XML that contains the element sets the flag to True.
    ''' </summary>
    Private inheritedField As Boolean

    Private inheritedFieldSpecified As Boolean

    ''' <summary>
    ''' required, queryable and orderable have no Specified flag, so they are always serialized, and
    ''' a fresh instance writes all three as false.
    ''' </summary>
    Private requiredField As Boolean

    Private queryableField As Boolean

    Private orderableField As Boolean

    ''' <summary>
    ''' Pairs with openChoiceFieldSpecified in the same way that inheritedField pairs with its flag.
    ''' </summary>
    Private openChoiceField As Boolean

    Private openChoiceFieldSpecified As Boolean

    ''' <summary>
    ''' Any and AnyAttr collect elements and attributes that match no declared member, so extra
    ''' content from the other side survives a read-then-write cycle instead of being dropped.
    ''' </summary>
    Private anyField() As System.Xml.XmlElement

    Private anyAttrField() As System.Xml.XmlAttribute

    ''' <summary>
    ''' Orders 0 to 14 fix this class's element sequence. Subclass members restart at 0 within their
    ''' own class and are written after all of these, because XmlSerializer writes base-class
    ''' members first.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Order:=0)> _
    Public Property id() As String
        Get
            Return Me.idField
        End Get
        Set(ByVal value As String)
            Me.idField = value
            Me.RaisePropertyChanged("id")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Order:=1)> _
    Public Property localName() As String
        Get
            Return Me.localNameField
        End Get
        Set(ByVal value As String)
            Me.localNameField = value
            Me.RaisePropertyChanged("localName")
        End Set
    End Property

    ''' <summary>
    ''' DataType anyURI marks this string as xs:anyURI in the schema mapping, while it stays an
    ''' ordinary String in code.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="anyURI", Order:=2)> _
    Public Property localNamespace() As String
        Get
            Return Me.localNamespaceField
        End Get
        Set(ByVal value As String)
            Me.localNamespaceField = value
            Me.RaisePropertyChanged("localNamespace")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Order:=3)> _
    Public Property displayName() As String
        Get
            Return Me.displayNameField
        End Get
        Set(ByVal value As String)
            Me.displayNameField = value
            Me.RaisePropertyChanged("displayName")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Order:=4)> _
    Public Property queryName() As String
        Get
            Return Me.queryNameField
        End Get
        Set(ByVal value As String)
            Me.queryNameField = value
            Me.RaisePropertyChanged("queryName")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Order:=5)> _
    Public Property description() As String
        Get
            Return Me.descriptionField
        End Get
        Set(ByVal value As String)
            Me.descriptionField = value
            Me.RaisePropertyChanged("description")
        End Set
    End Property

    ''' <summary>
    ''' Nothing ties propertyType to the subclass in use, so callers keep the enum value and the
    ''' concrete definition class consistent themselves.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Order:=6)> _
    Public Property propertyType() As enumPropertyType
        Get
            Return Me.propertyTypeField
        End Get
        Set(ByVal value As enumPropertyType)
            Me.propertyTypeField = value
            Me.RaisePropertyChanged("propertyType")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Order:=7)> _
    Public Property cardinality() As enumCardinality
        Get
            Return Me.cardinalityField
        End Get
        Set(ByVal value As enumCardinality)
            Me.cardinalityField = value
            Me.RaisePropertyChanged("cardinality")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Order:=8)> _
    Public Property updatability() As enumUpdatability
        Get
            Return Me.updatabilityField
        End Get
        Set(ByVal value As enumUpdatability)
            Me.updatabilityField = value
            Me.RaisePropertyChanged("updatability")
        End Set
    End Property

    ''' <summary>
    ''' Written only when inheritedSpecified is True. For example, inherited = True with
    ''' inheritedSpecified False produces no inherited element at all.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Order:=9)> _
    Public Property inherited() As Boolean
        Get
            Return Me.inheritedField
        End Get
        Set(ByVal value As Boolean)
            Me.inheritedField = value
            Me.RaisePropertyChanged("inherited")
        End Set
    End Property

    ''' <summary>
    ''' XmlIgnore keeps the flag itself out of the XML. XmlSerializer finds it through the
    ''' member-name-plus-Specified naming pattern, so renaming either property breaks the pairing.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property inheritedSpecified() As Boolean
        Get
            Return Me.inheritedFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.inheritedFieldSpecified = value
            Me.RaisePropertyChanged("inheritedSpecified")
        End Set
    End Property

    ''' <summary>
    ''' Always serialized, because this Boolean has no Specified partner.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Order:=10)> _
    Public Property required() As Boolean
        Get
            Return Me.requiredField
        End Get
        Set(ByVal value As Boolean)
            Me.requiredField = value
            Me.RaisePropertyChanged("required")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Order:=11)> _
    Public Property queryable() As Boolean
        Get
            Return Me.queryableField
        End Get
        Set(ByVal value As Boolean)
            Me.queryableField = value
            Me.RaisePropertyChanged("queryable")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Order:=12)> _
    Public Property orderable() As Boolean
        Get
            Return Me.orderableField
        End Get
        Set(ByVal value As Boolean)
            Me.orderableField = value
            Me.RaisePropertyChanged("orderable")
        End Set
    End Property

    ''' <summary>
    ''' Like inherited, this is written only when openChoiceSpecified is True, and it is read back
    ''' with that flag set.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Order:=13)> _
    Public Property openChoice() As Boolean
        Get
            Return Me.openChoiceField
        End Get
        Set(ByVal value As Boolean)
            Me.openChoiceField = value
            Me.RaisePropertyChanged("openChoice")
        End Set
    End Property

    ''' <summary>
    ''' Must be set to True alongside openChoice, or the openChoice element is left out of the
    ''' output.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property openChoiceSpecified() As Boolean
        Get
            Return Me.openChoiceFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.openChoiceFieldSpecified = value
            Me.RaisePropertyChanged("openChoiceSpecified")
        End Set
    End Property

    ''' <summary>
    ''' Order 14 makes unknown elements the last thing written for the base part, after every named
    ''' element.
    ''' </summary>
    <System.Xml.Serialization.XmlAnyElementAttribute(Order:=14)> _
    Public Property Any() As System.Xml.XmlElement()
        Get
            Return Me.anyField
        End Get
        Set(ByVal value() As System.Xml.XmlElement)
            Me.anyField = value
            Me.RaisePropertyChanged("Any")
        End Set
    End Property

    ''' <summary>
    ''' Carries no Order because it holds attributes, which have no element sequence.
    ''' </summary>
    <System.Xml.Serialization.XmlAnyAttributeAttribute()> _
    Public Property AnyAttr() As System.Xml.XmlAttribute()
        Get
            Return Me.anyAttrField
        End Get
        Set(ByVal value() As System.Xml.XmlAttribute)
            Me.anyAttrField = value
            Me.RaisePropertyChanged("AnyAttr")
        End Set
    End Property

    ''' <summary>
    ''' Raised by every setter in this class and in its subclasses, with the changed property's
    ''' name.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Protected so that subclass setters can raise the base event, which Visual Basic otherwise
    ''' lets only the declaring class raise. RaiseEvent does nothing when no handler is attached, so
    ''' deserialization with no subscribers triggers no work here.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Definition of a URI-typed property, adding a default value and allowed URI choices after the
''' base fields.
''' </summary>
<System.Xml.Serialization.XmlType(Namespace:="http://docs.oasis-open.org/ns/cmis/core/200908/"), _
 System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class cmisPropertyUriDefinitionType
    Inherits cmisPropertyDefinitionType

    ''' <summary>
    ''' Nothing when there is no default, in which case XmlSerializer leaves the defaultValue
    ''' element out.
    ''' </summary>
    Private defaultValueField As cmisPropertyUri

    Private choiceField() As cmisChoiceUri

    <System.Xml.Serialization.XmlElementAttribute(Order:=0)> _
    Public Property defaultValue() As cmisPropertyUri
        Get
            Return Me.defaultValueField
        End Get
        Set(ByVal value As cmisPropertyUri)
            Me.defaultValueField = value
            Me.RaisePropertyChanged("defaultValue")
        End Set
    End Property

    ''' <summary>
    ''' Each entry is the root of its own nested choice tree, and all of them are written flat after
    ''' defaultValue.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("choice", Order:=1)> _
    Public Property choice() As cmisChoiceUri()
        Get
            Return Me.choiceField
        End Get
        Set(ByVal value() As cmisChoiceUri)
            Me.choiceField = value
            Me.RaisePropertyChanged("choice")
        End Set
    End Property
End Class

''' <summary>
''' Definition of a string-typed property, adding a default, a maximum length and allowed string
''' choices.
''' </summary>
<System.Xml.Serialization.XmlType(Namespace:="http://docs.oasis-open.org/ns/cmis/core/200908/"), _
 System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class cmisPropertyStringDefinitionType
    Inherits cmisPropertyDefinitionType

    Private defaultValueField As cmisPropertyString

    ''' <summary>
    ''' Kept as a string with DataType integer so that any xs:integer size fits. A Nothing value
    ''' leaves the element out, which stands in for the Specified flag that value types need.
    ''' </summary>
    Private maxLengthField As String

    Private choiceField() As cmisChoiceString

    <System.Xml.Serialization.XmlElementAttribute(Order:=0)> _
    Public Property defaultValue() As cmisPropertyString
        Get
            Return Me.defaultValueField
        End Get
        Set(ByVal value As cmisPropertyString)
            Me.defaultValueField = value
            Me.RaisePropertyChanged("defaultValue")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", Order:=1)> _
    Public Property maxLength() As String
        Get
            Return Me.maxLengthField
        End Get
        Set(ByVal value As String)
            Me.maxLengthField = value
            Me.RaisePropertyChanged("maxLength")
        End Set
    End Property

    ''' <summary>
    ''' Order 2 puts the choices after maxLength; no check compares their lengths with maxLength.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("choice", Order:=2)> _
    Public Property choice() As cmisChoiceString()
        Get
            Return Me.choiceField
        End Get
        Set(ByVal value() As cmisChoiceString)
            Me.choiceField = value
            Me.RaisePropertyChanged("choice")
        End Set
    End Property
End Class

''' <summary>
''' Definition of an HTML-typed property, with a default value and allowed HTML choices.
''' </summary>
<System.Xml.Serialization.XmlType(Namespace:="http://docs.oasis-open.org/ns/cmis/core/200908/"), _
 System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class cmisPropertyHtmlDefinitionType
    Inherits cmisPropertyDefinitionType

    Private defaultValueField As cmisPropertyHtml

    Private choiceField() As cmisChoiceHtml

    <System.Xml.Serialization.XmlElementAttribute(Order:=0)> _
    Public Property defaultValue() As cmisPropertyHtml
        Get
            Return Me.defaultValueField
        End Get
        Set(ByVal value As cmisPropertyHtml)
            Me.defaultValueField = value
            Me.RaisePropertyChanged("defaultValue")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("choice", Order:=1)> _
    Public Property choice() As cmisChoiceHtml()
        Get
            Return Me.choiceField
        End Get
        Set(ByVal value() As cmisChoiceHtml)
            Me.choiceField = value
            Me.RaisePropertyChanged("choice")
        End Set
    End Property
End Class

''' <summary>
''' Definition of a decimal-typed property, adding a default, optional bounds, a precision and
''' allowed decimal choices.
''' </summary>
<System.Xml.Serialization.XmlType(Namespace:="http://docs.oasis-open.org/ns/cmis/core/200908/"), _
 System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class cmisPropertyDecimalDefinitionType
    Inherits cmisPropertyDefinitionType

    Private defaultValueField As cmisPropertyDecimal

    ''' <summary>
    ''' maxValue, minValue and precision are value types, so each needs its Specified flag to be
    ''' optional. A bound of 0 with its flag False is not written, while with the flag True the XML
    ''' reads &lt;minValue&gt;0&lt;/minValue&gt;.
    ''' </summary>
    Private maxValueField As Decimal

    Private maxValueFieldSpecified As Boolean

    Private minValueField As Decimal

    Private minValueFieldSpecified As Boolean

    Private precisionField As enumDecimalPrecision

    Private precisionFieldSpecified As Boolean

    Private choiceField() As cmisChoiceDecimal

    <System.Xml.Serialization.XmlElementAttribute(Order:=0)> _
    Public Property defaultValue() As cmisPropertyDecimal
        Get
            Return Me.defaultValueField
        End Get
        Set(ByVal value As cmisPropertyDecimal)
            Me.defaultValueField = value
            Me.RaisePropertyChanged("defaultValue")
        End Set
    End Property

    ''' <summary>
    ''' No check keeps minValue at or below maxValue, and neither the default nor the choices are
    ''' compared with either bound here.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Order:=1)> _
    Public Property maxValue() As Decimal
        Get
            Return Me.maxValueField
        End Get
        Set(ByVal value As Decimal)
            Me.maxValueField = value
            Me.RaisePropertyChanged("maxValue")
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property maxValueSpecified() As Boolean
        Get
            Return Me.maxValueFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.maxValueFieldSpecified = value
            Me.RaisePropertyChanged("maxValueSpecified")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Order:=2)> _
    Public Property minValue() As Decimal
        Get
            Return Me.minValueField
        End Get
        Set(ByVal value As Decimal)
            Me.minValueField = value
            Me.RaisePropertyChanged("minValue")
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property minValueSpecified() As Boolean
        Get
            Return Me.minValueFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.minValueFieldSpecified = value
            Me.RaisePropertyChanged("minValueSpecified")
        End Set
    End Property

    ''' <summary>
    ''' Written only when precisionSpecified is True, and reading XML sets that flag whenever the
    ''' element is present.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Order:=3)> _
    Public Property precision() As enumDecimalPrecision
        Get
            Return Me.precisionField
        End Get
        Set(ByVal value As enumDecimalPrecision)
            Me.precisionField = value
            Me.RaisePropertyChanged("precision")
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property precisionSpecified() As Boolean
        Get
            Return Me.precisionFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.precisionFieldSpecified = value
            Me.RaisePropertyChanged("precisionSpecified")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("choice", Order:=4)> _
    Public Property choice() As cmisChoiceDecimal()
        Get
            Return Me.choiceField
        End Get
        Set(ByVal value() As cmisChoiceDecimal)
            Me.choiceField = value
            Me.RaisePropertyChanged("choice")
        End Set
    End Property
End Class

''' <summary>
''' Definition of a date-time property, adding a default, an optional resolution and allowed
''' date-time choices.
''' </summary>
<System.Xml.Serialization.XmlType(Namespace:="http://docs.oasis-open.org/ns/cmis/core/200908/"), _
 System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class cmisPropertyDateTimeDefinitionType
    Inherits cmisPropertyDefinitionType

    Private defaultValueField As cmisPropertyDateTime

    ''' <summary>
    ''' Value type paired with resolutionFieldSpecified, so the element appears only when that flag
    ''' is True.
    ''' </summary>
    Private resolutionField As enumDateTimeResolution

    Private resolutionFieldSpecified As Boolean

    Private choiceField() As cmisChoiceDateTime

    <System.Xml.Serialization.XmlElementAttribute(Order:=0)> _
    Public Property defaultValue() As cmisPropertyDateTime
        Get
            Return Me.defaultValueField
        End Get
        Set(ByVal value As cmisPropertyDateTime)
            Me.defaultValueField = value
            Me.RaisePropertyChanged("defaultValue")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Order:=1)> _
    Public Property resolution() As enumDateTimeResolution
        Get
            Return Me.resolutionField
        End Get
        Set(ByVal value As enumDateTimeResolution)
            Me.resolutionField = value
            Me.RaisePropertyChanged("resolution")
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property resolutionSpecified() As Boolean
        Get
            Return Me.resolutionFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.resolutionFieldSpecified = value
            Me.RaisePropertyChanged("resolutionSpecified")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("choice", Order:=2)> _
    Public Property choice() As cmisChoiceDateTime()
        Get
            Return Me.choiceField
        End Get
        Set(ByVal value() As cmisChoiceDateTime)
            Me.choiceField = value
            Me.RaisePropertyChanged("choice")
        End Set
    End Property
End Class

''' <summary>
''' Definition of an integer-typed property. Its maxValue and minValue are strings rather than
''' Decimal, so their absence is Nothing instead of a Specified flag.
''' </summary>
<System.Xml.Serialization.XmlType(Namespace:="http://docs.oasis-open.org/ns/cmis/core/200908/"), _
 System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class cmisPropertyIntegerDefinitionType
    Inherits cmisPropertyDefinitionType

    Private defaultValueField As cmisPropertyInteger

    ''' <summary>
    ''' Both bounds must be parsed before any numeric comparison, because string order differs from
    ''' number order: "10" sorts before "9".
    ''' </summary>
    Private maxValueField As String

    Private minValueField As String

    Private choiceField() As cmisChoiceInteger

    <System.Xml.Serialization.XmlElementAttribute(Order:=0)> _
    Public Property defaultValue() As cmisPropertyInteger
        Get
            Return Me.defaultValueField
        End Get
        Set(ByVal value As cmisPropertyInteger)
            Me.defaultValueField = value
            Me.RaisePropertyChanged("defaultValue")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", Order:=1)> _
    Public Property maxValue() As String
        Get
            Return Me.maxValueField
        End Get
        Set(ByVal value As String)
            Me.maxValueField = value
            Me.RaisePropertyChanged("maxValue")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", Order:=2)> _
    Public Property minValue() As String
        Get
            Return Me.minValueField
        End Get
        Set(ByVal value As String)
            Me.minValueField = value
            Me.RaisePropertyChanged("minValue")
        End Set
    End Property

    ''' <summary>
    ''' Order 3 puts the choices after both bounds.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("choice", Order:=3)> _
    Public Property choice() As cmisChoiceInteger()
        Get
            Return Me.choiceField
        End Get
        Set(ByVal value() As cmisChoiceInteger)
            Me.choiceField = value
            Me.RaisePropertyChanged("choice")
        End Set
    End Property
End Class

''' <summary>
''' Definition of an ID-typed property, with a default identifier and allowed ID choices.
''' </summary>
<System.Xml.Serialization.XmlType(Namespace:="http://docs.oasis-open.org/ns/cmis/core/200908/"), _
 System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class cmisPropertyIdDefinitionType
    Inherits cmisPropertyDefinitionType

    Private defaultValueField As cmisPropertyId

    Private choiceField() As cmisChoiceId

    <System.Xml.Serialization.XmlElementAttribute(Order:=0)> _
    Public Property defaultValue() As cmisPropertyId
        Get
            Return Me.defaultValueField
        End Get
        Set(ByVal value As cmisPropertyId)
            Me.defaultValueField = value
            Me.RaisePropertyChanged("defaultValue")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("choice", Order:=1)> _
    Public Property choice() As cmisChoiceId()
        Get
            Return Me.choiceField
        End Get
        Set(ByVal value() As cmisChoiceId)
            Me.choiceField = value
            Me.RaisePropertyChanged("choice")
        End Set
    End Property
End Class

''' <summary>
''' Type definition for relationships. Its setters call RaisePropertyChanged inherited from
''' cmisTypeDefinitionType.
''' </summary>
<System.Xml.Serialization.XmlType(Namespace:="http://docs.oasis-open.org/ns/cmis/core/200908/"), _
 System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class cmisTypeRelationshipDefinitionType
    Inherits cmisTypeDefinitionType

    ''' <summary>
    ''' Nothing and a zero-length array both write no allowedSourceTypes elements, so the two cannot
    ''' be told apart after a round trip.
    ''' </summary>
    Private allowedSourceTypesField() As String

    Private allowedTargetTypesField() As String

    <System.Xml.Serialization.XmlElementAttribute("allowedSourceTypes", Order:=0)> _
    Public Property allowedSourceTypes() As String()
        Get
            Return Me.allowedSourceTypesField
        End Get
        Set(ByVal value() As String)
            Me.allowedSourceTypesField = value
            Me.RaisePropertyChanged("allowedSourceTypes")
        End Set
    End Property

    ''' <summary>
    ''' Order 1 writes every target type after all source types, each as a separate flat element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("allowedTargetTypes", Order:=1)> _
    Public Property allowedTargetTypes() As String()
        Get
            Return Me.allowedTargetTypesField
        End Get
        Set(ByVal value() As String)
            Me.allowedTargetTypesField = value
            Me.RaisePropertyChanged("allowedTargetTypes")
        End Set
    End Property
End Class

''' <summary>
''' Adds no members, so it serializes exactly the base type-definition content and differs only in
''' the XML type name it declares.
''' </summary>
<System.Xml.Serialization.XmlType(Namespace:="http://docs.oasis-open.org/ns/cmis/core/200908/"), _
 System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class cmisTypeFolderDefinitionType
    Inherits cmisTypeDefinitionType

End Class

''' <summary>
''' Type definition for documents, adding versioning and content-stream settings after the base
''' fields.
''' </summary>
<System.Xml.Serialization.XmlType(Namespace:="http://docs.oasis-open.org/ns/cmis/core/200908/"), _
 System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class cmisTypeDocumentDefinitionType
    Inherits cmisTypeDefinitionType

    ''' <summary>
    ''' No Specified flag, so false is written explicitly whenever versionable has not been set.
    ''' </summary>
    Private versionableField As Boolean

    ''' <summary>
    ''' Always serialized as well, so a fresh instance writes the field's default enum value.
    ''' </summary>
    Private contentStreamAllowedField As enumContentStreamAllowed

    <System.Xml.Serialization.XmlElementAttribute(Order:=0)> _
    Public Property versionable() As Boolean
        Get
            Return Me.versionableField
        End Get
        Set(ByVal value As Boolean)
            Me.versionableField = value
            Me.RaisePropertyChanged("versionable")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Order:=1)> _
    Public Property contentStreamAllowed() As enumContentStreamAllowed
        Get
            Return Me.contentStreamAllowedField
        End Get
        Set(ByVal value As enumContentStreamAllowed)
            Me.contentStreamAllowedField = value
            Me.RaisePropertyChanged("contentStreamAllowed")
        End Set
    End Property
End Class

End Namespace
