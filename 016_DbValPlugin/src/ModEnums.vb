''' <summary>
''' Declares the enumerations the plugin uses for error codes, setup tabs, mode, database type,
''' trigger and match behaviours, along with integer constants named after database-validation
''' screens. The runtime class compares configuration values against these members.
''' </summary>
Friend Module modEnums

  Public Enum ObroViaValResource
    ObroViaValErrBase = -2147212504
    ObroViaValErrQuery = -2147212502
    ''' <summary>
    ''' ValidationApplies raises InvalidTrigger for an event that has no trigger check.
    ''' IndexFieldNotFound becomes the HResult of IndexFieldNotFoundException.
    ''' </summary>
    ObroViaValErrInvalidTrigger = -2147212496
    ObroViaValErrIndexFieldNotFound = -2147212495
    ObroViaValErrCloseConnection = -2147212494
    ObroViaValErrSchema = -2147212493
    ObroViaValErrDbLookupMgr = 9020
  End Enum

  Public Enum ObroViaValTabs
    ''' <summary>
    ''' First and Last repeat the lowest and highest tab values, so the range 0 to 4 covers all five
    ''' tabs.
    ''' </summary>
    ObroViaValTabFirst = 0
    ObroViaValTabDatabase = 0
    ObroViaValTabTableSettings = 1
    ObroViaValTabOptions = 2
    ObroViaValTabWorkstation = 3
    ObroViaValTabACIServer = 4
    ObroViaValTabLast = ObroViaValTabACIServer
  End Enum

  Public Enum ObroViaValMode
    ObroViaValModeSetup = 0
    ObroViaValModePublish = 1
    ObroViaValModeRuntime = 2
  End Enum

  Public Enum ObroViaType
    ObroViaTypeUnknown = 0
    ObroViaTypeAccess = 1
    ObroViaTypeODBC = 2
    ObroViaTypeSharePoint = 3
  End Enum

  Public Enum ObroViaValTrigger
    ''' <summary>
    ''' ValidationApplies compares each trigger against exactly one runtime event. None matches no
    ''' event, so a validation set to None never runs its lookup.
    ''' </summary>
    ObroViaValTriggerNone = 0
    ObroViaValDocumentPreProcess = 1
    ObroViaValFieldPreProcess = 2
    ObroViaValFieldPostProcess = 3
    ObroViaValDocumentPostProcess = 4
  End Enum


  ''' <summary>
  ''' HandleNoMatch has no case for None, so None throws InvalidNoMatchBehaviorException. Continue
  ''' also turns some runtime exceptions into success.
  ''' </summary>
  Public Enum ObroViaValNoMatch
    ObroViaValNoMatchNone = 0
    ObroViaValNoMatchRemainOnField = 1
    ObroViaValNoMatchContinue = 2
  End Enum

  ''' <summary>
  ''' None likewise throws InvalidMultipleMatchBehaviorException in HandleMultipleMatch. Only Choose
  ''' shows the row picker.
  ''' </summary>
  Public Enum ObroViaValMultipleMatch
    ObroViaValMultipleMatchNone = 0
    ObroViaValMultipleMatchRemainOnField = 1
    ObroViaValMultipleMatchContinue = 2
    ObroViaValMultipleMatchChoose = 3
  End Enum

  Public Enum RuntimeEventErrorResult
    Success = 0
    [Error_Renamed] = 1
    Retry = 2
  End Enum

  Public Const HIDD_DATABASE_VALIDATION_ODBC_DATA_SOURCE As Integer = 156210
  Public Const HIDD_DATABASE_VALIDATION_DATABASE_TAB As Integer = 156673
  Public Const HIDD_DATABASE_VALIDATION_TABLE_SETTINGS_TAB As Integer = 156674
  Public Const HIDD_DATABASE_VALIDATION_OPTIONS_TAB As Integer = 156675
  Public Const HIDD_DATABASE_VALIDATION_WORKSTATION_TAB As Integer = 156676
  Public Const HIDD_DATABASE_VALIDATION_ACISERVER_TAB As Integer = 156677
  Public Const HIDD_DATABASE_VALIDATION_MULTIPLE_MATCH As Integer = 156688
  Public Const HIDD_DATABASE_VALIDATION_ERROR As Integer = 156689
  Public Const HIDD_DATABASE_VALIDATION_SHAREPOINT_BROWSE As Integer = 135424

End Module
