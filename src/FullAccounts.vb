' Builds a list of account lines for one seven-day week of time entries. The constructor works out
' the week-ending date, joins the SQL fragments, and loads data straight away through GetData.
' GetData runs one joined query over TimeRegister, Contracts2, Contacts and Candidates, then maps
' each row to an AccountsItem. For each row it also runs extra lookups for client terms,
' contractor company details and the contractor's address. Callers read the results through
' RecordsList and WeekEnd.
Imports Core2
Imports RSDBService1
Imports System.Data.SqlClient
Imports System.Text
Imports TempStaff2.ExtensionMethods

Class FullAccounts
    Private Controller As Controller
    Private weekEnding As Date
    Private Records As New List(Of AccountsItem)
    Private query1 As String = "SELECT TimeRegister.ContractId, Contracts2.CompanyName, Contracts2.CompanyId, Contracts2.DisplayName, Contracts2.Username, TimeRegister.StartTime, TimeRegister.UnitsWorked, "
    Private query2 As String = "TimeRegister.PayRate, TimeRegister.ChargeRate, Contacts.DisplayName AS OperativeName, Contacts.FirstName, Contacts.LastName, Contacts.Address1, Contacts.Address2, Contacts.Address3, Contacts.City, Contacts.Postcode, Contacts.JobTitle, Contracts2.OperativeId, Contracts2.ClientId, Contracts2.PAYE, Contracts2.PayRollNo, Contracts2.PurchaseRef, Contracts2.ClientAccount, Contracts2.Location, Contracts2.SiteName, Contracts2.SiteReference, Contracts2.ContractType, Contracts2.Description, Candidates.CSCSNo, Candidates.NINumber, Contacts.HomeCity As Office, Contracts2.Segment, Contracts2.ShiftTimes, Contracts2.Shift,Contracts2.VATExempt "
    Private query3 As String = "FROM Contracts2 INNER JOIN "
    Private query4 As String = "TimeRegister ON Contracts2.ContractId = TimeRegister.ContractId INNER JOIN "
    Private query5 As String = "Contacts ON TimeRegister.OperativeId = Contacts.ContactId INNER JOIN Candidates ON Contacts.ContactId = Candidates.ContactId "
    ''' <summary>
    ''' {0} and {1} take the first and last day of the week, so the range runs from midnight on the
    ''' first day to 23:59:59 on the week-ending day.
    ''' </summary>
    Private query6 As String = "WHERE (TimeRegister.StartTime >= '{0}T00:00:00') AND (TimeRegister.StartTime <= '{1}T23:59:59') Order By Contracts2.CompanyName"
    Dim dtData As DataTable
    Dim queryString As StringBuilder

    Public Sub New()
        Controller = ControllerObj

        ' The week-ending date has to be set before GetData runs, because GetData uses it both for
        ' the date range and for each record's WeekEndingDate.
        weekEnding = Controller.GetWeekEnding(Controller.WeekEnding)

        queryString = New StringBuilder
        queryString.Append(query1)
        queryString.Append(query2)
        queryString.Append(query3)
        queryString.Append(query4)
        queryString.Append(query5)
        queryString.Append(query6)
        GetData()
    End Sub


    ''' <summary>
    ''' Returns the same list instance that GetData clears and refills, so a caller holding it sees
    ''' any later reload.
    ''' </summary>
    Public ReadOnly Property RecordsList As List(Of AccountsItem)
        Get
            Return Records
        End Get
    End Property

    Public ReadOnly Property WeekEnd As Date
        Get
            Return weekEnding
        End Get
    End Property

    Public Sub GetData()
        Try
            Records.Clear()

            Cursor.Current = Cursors.WaitCursor

            ' The start date is six days before weekEnding, so both ends count and the week is
            ' seven days. For example, if weekEnding is a Sunday, rows from Monday 00:00:00 to
            ' Sunday 23:59:59 match.
            Dim dt As DataTable = RSObjectModel.Application.DataService.DataServer.SQLQuery(String.Format(queryString.ToString, weekEnding.AddDays(-6).ToString("yyyy-MM-dd"), weekEnding.ToString("yyyy-MM-dd")))

            ' When the query returns nothing or no rows, the method exits with Records already
            ' cleared, and the Finally block still restores the cursor.
            If dt Is Nothing Then Exit Sub

            If dt.Rows.Count = 0 Then
                MessageBox.Show("There is no data to show")
                Exit Sub
            End If


            Dim record As AccountsItem
            For Each dr As DataRow In dt.Rows
                record = Nothing
                If record Is Nothing Then


                    ' When the contract has no client account but does have a company, the
                    ' company's registration number is written back into this data row in its
                    ' place.
                    If (String.IsNullOrEmpty(dr("ClientAccount").ToString())) AndAlso (Not String.IsNullOrEmpty(dr("CompanyId").ToString())) Then
                        dr("ClientAccount") = RSObjectModel.Application.DataService.DataServer.GetItem("Companies", dr("CompanyId").ToString, "CompanyRegNo")
                    End If

                    record = New AccountsItem
                    record.ContractId = dr("ContractId").ToString
                    record.ClientCompany = dr("CompanyName").ToString
                    record.PurchaseContactName = dr("DisplayName").ToString
                    record.ContractorName = dr("OperativeName").ToString
                    record.ContractorFirstName = dr("FirstName").ToString
                    record.ContractorLastName = dr("LastName").ToString
                    record.Consultant = dr("Username").ToString
                    ' These assignments take the raw column values. A DBNull here, or in the CDec
                    ' calls below, throws and drops into the Catch.
                    record.HourlyChargeRate = dr("ChargeRate")
                    record.HourlyPayRate = dr("PayRate")
                    record.HourlyPayRate2 = dr("PayRate")
                    record.TotalHoursWorked = dr("UnitsWorked")
                    record.HoursWorked = dr("UnitsWorked")
                    record.TotalHours = dr("UnitsWorked")
                    record.ContractorAddress1 = dr("Address1").ToString
                    record.ContractorAddress2 = dr("Address2").ToString
                    record.ContractorAddress3 = dr("Address3").ToString
                    record.ContractorAddress4 = dr("City").ToString
                    record.ContractorPostcode = dr("Postcode").ToString
                    record.ShiftType = dr("Shift").ToString
                    ' The net amount is hours times charge rate. For example, 40 hours at 15.00
                    ' gives 600.00.
                    record.UnitAmount = CDec(dr("UnitsWorked")) * CDec(dr("ChargeRate"))
                    ' Adds one fifth on top of the net amount, so 600.00 becomes 720.00.
                    record.UnitAmountVAT = CDec(CDbl(record.UnitAmount) + (CDbl(record.UnitAmount) / 5))
                    record.ContractorNI = dr("NINumber").ToString
                    record.WorkerGrade = dr("JobTitle").ToString
                    record.WeekEndingDate = weekEnding
                    record.PurchaseRef = dr("PurchaseRef").ToString
                    With record
                        .SalesDescription = RSObjectModel.Application.DataService.DataServer.GetItem("ClientTerms", dr("ClientId").ToString, "BackOfficeRef")

                        'Contractor details
                        Dim dtOperative As DataTable = RSObjectModel.Application.DataService.DataServer.SQLQuery(String.Format("Select * From Contractors Where ContactId='{0}'", dr("OperativeId").ToString.Replace("'", "''")))
                        If dtOperative.Rows.Count > 0 Then
                            Dim drOperative = dtOperative.Rows(0)
                            ' This replaces the contact display name set above with the
                            ' contractor's company name, but only when a contractor row exists.
                            .PurchaseContactName = drOperative("CompanyName").ToString
                            .ContractorRegNo = drOperative("CompanyRegNo").ToString
                            ' Purchase tax is 20 when the contractor company has a VAT number and
                            ' 0 when it does not.
                            If (String.IsNullOrEmpty(drOperative("CompanyVATNo").ToString)) Then
                                .PurchaseTax = 0
                            Else
                                .PurchaseTax = 20
                            End If


                            dtOperative.Dispose()
                            ' The address lookup runs only when a contractor row was found, and it
                            ' uses the first address row for that contact.
                            Dim dtAddresses As DataTable = RSObjectModel.Application.DataService.DataServer.SQLQuery(String.Format("Select * From Addresses Where ContactId='{0}'", dr("OperativeId").ToString.Replace("'", "''")))
                            If dtAddresses.Rows.Count > 0 Then
                                Dim drAddresses = dtAddresses.Rows(0)
                                .ContractorCoAddress1 = drAddresses("Address1").ToString
                                .ContractorCoAddress2 = drAddresses("Address2").ToString
                                .ContractorCoAddress3 = drAddresses("Address3").ToString
                                .ContractorCoAddress4 = drAddresses("City").ToString
                                .ContractorCoPostcode = drAddresses("Postcode").ToString
                                dtAddresses.Dispose()
                            End If
                        End If
                    End With
                    ' A record is added for every time row, even when no contractor or address row
                    ' was found, in which case those fields keep their defaults.
                    Records.Add(record)
                End If
            Next
        Catch ex As Exception
            ' A load that fails part way leaves Records empty too, not holding some of the week.
            Records.Clear()
            MessageBox.Show(ex.ToString)
        Finally
            ' Runs on every exit path, including the early Exit Sub lines, so the wait cursor is
            ' always reset.
            Cursor.Current = Cursors.Default
        End Try
    End Sub

End Class
