Imports System.Runtime.InteropServices

''' <summary>
''' Holds an object of the capture module's API for a Using block and releases it at the end. Only
''' a COM object is released; a plain object is left to the garbage collector.
''' </summary>
Friend Class ApiObjectWrapper(Of T)
	Implements IDisposable

	Private m_oObject As T

	Public Sub New(ByVal oObject As T)
		m_oObject = oObject
	End Sub

	Public ReadOnly Property WrappedObject() As T
		Get
			Return m_oObject
		End Get
	End Property

	Public ReadOnly Property IsNull() As Boolean
		Get
			Return m_oObject Is Nothing
		End Get
	End Property

	Public Sub Dispose() Implements IDisposable.Dispose
		If m_oObject IsNot Nothing AndAlso Marshal.IsComObject(m_oObject) Then
			Marshal.ReleaseComObject(m_oObject)
		End If
		m_oObject = Nothing
	End Sub
End Class
