Imports System.Reflection

' Drives the forms as a user does: menu clicks, modal dialogs answered, real X mouse events.
Module Ui
    ''' <summary>The text of each dialog answered during the last Answering call, in order.</summary>
    Public Seen As New List(Of String)
    Private ReadOnly answers As New Queue(Of Action(Of Form))
    Private ReadOnly handled As New HashSet(Of Form)
    Private misfit As String
    Private WithEvents DialogTimer As New Timer With {.Interval = 50}

    ''' <summary>
    ''' Runs action while a timer answers each modal dialog it opens: with the next of replies, or,
    ''' once they are used up, with the dialog's first button.
    ''' </summary>
    Sub Answering(action As Action, ParamArray replies As Action(Of Form)())
        Seen.Clear()
        answers.Clear()
        misfit = Nothing
        For Each r In replies
            answers.Enqueue(r)
        Next
        DialogTimer.Start()
        Try
            action()
            Pump(Function() answers.Count = 0 AndAlso Not OpenDialogs().Any(), 10000)
            Pump(200)
        Finally
            DialogTimer.Stop()
        End Try
        Check(misfit Is Nothing, misfit)
        Check(answers.Count = 0, "dialogs never shown: " & answers.Count & "; seen: " & String.Join(" | ", Seen))
    End Sub

    Private Function OpenDialogs() As IEnumerable(Of Form)
        Return Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso f.Visible).ToList()
    End Function

    Private Sub DialogTimer_Tick(sender As Object, e As EventArgs) Handles DialogTimer.Tick
        For Each f In OpenDialogs()
            If handled.Add(f) Then
                ' Mono's message box paints its text itself and keeps it in this field.
                Dim field = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Seen.Add(If(field IsNot Nothing, CStr(field.GetValue(f)),
                            String.Join(" ", f.Controls.OfType(Of Label)().Select(Function(l) l.Text))))
                ' Answered after this tick, so that a dialog the answer opens gets ticks of its own. A
                ' dialog the answer does not fit is closed, and the test fails.
                Dim answer = If(answers.Count > 0, answers.Dequeue(), Sub(d As Form) d.Controls.OfType(Of Button)().First().PerformClick())
                f.BeginInvoke(Sub()
                                  Try
                                      answer(f)
                                  Catch ex As Exception
                                      misfit = "no answer fits """ & Seen.Last() & """"
                                      f.Close()
                                  End Try
                              End Sub)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>Presses the dialog's button that shows text.</summary>
    Function Press(text As String) As Action(Of Form)
        Return Sub(f) f.Controls.OfType(Of Button)().Single(Function(b) b.Text = text).PerformClick()
    End Function

    ''' <summary>Types value into an input box and presses OK.</summary>
    Function Type(value As String) As Action(Of Form)
        Return Sub(f)
                   f.Controls.OfType(Of TextBox)().Single().Text = value
                   Press("OK")(f)
               End Sub
    End Function

    ''' <summary>Enters path as the file name in an open or save dialog and presses its accept button.</summary>
    Function Choose(path As String) As Action(Of Form)
        Return Sub(f)
                   f.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle <> ComboBoxStyle.DropDownList).Text = path
                   f.AcceptButton.PerformClick()
               End Sub
    End Function

    Sub Pump(ms As Integer)
        Pump(Function() False, ms)
    End Sub

    ''' <summary>Handles window messages until done holds or ms have passed.</summary>
    Function Pump(done As Func(Of Boolean), ms As Integer) As Boolean
        Dim watch = Stopwatch.StartNew()
        While watch.ElapsedMilliseconds < ms
            Application.DoEvents()
            If done() Then Return True
            Threading.Thread.Sleep(10)
        End While
        Return done()
    End Function

    Sub Check(condition As Boolean, message As String)
        If Not condition Then Throw New Exception(message)
    End Sub

    Function Find(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True).Single(), T)
    End Function

    Function Item(form As Form, name As String) As ToolStripMenuItem
        Return Items(form.MainMenuStrip.Items).Single(Function(i) i.Name = name)
    End Function

    Private Function Items(list As ToolStripItemCollection) As IEnumerable(Of ToolStripMenuItem)
        Dim menus = list.OfType(Of ToolStripMenuItem)()
        Return menus.Concat(menus.SelectMany(Function(m) Items(m.DropDownItems)))
    End Function

    ''' <summary>Clicks a menu item, answering the dialogs it opens.</summary>
    Sub Click(form As Form, name As String, ParamArray replies As Action(Of Form)())
        Answering(Sub() Item(form, name).PerformClick(), replies)
    End Sub

    ''' <summary>Sends X input with xdotool, then handles the window messages it causes.</summary>
    Sub Xdo(ParamArray args As String())
        Using p = Process.Start(New ProcessStartInfo("xdotool", String.Join(" ", args)) With {.UseShellExecute = False})
            p.WaitForExit()
        End Using
        Pump(500)
    End Sub

    ''' <summary>
    ''' Starts the program exe of the test folder under Mono, checks that it opens a window whose
    ''' title matches the pattern, and ends it.
    ''' </summary>
    Sub StartsWindow(exe As String, pattern As String)
        Dim search As New ProcessStartInfo("xdotool", "search --name " & pattern) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(Application.StartupPath, exe) & """") With {.UseShellExecute = False})
            Try
                Check(Pump(Function()
                               Using xdotool = Process.Start(search)
                                   Return xdotool.StandardOutput.ReadToEnd().Trim() <> ""
                               End Using
                           End Function, 30000), exe & " opened no window " & pattern)
            Finally
                p.Kill()
            End Try
        End Using
    End Sub

    ''' <summary>Screen position of a point given in the control's client pixels.</summary>
    Function At(c As Control, x As Integer, y As Integer) As String
        Dim p = c.PointToScreen(New Point(x, y))
        Return p.X & " " & p.Y
    End Function

    ''' <summary>Drags with a mouse button from one client point of c to another.</summary>
    Sub Drag(c As Control, button As Integer, x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer)
        Xdo("mousemove", At(c, x1, y1), "mousedown", CStr(button), "mousemove", At(c, (x1 + x2) \ 2, (y1 + y2) \ 2),
            "mousemove", At(c, x2, y2), "mouseup", CStr(button))
    End Sub

    ''' <summary>What the control draws, as a bitmap.</summary>
    Function Shot(c As Control) As Bitmap
        Dim b As New Bitmap(c.Width, c.Height)
        c.DrawToBitmap(b, New Rectangle(0, 0, c.Width, c.Height))
        Return b
    End Function

    ''' <summary>The smallest rectangle holding every pixel of the bitmap that matches.</summary>
    Function Ink(b As Bitmap, Optional matches As Func(Of Color, Boolean) = Nothing) As Rectangle
        If matches Is Nothing Then matches = Function(c) c.R < 250 OrElse c.G < 250 OrElse c.B < 250
        Dim left = b.Width, top = b.Height, right = -1, bottom = -1
        For y = 0 To b.Height - 1
            For x = 0 To b.Width - 1
                If matches(b.GetPixel(x, y)) Then
                    left = Math.Min(left, x) : right = Math.Max(right, x)
                    top = Math.Min(top, y) : bottom = Math.Max(bottom, y)
                End If
            Next
        Next
        Return If(right < 0, Rectangle.Empty, Rectangle.FromLTRB(left, top, right + 1, bottom + 1))
    End Function
End Module
