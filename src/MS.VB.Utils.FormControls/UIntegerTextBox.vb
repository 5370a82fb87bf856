' A text box that accepts only digits and backspace as typed keys, reads and writes its text as an
' Integer, and shades its background by whether it can be edited. The key filter and the
' enabled-change handler apply the same colour rule.
Imports System
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing
Imports System.Globalization

Public Class UIntegerTextBox
    Inherits TextBox


    Public Overridable Property Value() As Integer
        Get
            ' Empty text, or a number beyond the Integer range, reads 0; invariant culture reads
            ' the digits the same everywhere.
            Dim number As Integer
            Integer.TryParse(MyBase.Text, NumberStyles.Integer, CultureInfo.InvariantCulture, number)
            Return number
        End Get
        Set(ByVal value As Integer)
            Try
                ' A negative value is written with its minus sign, since only typed keys are
                ' filtered.
                MyBase.Text = value.ToString(CultureInfo.InvariantCulture)
            Catch ex As Exception
            End Try
        End Set
    End Property


    Private Sub UIntegerTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' No ReadOnly change is handled here, so the colour is also refreshed on each keypress.
        If Me.Enabled = True AndAlso Me.ReadOnly = False Then
            Me.BackColor = SystemColors.Window
        Else
            Me.BackColor = SystemColors.Control
        End If

        ' Any other character except backspace is marked handled, so the box never inserts it.
        If e.KeyChar < "0"c OrElse e.KeyChar > "9"c Then
            If e.KeyChar <> vbBack Then
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub UIntegerTextBox_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.EnabledChanged
        If Me.Enabled = True AndAlso Me.ReadOnly = False Then
            Me.BackColor = SystemColors.Window
        Else
            Me.BackColor = SystemColors.Control
        End If
    End Sub

End Class
