''' <summary>
''' Holds a loan's dated events: LoanEvent carries the date and notes, Transaction adds an amount,
''' and RateChange adds a new rate, each with a read-only display string.
''' </summary>
Public Class LoanEvent
    Public Property ID As Integer
    Public Property EventDate As DateTime
    Public Property Notes As String

    Public ReadOnly Property FormattedEventDate As String
        Get
            Return Format(EventDate, "Short Date")
        End Get
    End Property
End Class

Public Class Transaction
    Inherits LoanEvent

    Public Property Value As Single

    Public ReadOnly Property FormattedValue As String
        Get
            Return Format(Value, "n")
        End Get
    End Property

End Class

Public Class RateChange
    Inherits LoanEvent

    Public Property NewRate As Single

    Public ReadOnly Property FormattedNewRate() As String
        Get
            ' The % pattern scales the value by 100, so 0.0525 shows as 5.25% and 0.05 as 5%.
            Return Format(NewRate, "0.####%")
        End Get
    End Property
End Class
