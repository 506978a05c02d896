''' <summary>
''' Compares the typed text with a fixed password; a match saves it to the passwd file and closes
''' the form, while a mismatch clears the box.
''' </summary>
Public Class Form2
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim pass As String
        pass = "isop4"


        If TextBox1.Text = pass Then
            MessageBox.Show("認証しました", "確認")
            ' Output mode replaces any earlier passwd content, and Write stores the text in double
            ' quotes.
            FileOpen(1, "passwd", OpenMode.Output)
            Write(1, TextBox1.Text)
            FileClose(1)

            Me.Close()

        Else
            MessageBox.Show("正しいパスワードを入力して下さい", "エラー")
            TextBox1.Text = ""
            TextBox1.Focus()
        End If

    End Sub
End Class
