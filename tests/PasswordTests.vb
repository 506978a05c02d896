Imports isop41

' The job of isop41: its password window.
Module PasswordTests
    Public Sub StartRefusesWrongOrEmptyPassword()
        StartsWindow("isop41.exe", "^password")
        Dim f As New Form2()
        f.Show()
        ' Each attempt, wrong or empty, must bring exactly one request for the right password,
        ' leave the window shown with its box emptied, and write no passwd file in the working
        ' directory.
        For Each password In {"wrong", ""}
            Find(Of TextBox)(f, "TextBox1").Text = password
            Answering(Sub() Find(Of Button)(f, "Button1").PerformClick())
            Check(Seen.SequenceEqual({"正しいパスワードを入力して下さい"}), String.Join(" | ", Seen))
            Check(Find(Of TextBox)(f, "TextBox1").Text = "" AndAlso f.Visible, "the box is not cleared or the window closed")
            Check(Not File.Exists("passwd"), "a passwd file was written")
        Next
    End Sub
End Module
