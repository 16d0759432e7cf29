' Stand-in for the capture engine's database library (Galtarix.IKdoLib): recordsets.
' The rows are read into memory when the recordset opens; AddNew and Update insert a row into
' the recordset's Table.
Imports Mono.Data.Sqlite

Namespace Galtarix.IKdoLib

    Public Interface IKdoRecordset
        Property Table As String
        ReadOnly Property EOF As Boolean
        Property FieldValue(ByVal vIndex As Object) As Object
        ReadOnly Property FieldValueLong(ByVal vIndex As Object) As Integer
        ReadOnly Property FieldValueString(ByVal vIndex As Object) As String
        Sub MoveFirst()
        Sub MoveNext()
        Sub AddNew()
        Sub Update()
        Sub Close()
        ReadOnly Property FieldCount As Integer
        ReadOnly Property FieldName(ByVal nIndex As Integer) As String
    End Interface

    Public Interface KdoRecordset
        Inherits IKdoRecordset
    End Interface

    Public Class KdoRecordsetClass
        Implements KdoRecordset

        Private ReadOnly m_oDatabase As KdoDatabaseClass
        Private ReadOnly m_astrColumns As New List(Of String)
        Private ReadOnly m_oRows As New List(Of Object())
        Private m_nPosition As Integer
        Private m_strTable As String
        ''' <summary>The row that AddNew started, with the columns set on it, until Update.</summary>
        Private m_oNewRow As Dictionary(Of String, Object)

        Friend Sub New(ByVal oDatabase As KdoDatabaseClass, ByVal oCommand As SqliteCommand, ByVal strTable As String)
            m_oDatabase = oDatabase
            m_strTable = strTable
            Using oCommand
                Using oReader As SqliteDataReader = oCommand.ExecuteReader()
                    For i As Integer = 0 To oReader.FieldCount - 1
                        m_astrColumns.Add(oReader.GetName(i))
                    Next
                    While oReader.Read()
                        Dim aoValues(oReader.FieldCount - 1) As Object
                        oReader.GetValues(aoValues)
                        m_oRows.Add(aoValues)
                    End While
                End Using
            End Using
        End Sub

        Public Property Table As String Implements IKdoRecordset.Table
            Get
                Return m_strTable
            End Get
            Set(ByVal value As String)
                m_strTable = value
            End Set
        End Property

        Public ReadOnly Property EOF As Boolean Implements IKdoRecordset.EOF
            Get
                Return m_nPosition >= m_oRows.Count
            End Get
        End Property

        Public Property FieldValue(ByVal vIndex As Object) As Object Implements IKdoRecordset.FieldValue
            Get
                If EOF Then Throw New InvalidOperationException("No current row.")
                Return m_oRows(m_nPosition)(ColumnIndex(vIndex))
            End Get
            Set(ByVal value As Object)
                If m_oNewRow Is Nothing Then Throw New InvalidOperationException("AddNew was not called.")
                m_oNewRow(m_astrColumns(ColumnIndex(vIndex))) = value
            End Set
        End Property

        Public ReadOnly Property FieldValueLong(ByVal vIndex As Object) As Integer Implements IKdoRecordset.FieldValueLong
            Get
                Dim vValue As Object = FieldValue(vIndex)
                Return If(IsDBNull(vValue), 0, Convert.ToInt32(vValue))
            End Get
        End Property

        Public ReadOnly Property FieldValueString(ByVal vIndex As Object) As String Implements IKdoRecordset.FieldValueString
            Get
                Dim vValue As Object = FieldValue(vIndex)
                Return If(IsDBNull(vValue), "", Convert.ToString(vValue))
            End Get
        End Property

        Private Function ColumnIndex(ByVal vIndex As Object) As Integer
            If TypeOf vIndex Is String Then
                Dim nIndex As Integer = m_astrColumns.FindIndex(Function(s) String.Equals(s, CStr(vIndex), StringComparison.OrdinalIgnoreCase))
                If nIndex < 0 Then Throw New ArgumentException("No field " & CStr(vIndex), "vIndex")
                Return nIndex
            End If
            Return Convert.ToInt32(vIndex)
        End Function

        Public Sub MoveFirst() Implements IKdoRecordset.MoveFirst
            m_nPosition = 0
        End Sub

        Public Sub MoveNext() Implements IKdoRecordset.MoveNext
            If Not EOF Then m_nPosition += 1
        End Sub

        Public Sub AddNew() Implements IKdoRecordset.AddNew
            m_oNewRow = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        End Sub

        ''' <summary>Inserts the row that AddNew started into Table; it becomes the current row.</summary>
        Public Sub Update() Implements IKdoRecordset.Update
            If m_oNewRow Is Nothing Then Throw New InvalidOperationException("AddNew was not called.")
            Dim astrNames As List(Of String) = m_oNewRow.Keys.ToList()
            Dim strSQL As String = "INSERT INTO [" & m_strTable & "] (" &
                String.Join(", ", astrNames.Select(Function(s) "[" & s & "]")) & ") VALUES (" &
                String.Join(", ", astrNames.Select(Function(s, i) "@p" & i)) & ")"
            Using oCommand As SqliteCommand = m_oDatabase.NewSqlCommand(strSQL)
                For i As Integer = 0 To astrNames.Count - 1
                    oCommand.Parameters.AddWithValue("@p" & i, If(m_oNewRow(astrNames(i)), DBNull.Value))
                Next
                oCommand.ExecuteNonQuery()
            End Using
            m_oRows.Add(m_astrColumns.Select(Function(s) If(m_oNewRow.ContainsKey(s), m_oNewRow(s), DBNull.Value)).ToArray())
            m_nPosition = m_oRows.Count - 1
            m_oNewRow = Nothing
        End Sub

        ''' <summary>A second Close does nothing.</summary>
        Public Sub Close() Implements IKdoRecordset.Close
            m_oRows.Clear()
            m_oNewRow = Nothing
        End Sub

        Public ReadOnly Property FieldCount As Integer Implements IKdoRecordset.FieldCount
            Get
                Return m_astrColumns.Count
            End Get
        End Property

        Public ReadOnly Property FieldName(ByVal nIndex As Integer) As String Implements IKdoRecordset.FieldName
            Get
                Return m_astrColumns(nIndex)
            End Get
        End Property
    End Class

End Namespace
