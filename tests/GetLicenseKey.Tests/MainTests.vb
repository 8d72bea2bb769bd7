''' <summary>
''' These tests drive the Main form. Two of them open it in-process, check that the request key
''' shown in TextBox1 matches License.txt and decrypts to the machine's identifiers, and check that
''' Button1 copies the key to the clipboard. The third runs the built exe under mono and presses its
''' focused button through xdotool, expecting a clean exit. The in-process tests pump messages after
''' closing the form, so the third one finds the child process's window only.
''' </summary>
Public Class MainTests

    <Fact>
    Public Sub LoadMakesAndSavesTheRequestKey()
        Using form As New Main()
            form.Show()
            Dim key As String = form.Controls("TextBox1").Text
            Assert.Equal(key, File.ReadAllLines("License.txt")(0))

            Dim des As Object = GetType(Main).GetField("DES", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)
            ' The key's first and last characters lie outside the encrypted part, so only the
            ' middle goes to the form's private DES object, which is read by reflection and called
            ' late-bound.
            Dim plain As String = des.Decrypt(key.Substring(1, key.Length - 2))
            Assert.Equal(key(0), plain(0))
            Assert.Equal(key(key.Length - 1), plain(plain.Length - 1))
            ' Inside its outer characters, the plain text holds six comma-separated fields:
            ' 11-character ones at both ends, with the volume, board, Windows and MAC values
            ' between them.
            Dim fields() As String = plain.Substring(1, plain.Length - 2).Split(","c)
            Dim board, windows, mac As String
            Dim volume As String = New ZoneDial_Licensing().GetVolumeSerialNumber(board, windows, mac)
            Assert.Equal({11, 11}, {fields(0).Length, fields(5).Length})
            ' Concatenating with "" turns a board value left as Nothing into the empty string that
            ' Split gives for an empty field.
            Assert.Equal({volume, "" & board, windows, mac}, {fields(1), fields(2), fields(3), fields(4)})

            Assert.Contains(New FileInfo("License.txt").FullName, form.Controls("TextBox2").Text)
        End Using
        Application.DoEvents() ' takes the closed window off the display, so DoneEndsTheProgram finds only the program's
    End Sub

    <Fact>
    Public Sub CopyPutsTheKeyOnTheClipboard()
        Using form As New Main()
            form.Show()
            CType(form.Controls("Button1"), Button).PerformClick()
            Assert.Equal(form.Controls("TextBox1").Text, Clipboard.GetText())
        End Using
        Application.DoEvents() ' takes the closed window off the display, so DoneEndsTheProgram finds only the program's
    End Sub

    <Fact>
    Public Sub DoneEndsTheProgram()
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GetLicenseKey.exe")
        ' Using the temp folder as the working directory keeps the License.txt written on load out
        ' of the test folder.
        Using program As Process = Process.Start(New ProcessStartInfo("mono", """" & exe & """") With {.UseShellExecute = False, .WorkingDirectory = Path.GetTempPath()})
            Try
                ' btnDone is first in the tab order, so it holds the focus when the window opens.
                Process.Start("xdotool", "search --sync --onlyvisible --name ""Advanced Scheduler Licensing Tool"" windowfocus --sync %1 key space").WaitForExit(30000)
                ' Both waits stop after 30 seconds, and the Finally kills a program that is still
                ' running.
                Assert.True(program.WaitForExit(30000))
                Assert.Equal(0, program.ExitCode)
            Finally
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
    End Sub

End Class
