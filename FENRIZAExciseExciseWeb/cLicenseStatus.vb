' Holds one license's status, ids, fee amounts and dates as a serializable record. The constructor
' fills defaults. ToString gives a short display form. SnapshotKeyFullDetails builds a lowercased
' key from the ids, unit count, department, fee code and fee 4/5 amounts, and CompareTo orders and
' equates instances by that key alone. Two instances whose key fields match compare as 0 even when
' other fields, such as FeeAmount or Penalty, differ.
Option Compare Text

<Serializable()> _
Public Class cLicenseStatus
Implements IComparable(Of cLicenseStatus)

 ''' <summary>
 ''' Only some members get defaults. Others, such as DepartmentOrClassificationDescription and
 ''' FeeCode, stay Nothing, and String.Format renders them as empty text in the keys.
 ''' </summary>
 Public Sub New()
   Me.eLicenseStatus = cLicenseProperties.LicenseStatus.eUnknown
   Me.Accountid = 0
   Me.RentalPropertyId = 0
   Me.FeeAmount = 0.0
   Me.Penalty = 0.0
   Me.PenaltyPaid = 0
   Me.PaymentFrequency = ""
   Me.HasSubAccounts = False
   Me.PayThisLicense = False
   Me.LicenseNumber = ""
End Sub

Public Property eLicenseStatus As cLicenseProperties.LicenseStatus
Public Property Accountid As Integer
Public Property RentalPropertyId As Integer
Public Property DepartmentOrClassificationDescription As String
Property FeeAmount As Decimal
Property Penalty As Decimal
Property PenaltyPaid As Decimal
Property PaymentFrequency As String
Property HasSubAccounts As Boolean
Property PayThisLicense As Boolean
Property LicenseNumber As String
Property Username As String

Property FeeCode As String
Property FeeDescription As String
Property Hazmat As Boolean
Property LicenseFee As Boolean
Property ExtraFee As Boolean
Property FeeID As String

Property returnyear() As Integer
Property ReturnId() As Integer
Property BTLincenseYearMultipler As Decimal
Property LicenseBeginDate() As Date
Property TotalPaid As Decimal
Property ExemptionPercentage As Decimal
Property NumberOfUnits As Integer
Property LicenseStatusDetailID As Integer
Property totalPriorPayments() As Decimal

Property rdcDepartmentID() As Integer
Property rdcClassificationID() As Integer
Property RentalPropertyStatus() As String
Property CurrentLicenseLOBUnitsMayChange() As Boolean


Public Property Fee4Amount() As Decimal
Public Property Fee5Amount() As Decimal

Property OldestRDCLicenseBeginDate() As Nullable(Of Date)

Public Overrides Function ToString() As String

 ' The inner Format builds text such as "[7, 3, <begin date>,Retail]". That text is then passed
 ' through String.Format again as a format string with no arguments.
 Return String.Format(String.Format("[{0}, {1}, {2},{3}]", Me.ReturnId, Me.returnyear, Me.LicenseBeginDate, Me.DepartmentOrClassificationDescription), {})
End Function

Public Function SnapshotKeyFullDetails() As String
 ' Trim removes the trailing Environment.NewLine. Example: account 5, return 7, property 0, year 3
 ' and 2 units begin the key as "5-7-0-3-nbr[2]=dep[...".
 Dim S = (String.Format("{0}-{1}-{2}-{3}-NBR[{4}]=DEP[{5}]-{6}-{7}-{8}-Status[{9}]-Fee4Amount[{10}]-Fee5Amount[{11}]{12}", Accountid, ReturnId, RentalPropertyId, returnyear, NumberOfUnits, DepartmentOrClassificationDescription, FeeCode, rdcDepartmentID, rdcClassificationID, RentalPropertyStatus, Fee4Amount, Fee5Amount, Environment.NewLine)).ToLower.Trim
 Return S
End Function

Public Function SnapshotByIds() As String
 ' Uses only the three ids, e.g. "5-7-0]".
 Dim S = (String.Format("{0}-{1}-{2}]{3}", Accountid, ReturnId, RentalPropertyId, Environment.NewLine)).ToLower.Trim
 Return S
End Function

Public Function CompareTo(other As cLicenseStatus) As Integer Implements IComparable(Of cLicenseStatus).CompareTo

 ' Option Compare Text makes = and < textual comparisons. Keys therefore sort as strings, not
 ' numbers: account 10 sorts before account 9.
 If SnapshotKeyFullDetails() = other.SnapshotKeyFullDetails() Then
   Return 0
 ElseIf SnapshotKeyFullDetails() < (other.SnapshotKeyFullDetails()) Then
   Return -1
 Else
   Return 1
 End If
End Function

End Class
