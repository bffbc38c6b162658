' Shows a modal dialog that collects a dated loan event, either a transaction value or a new
' interest rate, and returns it as a LoanEvent. AddEvent builds the form, relabels it for the
' chosen kind, and reads the fields only after the OK handler has validated them and set
' DialogResult.
Imports System.Windows

Public Class frmAddEvent
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        dp.SelectedDate = Now()
    End Sub

    ''' <summary>
    ''' The dialog closes only when the value is numeric and a date is picked. Otherwise it
    ''' stays open for correction.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs)
        If Not IsNumeric(txtEvent.Text) Then
            MsgBox("Please enter a numerical value.", MsgBoxStyle.Critical)
        ElseIf dp.SelectedDate Is Nothing Then
            MsgBox("Please pick a date.", MsgBoxStyle.Critical)
        Else
            Me.DialogResult = True
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = False
    End Sub

    ''' <summary>
    ''' Returns Nothing when the user cancels or closes the window.
    ''' </summary>
    Public Shared Function AddEvent(Type As LoanEventType) As LoanEvent
        Dim frm As New frmAddEvent
        Dim Transaction As Transaction
        Dim RateChange As RateChange

        ' Any type other than Transaction falls through to the rate-change branch.
        If Type = LoanEventType.Transaction Then
            frm.lblEvent.Text = "Value:"
            frm.Title = "Add Transaction"

            If frm.ShowDialog = True Then
                Transaction = New Transaction
                Transaction.EventDate = frm.dp.SelectedDate
                Transaction.Value = frm.txtEvent.Text
                Transaction.Notes = frm.txtNotes.Text

                Return Transaction
            End If
        Else
            frm.lblEvent.Text = "New Rate (%):"
            frm.Title = "Add Rate Change"

            If frm.ShowDialog = True Then
                RateChange = New RateChange
                RateChange.EventDate = frm.dp.SelectedDate
                ' The rate is typed as a percentage and stored as a fraction, so entering 5 stores
                ' 0.05.
                RateChange.NewRate = frm.txtEvent.Text / 100
                RateChange.Notes = frm.txtNotes.Text

                Return RateChange
            End If
        End If
        Return Nothing
    End Function
End Class
