Imports Core2
Imports RSDBService1
Imports TempStaff2
Imports Xunit

''' <summary>
''' Runs FullAccounts on the database of stubs/setup. The tests share ControllerObj, so they stay in
''' one class and run one after another.
''' </summary>
Public Class FullAccountsTests
    Private BoxesShown As Integer

    ''' <summary>
    ''' Clears the tables and puts in a week ending 2026-12-13: Beta Ltd's worker W1, whose
    ''' Contractors row has a VAT number, and Alpha plc's worker W2 with no Contractors row;
    ''' W1 also has a line just before and one just after the week.
    ''' </summary>
    Private Sub Seed()
        Run("DELETE FROM Contracts2; DELETE FROM TimeRegister; DELETE FROM Contacts; DELETE FROM Candidates; " &
            "DELETE FROM Contractors; DELETE FROM Addresses; DELETE FROM Companies; DELETE FROM ClientTerms")
        Run("INSERT INTO Contracts2 (ContractId, CompanyName, CompanyId, DisplayName, OperativeId, ClientId, ClientAccount) VALUES " &
            "('C1', 'Beta Ltd', 'B', 'Bob Buyer', 'W1', 'CL1', ''), ('C2', 'Alpha plc', 'A', 'Ann Buyer', 'W2', 'CL2', 'ACC2'); " &
            "INSERT INTO TimeRegister (ContractId, OperativeId, StartTime, UnitsWorked, PayRate, ChargeRate) VALUES " &
            "('C1', 'W1', '2026-12-07 00:00:00', 8, 10, 12.50), ('C2', 'W2', '2026-12-13 23:00:00', 4, 15, 20), " &
            "('C1', 'W1', '2026-12-06 23:59:59', 1, 1, 1), ('C1', 'W1', '2026-12-14 00:00:00', 1, 1, 1); " &
            "INSERT INTO Contacts (ContactId, DisplayName) VALUES ('W1', 'Will One'), ('W2', 'Wendy Two'); " &
            "INSERT INTO Candidates (ContactId) VALUES ('W1'), ('W2'); " &
            "INSERT INTO Contractors VALUES ('W1', 'One Services Ltd', '0123', 'GB123'); " &
            "INSERT INTO Addresses (ContactId, Postcode) VALUES ('W1', 'AB1 2CD'); " &
            "INSERT INTO Companies VALUES ('B', 'REG-B'); " &
            "INSERT INTO ClientTerms VALUES ('CL1', 'Beta terms'), ('CL2', 'Alpha terms')")
    End Sub

    Private Sub Run(sql As String)
        Assert.NotNull(RSObjectModel.Application.DataService.DataServer.SQLQuery(sql))
    End Sub

    ''' <summary>
    ''' Loads the week that holds day, counting and closing any message box that FullAccounts shows.
    ''' </summary>
    Private Function Load(day As Date) As FullAccounts
        ControllerObj.WeekEnding = day
        Using timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       For Each form As Form In Application.OpenForms.Cast(Of Form).ToList
                                           BoxesShown += 1
                                           form.Close()
                                       Next
                                   End Sub
            timer.Start()
            Return New FullAccounts
        End Using
    End Function

    <Fact>
    Public Sub LoadsTheWeekOfTheControllersDay()
        Seed()
        Dim accounts = Load(#2026-12-09 14:30#)

        Assert.Equal(0, BoxesShown)
        Assert.Equal(#2026-12-13#, accounts.WeekEnd)
        Assert.Equal({"Alpha plc", "Beta Ltd"}, accounts.RecordsList.Select(Function(r) r.ClientCompany))
        Dim beta = accounts.RecordsList(1)
        Assert.Equal(100D, beta.UnitAmount)
        Assert.Equal(120D, beta.UnitAmountVAT)
        Assert.Equal(20D, beta.PurchaseTax)
        Assert.Equal("One Services Ltd", beta.PurchaseContactName)
        Assert.Equal("0123", beta.ContractorRegNo)
        Assert.Equal("AB1 2CD", beta.ContractorCoPostcode)
        Assert.Equal("Beta terms", beta.SalesDescription)
        Assert.Equal("Will One", beta.ContractorName)
    End Sub

    <Fact>
    Public Sub AppliesTheContractorRulesAndReloadsWithoutDuplicates()
        Seed()
        Run("UPDATE Contractors SET CompanyVATNo = ''")
        Dim accounts = Load(#2026-12-13#)

        Assert.Equal(0D, accounts.RecordsList(1).PurchaseTax)
        Dim alpha = accounts.RecordsList(0)
        Assert.Equal("Ann Buyer", alpha.PurchaseContactName)
        Assert.Null(alpha.ContractorCoPostcode)
        accounts.GetData()
        Assert.Equal(2, accounts.RecordsList.Count)
    End Sub

    <Fact>
    Public Sub AnEmptyOrFailedWeekShowsAMessageAndLeavesNoRecords()
        Seed()
        Dim accounts = Load(#2026-11-25#)

        Assert.Equal(1, BoxesShown)
        Assert.Empty(accounts.RecordsList)
        ' Gamma's line, with no charge rate, comes after the good ones and fails the load.
        Run("INSERT INTO Contracts2 (ContractId, CompanyName, OperativeId) VALUES ('C3', 'Gamma', 'W2'); " &
            "INSERT INTO TimeRegister (ContractId, OperativeId, StartTime, UnitsWorked) VALUES ('C3', 'W2', '2026-12-08 00:00:00', 1)")
        accounts = Load(#2026-12-13#)

        Assert.Equal(2, BoxesShown)
        Assert.Empty(accounts.RecordsList)
    End Sub
End Class
