Imports System.Reflection

' Runs every public Sub without parameters of the test modules on the UI thread and ends with "N passed, N failed".
Module Runner
    <STAThread>
    Function Main(args As String()) As Integer
        If args.Length > 0 Then Return GridTests.QuitChild(args(0) = "cut")
        ' An exception in an event handler fails the test that caused it instead of opening a dialog.
        Application.SetUnhandledExceptionMode(UnhandledExceptionMode.ThrowException)
        Dim passed = 0, failed = 0
        For Each t In {GetType(GridTests), GetType(PasswordTests)}
            For Each m In t.GetMethods(BindingFlags.Public Or BindingFlags.Static Or BindingFlags.DeclaredOnly)
                If m.ReturnType IsNot GetType(Void) OrElse m.GetParameters().Length > 0 Then Continue For
                Dim running = GridTests.Isop41Processes()
                Try
                    m.Invoke(Nothing, Nothing)
                    passed += 1
                    Console.WriteLine("PASS " & m.Name)
                Catch ex As TargetInvocationException
                    failed += 1
                    Console.WriteLine("FAIL " & m.Name & ": " & ex.InnerException.ToString())
                Finally
                    GridTests.EndIsop41(running)
                    For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                        f.Dispose()
                    Next
                End Try
            Next
        Next
        Console.WriteLine($"{passed} passed, {failed} failed")
        Return If(failed = 0, 0, 1)
    End Function
End Module
