''' <summary>
''' Enumerations for project column data types, control collections and control kinds, user import
''' results, validation severities and user types, plus bit-flag permission sets for users, lists
''' and workbooks, which can be combined with Or and tested with And.
''' </summary>
Public Enum PMColumnType
  type_none = 0
  type_varchar = 1
  type_integer = 2
  type_float = 3
  type_date = 4
  type_tablelink = 5
  type_multipletablelink = 6
  type_memo = 7
  type_boolean = 8
End Enum

Public Enum PMControlCol
  PMProjectMainTableControls = 0
  PMProjectMultiListControls = 1
End Enum

Public Enum PMControlType
  BUILT = 0
  TEXTBOX = 1
  COMBOLIST = 2
  CALENDAR = 3
  MULTIPLELIST = 4
  CHECKBOX = 5
  CHECKEDLISTBOX = 6
  TREEVIEW = 7
End Enum

Public Enum PMUserImportResultEnum
  Inserted
  Updated
  Deleted
  NTUserNotFound
End Enum

<Flags()> Public Enum PMUserPermission
  None = 0
  OtherUsers = 1
  Projects = 2
  Filter = 4
  Balance = 8

  ''' <summary>
  ''' All sets the four flags above: 1 + 2 + 4 + 8 = 15.
  ''' </summary>
  All = 15
End Enum

<Flags()> Public Enum PMListPermission
  None = 0
  OrganizeStructure = 1
  Create = 2
  Update = 4
  Remove = 8
  AssignCategory = 16
  Export = 32

  ''' <summary>
  ''' All sets the six list flags: 1 + 2 + 4 + 8 + 16 + 32 = 63.
  ''' </summary>
  All = 63
End Enum


Public Enum PMValidationType
  type_error = 0
  type_information = 1
  type_warning = 2
End Enum

Public Enum PMUserType
  None = 0
  Application = 1
  NTGroup = 2
  WindowsAuthentication = 3
  Oidc = 4

End Enum

<Flags()> Public Enum PMWorkbookPermission

  None = 0
  ViewProject = 1
  ViewExcelEditor = 2
  UpdateProject = 4
  UpdateWorkbook = 8

  ''' <summary>
  ''' All sets the four workbook flags: 1 + 2 + 4 + 8 = 15.
  ''' </summary>
  All = 15

End Enum
