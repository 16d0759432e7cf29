' Maps property elements from the CMIS core XML namespace to .NET objects for XmlSerializer. The
' base class holds the four naming attributes plus any attributes it does not recognize. Each
' typed subclass adds a repeated value element and open extension elements. Every setter stores
' the new value and then calls RaisePropertyChanged with its own property name, so listeners are
' notified on each assignment, whether it comes from the serializer or from code. No setter
' compares the old and new values, so assigning an equal value still raises the event. The
' XmlInclude list on the base lets a member typed as cmisProperty hold any listed subtype, which
' the XML marks with xsi:type.
Option Strict On
Option Explicit On


Namespace SP.CMIS
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(cmisPropertyInteger)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(cmisPropertyString)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(cmisPropertyBoolean)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(cmisPropertyDateTime)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(cmisPropertyId)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(cmisPropertyDecimal)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(cmisPropertyHtml)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(cmisPropertyUri)),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://docs.oasis-open.org/ns/cmis/core/200908/")>  _
    Partial Public Class cmisProperty
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' The backing fields keep the raw values. Writing them directly skips the change event
        ''' that the matching property setter raises.
        ''' </summary>
        Private propertyDefinitionIdField As String
        
        Private localNameField As String
        
        Private displayNameField As String
        
        Private queryNameField As String
        
        ''' <summary>
        ''' Stays null until the serializer finds attributes on the element that match none of the
        ''' four named ones. It then holds those extras so they are written out again on
        ''' serialization.
        ''' </summary>
        Private anyAttrField() As System.Xml.XmlAttribute
        
        ''' <summary>
        ''' Serialized as an attribute of the property element, not as a child element. A null value
        ''' leaves the attribute out.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property propertyDefinitionId() As String
            Get
                Return Me.propertyDefinitionIdField
            End Get
            Set
                Me.propertyDefinitionIdField = value
                ' Raised after the field is assigned, so a handler that reads the property sees
                ' the new value.
                Me.RaisePropertyChanged("propertyDefinitionId")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property localName() As String
            Get
                Return Me.localNameField
            End Get
            Set
                Me.localNameField = value
                Me.RaisePropertyChanged("localName")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property displayName() As String
            Get
                Return Me.displayNameField
            End Get
            Set
                Me.displayNameField = value
                Me.RaisePropertyChanged("displayName")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property queryName() As String
            Get
                Return Me.queryNameField
            End Get
            Set
                Me.queryNameField = value
                Me.RaisePropertyChanged("queryName")
            End Set
        End Property
        
        ''' <summary>
        ''' Collects every attribute not mapped above. Replacing the whole array raises the event,
        ''' but editing its items in place does not.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()>  _
        Public Property AnyAttr() As System.Xml.XmlAttribute()
            Get
                Return Me.anyAttrField
            End Get
            Set
                Me.anyAttrField = value
                Me.RaisePropertyChanged("AnyAttr")
            End Set
        End Property
        
        ''' <summary>
        ''' VB backs this event with a hidden PropertyChangedEvent delegate field, which
        ''' RaisePropertyChanged reads directly.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Protected so the subclasses' setters can report changes to their own members through
        ''' this single event.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' The delegate is copied to a local first. A handler removed on another thread between
            ' the null test and the call then cannot turn the call into a null invoke.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            ' A null delegate means no one has subscribed, so the notification is skipped.
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://docs.oasis-open.org/ns/cmis/core/200908/")>  _
    Partial Public Class cmisPropertyString
        Inherits cmisProperty
        
        ''' <summary>
        ''' Each array item maps to one value element. For example, {"a", "b"} writes two value
        ''' elements in that order, while null or an empty array writes none.
        ''' </summary>
        Private valueField() As String
        
        ''' <summary>
        ''' Holds child elements that match no mapped member, so unknown extension content is kept
        ''' and written back out.
        ''' </summary>
        Private anyField() As System.Xml.XmlElement
        
        ''' <summary>
        ''' Order:=0 puts the value elements before the extension elements. Once one element member
        ''' of a class uses Order, XmlSerializer requires it on all of them, which is why Any
        ''' carries Order:=1.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("value", Order:=0)>  _
        Public Property value() As String()
            <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
            Get
                Return Me.valueField
            End Get
            <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
            Set
                Me.valueField = value
                ' The setter stores the caller's array reference without copying it, so later
                ' edits to that array's items raise no event.
                Me.RaisePropertyChanged("value")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAnyElementAttribute(Order:=1)>  _
        Public Property Any() As System.Xml.XmlElement()
            <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
            Get
                Return Me.anyField
            End Get
            <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
            Set
                Me.anyField = value
                ' The name passed matches the property name exactly, so binding code watching Any
                ' is told of the change.
                Me.RaisePropertyChanged("Any")
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://docs.oasis-open.org/ns/cmis/core/200908/")>  _
    Partial Public Class cmisPropertyHtml
        Inherits cmisProperty
        
        ''' <summary>
        ''' Same layout as the string type. Each HTML value is kept as a plain string, so the
        ''' serializer escapes any markup as text when writing.
        ''' </summary>
        Private valueField() As String
        
        Private anyField() As System.Xml.XmlElement
        
        <System.Xml.Serialization.XmlElementAttribute("value", Order:=0)>  _
        Public Property value() As String()
            <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
            Get
                Return Me.valueField
            End Get
            <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
            Set
                Me.valueField = value
                ' Raises the notification through the base class's protected helper, because a
                ' derived class cannot raise an event declared in its base.
                Me.RaisePropertyChanged("value")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAnyElementAttribute(Order:=1)>  _
        Public Property Any() As System.Xml.XmlElement()
            <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
            Get
                Return Me.anyField
            End Get
            <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
            Set
                Me.anyField = value
                Me.RaisePropertyChanged("Any")
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://docs.oasis-open.org/ns/cmis/core/200908/")>  _
    Partial Public Class cmisPropertyDateTime
        Inherits cmisProperty
        
        ''' <summary>
        ''' Each Date is written and read as an xs:dateTime value. A null array emits no value
        ''' element.
        ''' </summary>
        Private valueField() As Date
        
        Private anyField() As System.Xml.XmlElement
        
        <System.Xml.Serialization.XmlElementAttribute("value", Order:=0)>  _
        Public Property value() As Date()
            <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
            Get
                Return Me.valueField
            End Get
            <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
            Set
                Me.valueField = value
                ' The event fires only when the whole array is replaced. Changing one Date inside
                ' it goes unreported.
                Me.RaisePropertyChanged("value")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAnyElementAttribute(Order:=1)>  _
        Public Property Any() As System.Xml.XmlElement()
            <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
            Get
                Return Me.anyField
            End Get
            <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
            Set
                Me.anyField = value
                Me.RaisePropertyChanged("Any")
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://docs.oasis-open.org/ns/cmis/core/200908/")>  _
    Partial Public Class cmisPropertyId
        Inherits cmisProperty
        
        ''' <summary>
        ''' Identifiers are held as plain strings, so the serializer does no format check on them.
        ''' </summary>
        Private valueField() As String
        
        Private anyField() As System.Xml.XmlElement
        
        <System.Xml.Serialization.XmlElementAttribute("value", Order:=0)>  _
        Public Property value() As String()
            <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
            Get
                Return Me.valueField
            End Get
            <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
            Set
                Me.valueField = value
                Me.RaisePropertyChanged("value")
            End Set
        End Property
        
        ''' <summary>
        ''' Order:=1 keeps extension elements after all value elements, matching the order the other
        ''' subclasses use.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyElementAttribute(Order:=1)>  _
        Public Property Any() As System.Xml.XmlElement()
            <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
            Get
                Return Me.anyField
            End Get
            <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
            Set
                Me.anyField = value
                ' Notifies under the name "Any", which is also the member name used by the other
                ' subclasses, so a single listener can handle the extension content of any
                ' property type.
                Me.RaisePropertyChanged("Any")
            End Set
        End Property
    End Class
    
End Namespace
