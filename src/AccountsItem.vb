''' <summary>
''' One full-accounts line: a timesheet line with its contract, worker, contractor company and address.
''' </summary>
Public Class AccountsItem
    Public Property ContractId As String
    Public Property ClientCompany As String
    ''' <summary>
    ''' Holds the contractor company's name when the worker has a Contractors row, and otherwise the
    ''' contract's display name, such as "Ann Buyer".
    ''' </summary>
    Public Property PurchaseContactName As String
    Public Property ContractorName As String
    Public Property ContractorFirstName As String
    Public Property ContractorLastName As String
    Public Property Consultant As String
    Public Property HourlyChargeRate As Decimal
    Public Property HourlyPayRate As Decimal
    Public Property HourlyPayRate2 As Decimal
    Public Property TotalHoursWorked As Decimal
    Public Property HoursWorked As Decimal
    Public Property TotalHours As Decimal
    Public Property ContractorAddress1 As String
    Public Property ContractorAddress2 As String
    Public Property ContractorAddress3 As String
    Public Property ContractorAddress4 As String
    Public Property ContractorPostcode As String
    Public Property ShiftType As String
    ''' <summary>
    ''' In the seeded week, 8 hours at a charge rate of 12.50 give 100 here and 120 in
    ''' UnitAmountVAT.
    ''' </summary>
    Public Property UnitAmount As Decimal
    Public Property UnitAmountVAT As Decimal
    Public Property ContractorNI As String
    Public Property WorkerGrade As String
    Public Property WeekEndingDate As Date
    Public Property PurchaseRef As String
    ''' <summary>
    ''' Carries the client's terms text, such as "Beta terms".
    ''' </summary>
    Public Property SalesDescription As String
    Public Property ContractorRegNo As String
    ''' <summary>
    ''' The tests expect 20 on that same line while the contractor has a VAT number, and 0 once
    ''' CompanyVATNo is blank.
    ''' </summary>
    Public Property PurchaseTax As Decimal
    Public Property ContractorCoAddress1 As String
    Public Property ContractorCoAddress2 As String
    Public Property ContractorCoAddress3 As String
    Public Property ContractorCoAddress4 As String
    ''' <summary>
    ''' Stays Nothing for a worker with no Contractors row.
    ''' </summary>
    Public Property ContractorCoPostcode As String
End Class
