' Describes one rendition of a document for XML serialization. It holds a stream identifier, MIME
' type, size, kind, title, pixel dimensions, an optional document identifier for the rendition,
' and any unrecognised elements. Order 0 through 8 fixes that element sequence. The numeric
' members are held as strings mapped to xs:integer, so their values pass through as text. Each
' setter assigns its field and then raises PropertyChanged with the matching name. Handlers
' therefore see the updated value whenever any member is assigned.
Imports System.ComponentModel

Namespace SP.CMIS

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://docs.oasis-open.org/ns/cmis/core/200908/")>  _
    Public Class cmisRenditionType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged

        Private streamIdField As String

        Private mimetypeField As String

        ''' <summary>
        ''' Mapped to xs:integer as text. A length such as "1048576" is stored exactly as received
        ''' and is not range-checked by this class.
        ''' </summary>
        Private lengthField As String

        Private kindField As String

        Private titleField As String

        ''' <summary>
        ''' Like width, this is integer-mapped text; Nothing omits the element rather than writing
        ''' zero.
        ''' </summary>
        Private heightField As String

        Private widthField As String

        ''' <summary>
        ''' When Nothing, this element is left out of the output entirely.
        ''' </summary>
        Private renditionDocumentIdField As String


        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)> _
        Public Property streamId() As String
            Get
                Return Me.streamIdField
            End Get
            Set(ByVal value As String)
                Me.streamIdField = value
                Me.RaisePropertyChanged("streamId")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)> _
        Public Property mimetype() As String
            Get
                Return Me.mimetypeField
            End Get
            Set(ByVal value As String)
                Me.mimetypeField = value
                Me.RaisePropertyChanged("mimetype")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", Order:=2)> _
        Public Property length() As String
            Get
                Return Me.lengthField
            End Get
            Set(ByVal value As String)
                Me.lengthField = value
                Me.RaisePropertyChanged("length")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)> _
        Public Property kind() As String
            Get
                Return Me.kindField
            End Get
            Set(ByVal value As String)
                Me.kindField = value
                Me.RaisePropertyChanged("kind")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=4)> _
        Public Property title() As String
            Get
                Return Me.titleField
            End Get
            Set(ByVal value As String)
                Me.titleField = value
                Me.RaisePropertyChanged("title")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", Order:=5)> _
        Public Property height() As String
            Get
                Return Me.heightField
            End Get
            Set(ByVal value As String)
                Me.heightField = value
                Me.RaisePropertyChanged("height")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", Order:=6)> _
        Public Property width() As String
            Get
                Return Me.widthField
            End Get
            Set(ByVal value As String)
                Me.widthField = value
                Me.RaisePropertyChanged("width")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=7)> _
        Public Property renditionDocumentId() As String
            Get
                Return Me.renditionDocumentIdField
            End Get
            Set(ByVal value As String)
                Me.renditionDocumentIdField = value
                Me.RaisePropertyChanged("renditionDocumentId")
            End Set
        End Property

        ''' <summary>
        ''' Declared after the properties, yet serialized last because its property has Order 8,
        ''' after renditionDocumentId at Order 7.
        ''' </summary>
        Private anyField() As System.Xml.XmlElement

        '''<remarks/>
        <System.Xml.Serialization.XmlAnyElementAttribute(Order:=8)> _
        Public Property Any() As System.Xml.XmlElement()
            Get
                Return Me.anyField
            End Get
            Set(ByVal value As System.Xml.XmlElement())
                Me.anyField = value
                Me.RaisePropertyChanged("Any")
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Passing a name that does not match a property would notify bindings about a member that
        ''' does not exist.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

End Namespace
