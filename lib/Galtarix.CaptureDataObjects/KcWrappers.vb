' Wrappers that end the scope of a database library object in a Using block: Dispose releases
' the wrapped COM reference (a plain .NET object has none to release). KcRecordset also passes
' the recordset members its callers read through to the wrapped recordset.
Imports Galtarix.IKdoLib

Namespace Galtarix.CaptureDataObjects

    Public Class DorvolinKdoComDisposer(Of T)
        Implements IDisposable

        Private m_oObject As Object

        Public Sub New(ByRef oObject As T)
            m_oObject = oObject
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If m_oObject IsNot Nothing AndAlso Marshal.IsComObject(m_oObject) Then Marshal.ReleaseComObject(m_oObject)
            m_oObject = Nothing
        End Sub

        ''' <summary>The wrapped object, until Dispose.</summary>
        Protected ReadOnly Property WrappedObject As Object
            Get
                Return m_oObject
            End Get
        End Property
    End Class

    Public Class KcCommand
        Inherits DorvolinKdoComDisposer(Of IKdoCommand)

        Public Sub New(ByRef oCommand As IKdoCommand)
            MyBase.New(oCommand)
        End Sub

        Public Sub New(ByRef oCommand As KdoCommand)
            MyBase.New(CType(oCommand, IKdoCommand))
        End Sub

        Public Function AddParameter(ByVal strName As String, ByVal vValue As Object, ByVal nSize As Integer, Optional ByVal eType As ParameterType = ParameterType.kdoParamInput) As KdoParameter
            Return DirectCast(WrappedObject, IKdoCommand).AddParameter(strName, vValue, nSize, eType)
        End Function

        Public Sub Execute(ByVal bFlag As Boolean)
            DirectCast(WrappedObject, IKdoCommand).Execute(bFlag)
        End Sub

        Public Function OpenRecordset() As KdoRecordset
            Return DirectCast(WrappedObject, IKdoCommand).OpenRecordset()
        End Function
    End Class

    Public Class KcParameter
        Inherits DorvolinKdoComDisposer(Of IKdoParameter)

        Public Sub New(ByRef oParameter As IKdoParameter)
            MyBase.New(oParameter)
        End Sub

        Public Sub New(ByRef oParameter As KdoParameter)
            MyBase.New(CType(oParameter, IKdoParameter))
        End Sub
    End Class

    Public Class KcRecordset
        Inherits DorvolinKdoComDisposer(Of IKdoRecordset)

        Private ReadOnly m_oRecordset As IKdoRecordset

        Public Sub New(ByRef oRecordset As IKdoRecordset)
            MyBase.New(oRecordset)
            m_oRecordset = oRecordset
        End Sub

        Public Sub New(ByRef oRecordset As KdoRecordset)
            Me.New(CType(oRecordset, IKdoRecordset))
        End Sub

        Public ReadOnly Property EOF As Boolean
            Get
                Return m_oRecordset.EOF
            End Get
        End Property

        Public ReadOnly Property FieldValueLong(ByVal vIndex As Object) As Integer
            Get
                Return m_oRecordset.FieldValueLong(vIndex)
            End Get
        End Property

        Public ReadOnly Property FieldValueString(ByVal vIndex As Object) As String
            Get
                Return m_oRecordset.FieldValueString(vIndex)
            End Get
        End Property

        Public Sub MoveFirst()
            m_oRecordset.MoveFirst()
        End Sub

        Public Sub MoveNext()
            m_oRecordset.MoveNext()
        End Sub

        Public Sub Close()
            m_oRecordset.Close()
        End Sub
    End Class

End Namespace
