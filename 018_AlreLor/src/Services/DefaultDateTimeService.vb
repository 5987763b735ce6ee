Namespace Services
''' <summary>
''' Reads the local machine clock on each call; GetDate drops the time part and GetTime keeps it.
''' </summary>
Public Class DefaultDateTimeService
    Implements IDateTimeService
    Public Function GetDate() As Date Implements IDateTimeService.GetDate
        Return DateTime.Now.Date
    End Function

    Public Function GetTime() As Date Implements IDateTimeService.GetTime
        Return DateTime.Now
    End Function
End Class
End Namespace
