' SHELL (issue "Report output" fills it): stand-in for the DataDynamics.ActiveReports engine.
Namespace DataDynamics.ActiveReports
    Public Enum SummaryRunning
        None
        Group
        All
    End Enum
    Public Class ARControl
        Public Property Text As String
        Public Property Visible As Boolean = True
        Public Property Left As Single
    End Class
    Public Class Label
        Inherits ARControl
    End Class
    Public Class TextBox
        Inherits ARControl
        Public Property SummaryRunning As SummaryRunning
    End Class
    Public Class Line
        Inherits ARControl
    End Class
    Public Class Section
        Public Property Visible As Boolean = True
        Public Property BackColor As Color
        Public ReadOnly Property Controls As New List(Of ARControl)
        Public Event Format As EventHandler
        Public Event BeforePrint As EventHandler
        Public Sub AddBookmark(ByVal text As String)
        End Sub
    End Class
    Public Class PageHeader
        Inherits Section
    End Class
    Public Class PageFooter
        Inherits Section
    End Class
    Public Class GroupHeader
        Inherits Section
    End Class
    Public Class GroupFooter
        Inherits Section
    End Class
    Public Class Detail
        Inherits Section
    End Class
    Public Class Field
        Public Property Value As Object
    End Class
    Public Class FieldCollection
        Private ReadOnly mdic As New Dictionary(Of String, Field)
        Public Sub Add(ByVal name As String)
            If Not mdic.ContainsKey(name) Then mdic(name) = New Field
        End Sub
        Default Public ReadOnly Property Item(ByVal name As String) As Field
            Get
                Return mdic(name)
            End Get
        End Property
    End Class
    Public Class ActiveReport
        Public Class FetchEventArgs
            Inherits EventArgs
            Public Property EOF As Boolean
        End Class
        Public Delegate Sub FetchEventHandler(ByVal sender As Object, ByVal eArgs As FetchEventArgs)
        Public ReadOnly Property Fields As New FieldCollection
        Public ReadOnly Property Sections As New Dictionary(Of String, Section)
        Public Event DataInitialize As EventHandler
        Public Event FetchData As FetchEventHandler
        Public Sub LoadLayout(ByVal type As Type, ByVal resourceName As String)
        End Sub
    End Class
End Namespace
Namespace DataDynamics.ActiveReports.Document
    Public Class Document
    End Class
End Namespace
