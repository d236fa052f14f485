' Enumerations for comparison and logical operators, batch status codes and numbered client column
' identifiers.
Namespace Helpers.CCHAxcess.Models
''' <summary>
''' Operator, Like, In, And and Or are Visual Basic keywords, hence the square brackets.
''' </summary>
Public Enum [Operator]
  Equals
  GreaterThan
  LessThan
  [Like]
  [In]
End Enum

Public Enum LogicalOperator
  [And]
  [Or]
End Enum

''' <summary>
''' Members take implicit values 0 to 9 in declaration order, so inserting or reordering shifts
''' later values.
''' </summary>
Public Enum BatchStatus
  BACMP
  BAEXC
  BAINP
  BAINS
  BARTR
  BASCH
  BASTD
  BASTG
  BATRD
  BAFIN
End Enum

''' <summary>
''' Every member has an explicit value, so order does not matter here; casting ClientID to Integer
''' gives 1514.
''' </summary>
Public Enum ClientColumnName
  StaffGUID = 1392
  StaffID = 1397
  StaffLastUpdatedDtTm = 1422
  StaffEmailAddress = 1453

  ClientGUID = 1505
  ClientTypeCode = 1509
  ClientID = 1514
  ClientSortName = 1515
  FirmIntID = 1516
  OffceIntID = 1517
  ClientSubID = 1519
  LastUpdatedDtTm = 1534
  EmailAddress = 1612

  OfficeGuid = 1700
  BusinessUnitGuid = 1701
  ClientResponsibleStaffGuid = 1702
  CRSPositionGuid = 1703
  ReturnGroupGuid = 1704
  ClientStatusCd = 1705
  TaxType = 1706
  OrganizationType = 1707
  Entity = 1708
  PrimaryServiceType = 1709

  CustomClientType = 20001
End Enum
End Namespace
