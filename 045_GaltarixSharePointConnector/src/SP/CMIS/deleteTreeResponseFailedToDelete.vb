' Holds the object ids listed in the failure part of a deleteTree response, together with any
' unrecognised XML elements, and raises PropertyChanged whenever either property is assigned.
Option Explicit On
Option Strict On

Namespace SP.CMIS
	
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"), _
	 System.SerializableAttribute(), _
	 System.Diagnostics.DebuggerStepThroughAttribute(), _
	 System.ComponentModel.DesignerCategoryAttribute("code"), _
	 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://docs.oasis-open.org/ns/cmis/messaging/200908/")> _
	Public Class deleteTreeResponseFailedToDelete
		Implements System.ComponentModel.INotifyPropertyChanged
		
		Private objectIdsField() As String
		
		Private anyField() As System.Xml.XmlElement
		
		''' <summary>
		''' Order 0 places objectIds before the catch-all elements when serialized.
		''' </summary>
		<System.Xml.Serialization.XmlElementAttribute("objectIds", Order:=0)> _
		Public Property objectIds() As String()
			Get
				Return Me.objectIdsField
			End Get
			Set
				Me.objectIdsField = value
				Me.RaisePropertyChanged("objectIds")
			End Set
		End Property
		
		''' <summary>
		''' XmlAnyElement keeps unrecognised child elements here during deserialization.
		''' </summary>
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
		''' Raised on every assignment, even one that repeats the current value. With no handlers
		''' attached, RaiseEvent does nothing.
		''' </summary>
		Protected Sub RaisePropertyChanged(ByVal propertyName As String)
			RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
		End Sub
	End Class
	
End Namespace
