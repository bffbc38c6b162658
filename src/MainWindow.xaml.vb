' Drives the loan window, where the user adds, renames and removes loans and their events. For the
' chosen loan it shows the value and rate on a picked date, and how many months a given monthly
' payment needs. The selection in the loan combo decides which loan's events the list shows. Any
' change to the loan, the date, the payment text or the events reruns CalculateValueAt and
' CalculateMonthlyVal, which clear their text boxes when there is no loan or input to work from.
Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Tells frmAddEvent.AddEvent which kind of event to create.
''' </summary>
Public Enum LoanEventType As Byte
    Transaction
    RateChange
End Enum

Class MainWindow
    Private mLoans As Loans = New Loans

    Public Sub New()
        InitializeComponent()
        ' The combo binds to this collection, so loans added or removed here appear in it.
        cboLoan.DataContext = mLoans
        ' Defaulting to today lets a value show as soon as a loan is chosen.
        dpValueAt.SelectedDate = Now()
    End Sub

    Private Sub btnLoanAdd_Click(sender As Object, e As RoutedEventArgs)
        Dim strName As String = InputBox("Please enter the name for the new loan:", "New Loan", "New Loan")
        strName = Trim(strName)

        If strName <> "" Then
            Dim ln As New Loan
            ln.Name = strName

            mLoans.Add(ln)
            ' Re-sorting by name after the append keeps the combo in name order. ln is still the
            ' same object after the sort, so selecting it raises SelectionChanged and loads its
            ' events.
            mLoans.Sort(New LoanComparer)

            cboLoan.SelectedItem = ln
        End If
    End Sub

    Private Sub btnLoanRemove_Click(sender As Object, e As RoutedEventArgs)
        If cboLoan.SelectedItem Is Nothing Then Exit Sub
        Dim ln As Loan = cboLoan.SelectedItem

        ' DefaultButton2 makes No the default answer, so pressing Enter keeps the loan.
        If MsgBox("Are you sure you want to delete this loan?", MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            mLoans.Remove(ln)
        End If
    End Sub

    Private Sub btnLoanEdit_Click(sender As Object, e As RoutedEventArgs)
        If cboLoan.SelectedItem Is Nothing Then Exit Sub
        Dim ln As Loan = cboLoan.SelectedItem

        Dim strName As String = InputBox("Please enter the new name for the loan:", "Rename Loan", ln.Name)
        strName = Trim(strName)

        ' An empty or cancelled entry keeps the old name.
        If strName <> "" Then ln.Name = strName
    End Sub

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        'enforce a selection
        If cboLoan.Items.Count <> 0 Then cboLoan.SelectedIndex = 0
    End Sub

    Private Sub cboLoan_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        'update the displayed events
        If cboLoan.SelectedItem Is Nothing Then
            lstEvent.DataContext = Nothing
        Else
            ' Binds the event list to the chosen loan's events; with no loan the list is cleared.
            lstEvent.DataContext = CType(cboLoan.SelectedItem, Loan).Events
        End If

        CalculateValueAt()
        CalculateMonthlyVal()
    End Sub

    Private Sub dpValueAt_SelectedDateChanged(sender As Object, e As SelectionChangedEventArgs)
        CalculateValueAt()
    End Sub

    Private Sub CalculateValueAt()
        If cboLoan.SelectedItem Is Nothing OrElse dpValueAt.SelectedDate Is Nothing Then
            txtValueAt.Text = ""
            txtRateAt.Text = ""
            Exit Sub
        End If

        Dim ln As Loan = cboLoan.SelectedItem

        Dim sngRate As Single, sngVal As Single
        ln.CalculateValueAt(dpValueAt.SelectedDate, sngVal, sngRate)
        txtValueAt.Text = Format(sngVal, "n")
        ' A rate of 0.05 shows as "(@ 5%)".
        txtRateAt.Text = "(@ " & (sngRate * 100) & "%)"
    End Sub

    Private Sub CalculateMonthlyVal()
        If cboLoan.SelectedItem Is Nothing Then
            txtMonths.Text = ""
            Exit Sub
        End If

        Dim ln As Loan = cboLoan.SelectedItem

        ' IsNumeric screens the text before it reaches MonthsRemaining, so an empty box only
        ' clears the result.
        If IsNumeric(txtMonthlyVal.Text) = False Then
            txtMonths.Text = ""
        Else
            txtMonths.Text = ln.MonthsRemaining(txtMonthlyVal.Text, Now())
        End If
    End Sub

    Private Sub txtMonthlyVal_TextChanged(sender As Object, e As TextChangedEventArgs)
        CalculateMonthlyVal()
    End Sub

    Private Sub btnEventAdd_Click(sender As Object, e As RoutedEventArgs)
        If cboLoan.SelectedItem Is Nothing Then Exit Sub
        Dim ln As Loan = cboLoan.SelectedItem

        ' Both add buttons share this handler, and the clicked button picks the event type. A
        ' Nothing result adds nothing.
        Dim ev As LoanEvent = frmAddEvent.AddEvent(IIf(sender Is btnTransactionAdd, LoanEventType.Transaction, LoanEventType.RateChange))
        If ev IsNot Nothing Then
            ln.Events.Add(ev)
            ' The events are re-sorted after the append, then both figures are recomputed because
            ' the new event can change them.
            ln.SortEvents()
            CalculateValueAt()
            CalculateMonthlyVal()
        End If
    End Sub

    Private Sub btnEventRemove_Click(sender As Object, e As RoutedEventArgs)
        If lstEvent.SelectedItem Is Nothing Then Exit Sub
        Dim ln As Loan = cboLoan.SelectedItem

        If MsgBox("Are you sure you want to delete this event?", MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            ln.Events.Remove(lstEvent.SelectedItem)
            CalculateValueAt()
            CalculateMonthlyVal()
        End If
    End Sub

    Private Sub btnRateConverter_Click(sender As Object, e As RoutedEventArgs)
        Dim frm As New frmRateConverter
        frm.Show()
    End Sub
End Class
