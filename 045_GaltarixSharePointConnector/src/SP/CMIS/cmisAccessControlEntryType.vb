' Holds one access control entry for XML serialization in the CMIS core namespace: a principal,
' its permission names, a direct flag and any unrecognised extra elements. Each setter stores the
' value and then raises PropertyChanged with that property's name. It does so on every assignment,
' even when the value is unchanged. The Order values fix the written sequence as principal,
' permission, direct and then the extra elements.
Imports System.ComponentModel

Namespace SP.CMIS

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://docs.oasis-open.org/ns/cmis/core/200908/")>  _
    Public Class cmisAccessControlEntryType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged

        Private principalField As cmisAccessControlPrincipalType

        ''' <summary>
        ''' Each array item is written as its own sibling "permission" element, with no wrapper. A
        ''' Nothing array writes no elements.
        ''' </summary>
        Private permissionField() As String

        ''' <summary>
        ''' This is a value type, so it defaults to False and is always serialized, even if never
        ''' set.
        ''' </summary>
        Private directField As Boolean

        ''' <summary>
        ''' When reading, this collects elements that match no other member; when writing, it emits
        ''' them back. Unknown content therefore survives a round trip.
        ''' </summary>
        Private anyField() As System.Xml.XmlElement

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)> _
        Public Property principal() As cmisAccessControlPrincipalType
            Get
                Return Me.principalField
            End Get
            Set
                Me.principalField = value
                Me.RaisePropertyChanged("principal")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("permission", Order:=1)> _
        Public Property permission() As String()
            Get
                Return Me.permissionField
            End Get
            Set
                Me.permissionField = value
                Me.RaisePropertyChanged("permission")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)> _
        Public Property direct() As Boolean
            Get
                Return Me.directField
            End Get
            Set(ByVal value As Boolean)
                Me.directField = value
                Me.RaisePropertyChanged("direct")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAnyElementAttribute(Order:=3)> _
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
        ''' RaiseEvent does nothing when there are no subscribers, so setters are usable before
        ''' anything binds.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
