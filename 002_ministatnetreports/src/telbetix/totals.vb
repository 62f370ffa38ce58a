' Plain holder of six public string fields for hit and unique-visitor counts.
Namespace telbetix
Public Class totals
    Public hits As String
    Public unique As String
    Public since As String
    Public today As String
    Public todayUnique As String
    Public todaySince As String
End Class
End Namespace
