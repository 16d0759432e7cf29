' Holds an access control list for XML serialization: a sequence of entry objects plus any
' unrecognised elements. Each entry is written as a "permission" element at the same level as the
' others. Setters store the new array and then raise PropertyChanged by name. They do not watch
' changes made to items inside an array already assigned.
Imports System.ComponentModel

Namespace SP.CMIS

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://docs.oasis-open.org/ns/cmis/core/200908/")>  _
    Public Class cmisAccessControlListType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Replacing an element of this array in place raises no notification; only assigning a
        ''' whole new array does.
        ''' </summary>
        Private permissionField() As cmisAccessControlEntryType

        Private anyField() As System.Xml.XmlElement

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("permission", Order:=0)> _
        Public Property permission() As cmisAccessControlEntryType()
            Get
                Return Me.permissionField
            End Get
            Set
                Me.permissionField = value
                Me.RaisePropertyChanged("permission")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAnyElementAttribute(Order:=1)> _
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
        ''' Shared by both setters; the name passed must match the property so bindings can locate
        ''' it.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

End Namespace
