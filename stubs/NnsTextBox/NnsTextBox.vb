' SHELL (issue "Range entry screen" fills it): stand-in for the maker's NnsTextBox control.
Namespace NnsTextBox
    Public Class NnsTextBox
        Inherits TextBox
    End Class
End Namespace
