' Stand-in for the capture engine's database library (Galtarix.IKdoLib): its enumerations.
' The parts spell the same members in many ways; each enum holds one name per value and the
' other spellings as aliases with the same value. Add a caller's spelling here.
Namespace Galtarix.IKdoLib

    Public Enum CommandType
        kdoCmdSQLText = 1
        kdoCommandTypeSQL = 1
        cmdText = 1
        DorvolinAcCmdTypeText = 1
        kdoCmdQuery = 2
        ctQuery = 2
        KdoCmdQNAMe = 2
        KDO_CMD_QUERY = 2
        kdoCmdStoredProcedure = 4
        kdoCommandTypeSP = 4
        kdoCmdStoredProc = 4
        KD_COMMAND = 4
        DorvolinAcCmdTypeStoredProcedure = 4
    End Enum

    Public Enum ParameterType
        kdoParamInput = 1
        kdoInput = 1
        KD_INPUT = 1
        DorvolinAcParamTypeInput = 1
        kdoParamOutput = 2
    End Enum

    Public Enum SemaphoreType
        kdoCustom = 0
    End Enum

End Namespace
