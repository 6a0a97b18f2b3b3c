' Stand-in for the ADODB COM library, over ODBC: the enums the programs use, with ADO's numeric values.
Namespace ADODB

    Public Enum CursorTypeEnum
        adOpenUnspecified = -1
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        adLockUnspecified = -1
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
        adLockBatchOptimistic = 4
    End Enum

    Public Enum CommandTypeEnum
        adCmdUnspecified = -1
        adCmdText = 1
        adCmdTable = 2
        adCmdStoredProc = 4
        adCmdUnknown = 8
    End Enum

    Public Enum CursorLocationEnum
        adUseNone = 1
        adUseServer = 2
        adUseClient = 3
        adUseClientBatch = 3
    End Enum

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
        adStateConnecting = 2
        adStateExecuting = 4
        adStateFetching = 8
    End Enum

    Public Enum DataTypeEnum
        adEmpty = 0
        adInteger = 3
        adDouble = 5
        adVarChar = 200
        adLongVarChar = 201
        adVarWChar = 202
        adLongVarWChar = 203
    End Enum

    Public Enum ParameterDirectionEnum
        adParamUnknown = 0
        adParamInput = 1
    End Enum

    Public Enum FieldAttributeEnum
        adFldUnspecified = -1
        adFldIsNullable = &H20
    End Enum

    Public Enum RecordTypeEnum
        adSimpleRecord = 0
        adCollectionRecord = 1
        adStructDoc = 2
    End Enum

    Public Enum StreamTypeEnum
        adTypeBinary = 1
        adTypeText = 2
    End Enum

    Public Enum StringFormatEnum
        adClipString = 2
    End Enum

    Public Enum SchemaEnum
        adSchemaTables = 20
    End Enum

    Public Enum SearchDirectionEnum
        adSearchBackward = -1
        adSearchForward = 1
    End Enum

    Public Enum ConnectOptionEnum
        adConnectUnspecified = -1
    End Enum

    Public Enum SaveOptionsEnum
        adSaveCreateNotExist = 1
        adSaveCreateOverWrite = 2
    End Enum

    Public Enum ExecuteOptionEnum
        adOptionUnspecified = -1
        adExecuteNoRecords = &H80
    End Enum

    Public Enum AffectEnum
        adAffectCurrent = 1
        adAffectGroup = 2
        adAffectAll = 3
    End Enum

    Public Enum CursorOptionEnum
        adAddNew = &H1000400
        adDelete = &H1000800
        adUpdate = &H1008000
    End Enum

    Public Enum ConnectModeEnum
        adModeUnknown = 0
        adModeRead = 1
        adModeWrite = 2
        adModeReadWrite = 3
    End Enum

    Public Enum EditModeEnum
        adEditNone = 0
        adEditInProgress = 1
        adEditAdd = 2
        adEditDelete = 4
    End Enum

End Namespace
