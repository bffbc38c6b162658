''' <summary>
''' LoanComparer puts loans in name order using String.Compare's culture-aware comparison, and
''' LoanEventComparer puts events in ascending date order.
''' </summary>
Public Class LoanComparer
    Implements System.Collections.Generic.IComparer(Of Loan)
    Public Function Compare(ByVal x As Loan, ByVal y As Loan) As Integer Implements System.Collections.Generic.IComparer(Of Loan).Compare
        Return String.Compare(x.Name, y.Name)
    End Function
End Class

Public Class LoanEventComparer
    Implements System.Collections.Generic.IComparer(Of LoanEvent)
    Public Function Compare(ByVal x As LoanEvent, ByVal y As LoanEvent) As Integer Implements System.Collections.Generic.IComparer(Of LoanEvent).Compare
        ' Events on the same date compare as equal, so their order relative to each other after a
        ' sort is not fixed.
        Return Date.Compare(x.EventDate, y.EventDate)
    End Function
End Class
