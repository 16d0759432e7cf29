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
        ReadOnly Property FieldValueShort(ByVal vIndex As Object) As Short
        Sub Delete()
        ReadOnly Property FieldCount As Integer
        ReadOnly Property FieldName(ByVal nIndex As Integer) As String
        Sub MoveLast()
        ReadOnly Property RowCount As Integer
        Sub Edit()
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
                If m_oNewRow Is Nothing Then SetCurrentField(vIndex, value) : Return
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
            If m_oNewRow Is Nothing Then UpdateCurrentRow() : Return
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

        Public ReadOnly Property FieldValueShort(ByVal vIndex As Object) As Short Implements IKdoRecordset.FieldValueShort
            Get
                Dim vValue As Object = FieldValue(vIndex)
                Return If(IsDBNull(vValue), 0S, Convert.ToInt16(vValue))
            End Get
        End Property

        ''' <summary>The columns set on the current row since the last Update, and their values.</summary>
        Private m_oEditedRow As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>Sets a column of the current row; Update writes it to Table.</summary>
        Private Sub SetCurrentField(ByVal vIndex As Object, ByVal value As Object)
            If EOF Then Throw New InvalidOperationException("No current row.")
            Dim nIndex As Integer = ColumnIndex(vIndex)
            m_oRows(m_nPosition)(nIndex) = value
            m_oEditedRow(m_astrColumns(nIndex)) = value
        End Sub

        ''' <summary>Writes the columns set on the current row to its row of Table, found by the table's key.</summary>
        Private Sub UpdateCurrentRow()
            If m_oEditedRow.Count = 0 Then Return
            Dim astrNames As List(Of String) = m_oEditedRow.Keys.ToList()
            Using oCommand As SqliteCommand = CurrentRowCommand("UPDATE [" & m_strTable & "] SET " &
                String.Join(", ", astrNames.Select(Function(s, i) "[" & s & "] = @p" & i)))
                For i As Integer = 0 To astrNames.Count - 1
                    oCommand.Parameters.AddWithValue("@p" & i, If(m_oEditedRow(astrNames(i)), DBNull.Value))
                Next
                oCommand.ExecuteNonQuery()
            End Using
            m_oEditedRow.Clear()
        End Sub

        ''' <summary>Deletes the current row from Table (found by the table's key); the recordset keeps its rows.</summary>
        Public Sub Delete() Implements IKdoRecordset.Delete
            If EOF Then Throw New InvalidOperationException("No current row.")
            Using oCommand As SqliteCommand = CurrentRowCommand("DELETE FROM [" & m_strTable & "]")
                oCommand.ExecuteNonQuery()
            End Using
            m_oEditedRow.Clear()
        End Sub

        ''' <summary>strSQL with a WHERE clause on the key columns of Table, bound to the current row's values.</summary>
        Private Function CurrentRowCommand(ByVal strSQL As String) As SqliteCommand
            If String.IsNullOrEmpty(m_strTable) Then Throw New InvalidOperationException("The recordset has no Table.")
            Dim astrKeys As New List(Of String)
            Using oCommand As SqliteCommand = m_oDatabase.NewSqlCommand("PRAGMA table_info([" & m_strTable & "])")
                Using oReader As SqliteDataReader = oCommand.ExecuteReader()
                    While oReader.Read()
                        If Convert.ToInt32(oReader("pk")) > 0 Then astrKeys.Add(CStr(oReader("name")))
                    End While
                End Using
            End Using
            If astrKeys.Count = 0 Then Throw New InvalidOperationException("Table " & m_strTable & " has no key.")
            Dim oResult As SqliteCommand = m_oDatabase.NewSqlCommand(strSQL & " WHERE " &
                String.Join(" AND ", astrKeys.Select(Function(s, i) "[" & s & "] = @k" & i)))
            For i As Integer = 0 To astrKeys.Count - 1
                oResult.Parameters.AddWithValue("@k" & i, m_oRows(m_nPosition)(ColumnIndex(astrKeys(i))))
            Next
            Return oResult
        End Function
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

        Public Sub MoveLast() Implements IKdoRecordset.MoveLast
            m_nPosition = Math.Max(m_oRows.Count - 1, 0)
        End Sub

        Public ReadOnly Property RowCount As Integer Implements IKdoRecordset.RowCount
            Get
                Return m_oRows.Count
            End Get
        End Property

        ''' <summary>Starts editing the current row: the columns set next are written by Update.</summary>
        Public Sub Edit() Implements IKdoRecordset.Edit
            m_oNewRow = Nothing
        End Sub
    End Class

End Namespace
