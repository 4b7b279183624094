Namespace Global.Core2
    Public Class Controller
        ''' <summary>
        ''' A day of the controller's current week; it starts at today's date.
        ''' </summary>
        Public Property WeekEnding As Date = Date.Today

        ''' <summary>
        ''' Returns the Sunday that ends the week holding day, time of day dropped; a Sunday gives itself.
        ''' </summary>
        Public Function GetWeekEnding(day As Date) As Date
            Return day.Date.AddDays((7 - day.DayOfWeek) Mod 7)
        End Function
    End Class

    Public Module Globals
        ''' <summary>
        ''' The one shared controller.
        ''' </summary>
        Public ControllerObj As New Controller
    End Module
End Namespace
