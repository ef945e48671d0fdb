Option Strict On
Option Explicit On

' Stand-in for the maker's NnsTextBox control (not to be had here): a TextBox that takes typed
' characters only up to a number of Shift_JIS bytes.
Namespace NnsTextBox
    Public Class NnsTextBox
        Inherits TextBox

        Private Shared ReadOnly Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

        ''' <summary>Most Shift_JIS bytes the user may type into the box; 0 takes any number.</summary>
        Public Property MaxByte As Integer

        ''' <summary>Refuses a typed character that would take the text over MaxByte bytes.</summary>
        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            If MaxByte > 0 AndAlso Not Char.IsControl(e.KeyChar) AndAlso
                Shift_JIS.GetByteCount(Text) - Shift_JIS.GetByteCount(SelectedText) + Shift_JIS.GetByteCount(e.KeyChar.ToString) > MaxByte Then
                e.Handled = True
            End If
            MyBase.OnKeyPress(e)
        End Sub
    End Class
End Namespace
