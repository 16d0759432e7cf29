' Describes a change event for XML serialization: the kind of change, when it happened and any
' unrecognised elements. The members are written in Order 0, 1, 2. Each setter assigns its field
' and then raises PropertyChanged with the property's name, so data-bound views refresh on every
' assignment.
Imports System.ComponentModel

Namespace SP.CMIS
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://docs.oasis-open.org/ns/cmis/core/200908/")>  _
    Public Class cmisChangeEventType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' The change kind uses the enumTypeOfChanges type. Its allowed values come from that type,
        ''' not from this class.
        ''' </summary>
        Private changeTypeField As enumTypeOfChanges
        
        ''' <summary>
        ''' Date cannot be Nothing, so an unset time still serializes as Date's default value rather
        ''' than being omitted.
        ''' </summary>
        Private changeTimeField As Date
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property changeType() As enumTypeOfChanges
            Get
                Return Me.changeTypeField
            End Get
            Set
                Me.changeTypeField = value
                Me.RaisePropertyChanged("changeType")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property changeTime() As Date
            Get
                Return Me.changeTimeField
            End Get
            Set
                Me.changeTimeField = value
                Me.RaisePropertyChanged("changeTime")
            End Set
        End Property
        
        ''' <summary>
        ''' This is the extension point written last (Order 2). It keeps elements this class does
        ''' not model so they are not lost when read and written again.
        ''' </summary>
        Private anyField() As System.Xml.XmlElement
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAnyElementAttribute(Order:=2)>  _
        Public Property Any() As System.Xml.XmlElement()
            Get
                Return Me.anyField
            End Get
            Set
                Me.anyField = value
                Me.RaisePropertyChanged("Any")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Handlers run synchronously inside the setter that triggered them.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
