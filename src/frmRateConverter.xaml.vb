' Converts between a nominal rate compounded a given number of times per year and its effective
' annual rate, both shown as percentages.
Imports System.Windows

Public Class frmRateConverter
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub btnEffective_Click(sender As Object, e As RoutedEventArgs)
        If Not IsNumeric(txtNominal.Text) Or Not IsNumeric(txtTimes.Text) Then
            ErrorMessage()
            Exit Sub
        End If

        ' Percent in, percent out: a nominal of 12 is passed to Loan as 0.12, and the fraction
        ' returned is scaled back by 100.
        txtAnnual.Text = Loan.EffectiveFromNominal(txtNominal.Text / 100, txtTimes.Text) * 100
    End Sub

    Private Sub btnNominal_Click(sender As Object, e As RoutedEventArgs)
        If Not IsNumeric(txtAnnual.Text) Or Not IsNumeric(txtTimes.Text) Then
            ErrorMessage()
            Exit Sub
        End If

        txtNominal.Text = Loan.NominalFromEffective(txtAnnual.Text / 100, txtTimes.Text) * 100
    End Sub

    Private Sub ErrorMessage()
        MsgBox("Incorrect/missing parameters.", MsgBoxStyle.Critical)
    End Sub
End Class
