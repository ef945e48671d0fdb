Option Strict On
Option Explicit On

' SHELL (issue "Report output" fills it): the print form.
Public Class mFrmRptPrint
    Inherits Form
End Class
