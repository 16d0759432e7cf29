' Stand-in for the capture engine's database library (Galtarix.IKdoLib): commands and parameters.
' A command whose text names a row of table KdoProcedure runs that row's SQL text; any other
' text runs as SQL. Parameters bind by name (@name in the SQL text).
Imports Mono.Data.Sqlite

Namespace Galtarix.IKdoLib

    Public Interface IKdoCommand
        Property Command As String
        Function AddParameter(ByVal strName As String, ByVal vValue As Object, ByVal nSize As Integer, Optional ByVal eType As ParameterType = ParameterType.kdoParamInput) As KdoParameter
        Sub Execute(ByVal bFlag As Boolean)
        Function OpenRecordset() As KdoRecordset
        ReadOnly Property ParameterValue(ByVal vIndex As Object) As Object
    End Interface

    Public Interface KdoCommand
        Inherits IKdoCommand
    End Interface

    Public Interface IKdoParameter
        ReadOnly Property Name As String
        Property Value As Object
    End Interface

    Public Interface KdoParameter
        Inherits IKdoParameter
    End Interface

    Public Class KdoCommandClass
        Implements KdoCommand

        Private ReadOnly m_oDatabase As KdoDatabaseClass
        Private m_strCommand As String
        Private ReadOnly m_oParameters As New List(Of KdoParameterClass)

        Friend Sub New(ByVal oDatabase As KdoDatabaseClass, ByVal strCommand As String, ByVal eType As CommandType)
            m_oDatabase = oDatabase
            m_strCommand = strCommand
        End Sub

        Public Property Command As String Implements IKdoCommand.Command
            Get
                Return m_strCommand
            End Get
            Set(ByVal value As String)
                m_strCommand = value
            End Set
        End Property

        Public Function AddParameter(ByVal strName As String, ByVal vValue As Object, ByVal nSize As Integer, Optional ByVal eType As ParameterType = ParameterType.kdoParamInput) As KdoParameter Implements IKdoCommand.AddParameter
            Dim oParameter As New KdoParameterClass(strName, vValue)
            oParameter.Direction = eType
            m_oParameters.Add(oParameter)
            Return oParameter
        End Function

        Public Sub Execute(ByVal bFlag As Boolean) Implements IKdoCommand.Execute
            Using oCommand As SqliteCommand = NewSqlCommand()
                If m_oParameters.Exists(Function(p) p.Direction = ParameterType.kdoParamOutput) Then ReadOutputParameters(oCommand) Else oCommand.ExecuteNonQuery()
            End Using
        End Sub

        Public Function OpenRecordset() As KdoRecordset Implements IKdoCommand.OpenRecordset
            Return New KdoRecordsetClass(m_oDatabase, NewSqlCommand(), Nothing)
        End Function

        Private Function NewSqlCommand() As SqliteCommand
            Dim strSQL As String = m_oDatabase.ProcedureText(m_strCommand)
            If strSQL Is Nothing Then strSQL = m_strCommand
            Dim oCommand As SqliteCommand = m_oDatabase.NewSqlCommand(strSQL)
            For Each oParameter As KdoParameterClass In m_oParameters
                oCommand.Parameters.AddWithValue("@" & oParameter.Name, If(oParameter.Value, DBNull.Value))
            Next
            Return oCommand
        End Function

        ''' <summary>A parameter's value by position or name; an output parameter's after Execute.</summary>
        Public ReadOnly Property ParameterValue(ByVal vIndex As Object) As Object Implements IKdoCommand.ParameterValue
            Get
                If TypeOf vIndex Is String Then Return m_oParameters.Find(Function(p) String.Equals(p.Name, CStr(vIndex), StringComparison.OrdinalIgnoreCase)).Value
                Return m_oParameters(Convert.ToInt32(vIndex)).Value
            End Get
        End Property

        ''' <summary>Each output parameter takes the same-named column of the first row the command returns.</summary>
        Private Sub ReadOutputParameters(ByVal oCommand As SqliteCommand)
            Using oReader As SqliteDataReader = oCommand.ExecuteReader()
                If Not oReader.Read() Then Return
                For Each oParameter As KdoParameterClass In m_oParameters
                    If oParameter.Direction <> ParameterType.kdoParamOutput Then Continue For
                    For i As Integer = 0 To oReader.FieldCount - 1
                        If String.Equals(oReader.GetName(i), oParameter.Name, StringComparison.OrdinalIgnoreCase) Then oParameter.Value = oReader.GetValue(i)
                    Next
                Next
            End Using
        End Sub
    End Class

    Public Class KdoParameterClass
        Implements KdoParameter

        Private ReadOnly m_strName As String
        Private m_vValue As Object

        Friend Sub New(ByVal strName As String, ByVal vValue As Object)
            m_strName = strName
            m_vValue = vValue
        End Sub

        Public ReadOnly Property Name As String Implements IKdoParameter.Name
            Get
                Return m_strName
            End Get
        End Property

        Public Property Value As Object Implements IKdoParameter.Value
            Get
                Return m_vValue
            End Get
            Set(ByVal value As Object)
                m_vValue = value
            End Set
        End Property

        Friend Direction As ParameterType = ParameterType.kdoParamInput
    End Class

End Namespace
