Imports Core2
Imports TempStaff2

''' <summary>
''' Prints the full-accounts lines of the week that holds the date given as the first argument.
''' </summary>
Module Program
    Sub Main(args As String())
        ControllerObj.WeekEnding = Date.Parse(args(0))
        Dim accounts As New FullAccounts
        Console.WriteLine("Week ending {0:yyyy-MM-dd}", accounts.WeekEnd)
        For Each item In accounts.RecordsList
            Console.WriteLine(String.Join(" | ", item.ClientCompany, item.ContractorName, item.PurchaseContactName,
                item.HoursWorked, item.UnitAmount, item.UnitAmountVAT, item.PurchaseTax, item.SalesDescription,
                item.ContractorCoPostcode))
        Next
    End Sub
End Module
