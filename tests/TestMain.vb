
' Runs the tests of this assembly on the main thread (the program's forms need it under Mono), so
' this exe is also the entry assembly and the program's start-up folder is the test folder. Takes
' NUnit's <Test>, <SetUp> and <TearDown>; an argument runs only the tests whose full name matches
' it (a regular expression). Prints each result and the closing line "N passed, N failed"; the exit
' code is the number of failures.
Public Module TestMain
    <STAThread>
    Public Function Main(ByVal args() As String) As Integer
        Dim passed, failed As Integer
        For Each t As Type In GetType(TestMain).Assembly.GetTypes.OrderBy(Function(x) x.FullName)
            Dim tests = t.GetMethods.Where(Function(m) m.IsDefined(GetType(TestAttribute))).OrderBy(Function(m) m.Name)
            For Each m As MethodInfo In tests
                Dim name As String = t.FullName & "." & m.Name
                If args.Length > 0 AndAlso Not Text.RegularExpressions.Regex.IsMatch(name, args(0)) Then Continue For
                Dim obj As Object = Activator.CreateInstance(t)
                Try
                    Try
                        Invoke(obj, GetType(SetUpAttribute))
                        m.Invoke(obj, Nothing)
                    Finally
                        Invoke(obj, GetType(TearDownAttribute))
                    End Try
                    passed += 1
                    Console.WriteLine("Passed: " & name)
                Catch ex As Exception
                    failed += 1
                    Dim inner As Exception = If(TypeOf ex Is TargetInvocationException, ex.InnerException, ex)
                    Console.WriteLine("Failed: " & name & vbLf & inner.ToString)
                End Try
            Next
        Next
        Console.WriteLine($"{passed} passed, {failed} failed")
        Return failed
    End Function

    Private Sub Invoke(ByVal obj As Object, ByVal attr As Type)
        For Each m As MethodInfo In obj.GetType.GetMethods.Where(Function(x) x.IsDefined(attr))
            m.Invoke(obj, Nothing)
        Next
    End Sub
End Module
