''' <summary>
''' One test for each job, through the classes that the windows join, against the shipped LS.sdf.
''' The tests share the program's one connection, so they stay in one class and run one at a time.
''' </summary>
Public Class LoanJobsTests
    ''' <summary>
    ''' xUnit makes a new instance of the class for each test, so this runs before every test. The
    ''' connection is opened only once and kept for the rest of the run.
    ''' </summary>
    Public Sub New()
        ' Every test starts from an empty database.
        If Conn() Is Nothing Then Connect()
        ' Transaction is an SQL keyword, so the table name needs brackets here and in every query.
        SQLExecute("Delete From [Transaction]")
        SQLExecute("Delete From RateChange")
        SQLExecute("Delete From Loan")
    End Sub

    ''' <summary>
    ''' Adds a loan and then its events, as the main window does.
    ''' </summary>
    Private Shared Function AddLoan(Loans As Loans, Name As String, ParamArray LoanEvents As LoanEvent()) As Loan
        Dim ln As New Loan
        ln.Name = Name
        Loans.Add(ln)
        For Each ev As LoanEvent In LoanEvents
            ln.Events.Add(ev)
        Next
        ' Events are added in whatever order the caller gives, and only this call puts them into
        ' date order.
        ln.SortEvents()
        Return ln
    End Function

    <Fact>
    Public Sub Start_LoadsLoansByNameWithTheirEventsInDateOrder()
        Dim Loans As New Loans
        AddLoan(Loans, "Car",
                New Transaction With {.EventDate = #3/1/2021#, .Value = 1000, .Notes = "bought"},
                New RateChange With {.EventDate = #1/1/2021#, .NewRate = 0.05, .Notes = "agreed"})
        AddLoan(Loans, "boat")

        ' A fresh Loans replaces the one in memory, so the asserts below check what was saved
        ' rather than the objects just built.
        Loans = New Loans
        ' The expected "boat" before "Car" shows that names sort without regard to case. An
        ' ordinal order would put "Car" first, because 'C' is 67 and 'b' is 98.
        Assert.Equal({"boat", "Car"}, Loans.Select(Function(ln) ln.Name))
        ' Loans(1) is "Car". Its rate change of 1 January comes first even though it was passed
        ' second.
        Dim Rate As RateChange = Loans(1).Events(0)
        Dim Payment As Transaction = Loans(1).Events(1)
        ' NewRate and Value are compared as Single, so the expected numbers carry the F suffix.
        Assert.Equal((#1/1/2021#, 0.05F, "agreed"), (Rate.EventDate, Rate.NewRate, Rate.Notes))
        Assert.Equal((#3/1/2021#, 1000.0F, "bought"), (Payment.EventDate, Payment.Value, Payment.Notes))
    End Sub

    <Fact>
    Public Sub AddLoan_IsSavedAndSortedIntoTheList()
        Dim Loans As New Loans
        AddLoan(Loans, "house")
        Dim ln As New Loan
        ln.Name = "car"
        Loans.Add(ln)
        ' Add alone does not re-sort the list, so the new "car" ends up first only after this
        ' explicit sort.
        Loans.Sort(New LoanComparer)

        Assert.Same(ln, Loans(0))
        Assert.Equal({"car", "house"}, New Loans().Select(Function(l) l.Name))
    End Sub

    <Fact>
    Public Sub RenameLoan_IsSaved()
        Dim ln As Loan = AddLoan(New Loans, "car")
        ' No save call follows, so the test relies on setting Name to write the change through.
        ln.Name = "van"

        Assert.Equal("van", New Loans().Single.Name)
    End Sub

    <Fact>
    Public Sub RemoveLoan_DeletesItAndItsEventRows()
        Dim Loans As New Loans
        Dim ln As Loan = AddLoan(Loans, "car",
                                 New Transaction With {.EventDate = #1/1/2021#, .Value = 1000},
                                 New RateChange With {.EventDate = #1/1/2021#, .NewRate = 0.05})
        AddLoan(Loans, "house", New Transaction With {.EventDate = #1/1/2021#, .Value = 5000})
        ' The "house" transaction must survive, which gives the counts of 1 and 0 below. Only the
        ' removed loan's events go.
        Loans.Remove(ln)

        Assert.Equal("house", New Loans().Single.Name)
        ' SQLite returns Count(*) as a 64-bit integer, which is why the result is compared as a
        ' Long.
        Assert.Equal(1L, CLng(New SqlCeCommand("Select Count(*) From [Transaction]", Conn).ExecuteScalar))
        Assert.Equal(0L, CLng(New SqlCeCommand("Select Count(*) From RateChange", Conn).ExecuteScalar))
    End Sub

    <Fact>
    Public Sub AddTransactionAndRateChange_AreSavedInDateOrder()
        Dim ln As Loan = AddLoan(New Loans, "car", New Transaction With {.EventDate = #3/1/2021#, .Value = 1000})
        Dim Payment As New Transaction With {.EventDate = #5/1/2021#, .Value = -200}
        ln.Events.Add(Payment)
        ln.SortEvents()
        Dim Rate As New RateChange With {.EventDate = #2/1/2021#, .NewRate = 0.07}
        ln.Events.Add(Rate)
        ln.SortEvents()

        ' What each saved row holds is read back by the start test.
        Assert.Equal({Rate, ln.Events(1), Payment}, ln.Events)
        Assert.Equal(3, New Loans().Single.Events.Count)
    End Sub

    <Fact>
    Public Sub RemoveEvent_DeletesItsRow()
        Dim Payment As New Transaction With {.EventDate = #3/1/2021#, .Value = 1000}
        Dim ln As Loan = AddLoan(New Loans, "car", Payment, New RateChange With {.EventDate = #1/1/2021#, .NewRate = 0.05})
        ' Taking the event out of the list must be enough to delete its row.
        ln.Events.Remove(Payment)

        Assert.IsType(Of RateChange)(New Loans().Single.Events.Single)
    End Sub

    <Fact>
    Public Sub CalculateValueAt_CompoundsEachBalanceAtTheRateInForce()
        ' 1000 grows 10% through 2021 to 1100. The 20% of 2022-01-01 applies only from that date:
        ' 1100 grows to 1320 through 2022, less 100 is 1220, which grows to 1464 through 2023.
        Dim ln As Loan = AddLoan(New Loans, "car",
                                 New RateChange With {.EventDate = #1/1/2020#, .NewRate = 0.1},
                                 New Transaction With {.EventDate = #1/1/2021#, .Value = 1000},
                                 New RateChange With {.EventDate = #1/1/2022#, .NewRate = 0.2},
                                 New Transaction With {.EventDate = #1/1/2023#, .Value = -100})
        Dim Value As Single, Rate As Single
        ln.CalculateValueAt(#1/1/2024#, Value, Rate)

        ' The value is checked to one decimal place, since Single arithmetic will not land exactly
        ' on 1464.
        Assert.Equal(1464, Value, 1)
        Assert.Equal(0.2F, Rate)
    End Sub

    <Fact>
    Public Sub CalculateValueAt_LeavesOutEventsOnOrAfterTheValueDate()
        Dim ln As Loan = AddLoan(New Loans, "car",
                                 New Transaction With {.EventDate = #1/1/2021#, .Value = 1000},
                                 New Transaction With {.EventDate = #1/1/2022#, .Value = 500})
        Dim Value As Single, Rate As Single

        ' With no earlier event, both come back as 0.
        ln.CalculateValueAt(#1/1/2021#, Value, Rate)
        ' The only dated event falls on the value date, so nothing counts. The value and the rate
        ' both stay 0.
        Assert.Equal((0F, 0F), (Value, Rate))
        ' Only the 1000 lies before this date. No rate change exists, so it grows at 0 and comes
        ' back unchanged as 1000.
        ln.CalculateValueAt(#1/1/2022#, Value, Rate)
        Assert.Equal(1000.0F, Value)
    End Sub

    <Fact>
    Public Sub MonthsRemaining_SolvesTheAnnuityForTheMonthlyPayment()
        ' 12.682503% a year is 1% a month, and at noon of the events' day no interest has grown:
        ' 1000 at 100 a month takes -ln(1 - 1000 * 0.01 / 100) / ln(1.01) = 10.5886 months.
        Dim ln As Loan = AddLoan(New Loans, "car",
                                 New RateChange With {.EventDate = #1/1/2021#, .NewRate = 0.12682503},
                                 New Transaction With {.EventDate = #1/1/2021#, .Value = 1000})

        ' The precision of 3 compares 10.5886 to three decimal places.
        Assert.Equal(10.5886, ln.MonthsRemaining(100, #1/1/2021 12:00:00 PM#), 3)
    End Sub

    <Fact>
    Public Sub AutoSort_SortsOnlyAfterEverySubscriberHasTheChange()
        ' True turns on sorting after each change, which the test name relies on.
        Dim Numbers As New SortableObservableCollection(Of Integer)(True) From {2}
        Dim Added As Integer
        ' The handler reads the item at the index it was given. The 1 is added at index 1, so if
        ' sorting came first, index 1 would already hold 2. Seeing 1 there shows that sorting
        ' waits for the subscribers.
        AddHandler Numbers.CollectionChanged, Sub(sender, e) If e.Action = Specialized.NotifyCollectionChangedAction.Add Then Added = Numbers(e.NewStartingIndex)
        Numbers.Add(1)

        Assert.Equal(1, Added)
        Assert.Equal({1, 2}, Numbers)
    End Sub

    <Fact>
    Public Sub RateConverter_ConvertsBetweenNominalAndEffective()
        ' 12% nominal compounded monthly is 1.01 ^ 12 - 1 = 12.6825% effective.
        Assert.Equal(0.126825, Loan.EffectiveFromNominal(0.12, 12), 5)
        ' This runs the example above in reverse: 12.6825% effective over 12 periods gives back
        ' 12% nominal.
        Assert.Equal(0.12, Loan.NominalFromEffective(0.126825, 12), 5)
    End Sub
End Class
