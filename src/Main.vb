Option Strict On
Option Explicit On
Imports System.IO

Public Class Main
    Private ReadOnly Key() As Byte = {&H1, &H2, &H3, &H4, &H5, &H6, &H7, &H8, &H9, &HA, &HB, &HC, &HD, &HE, &HF, &H10, &H11, &H12, &H13, &H14, &H15, &H16, &H17, &H18}
    Private ReadOnly IV() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
    ''' <summary>
    ''' Field initializers run in declaration order, so Key and IV are set before this cipher object
    ''' is built from them.
    ''' </summary>
    Dim DES As New cTripleDES(Key, IV)
    Dim ZDL As New ZoneDial_Licensing

    Private Sub Main_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim LicenseKeyStreamWriter As New StreamWriter("License.txt", False)
        Dim MotherBoardKey, WindowsKey, MACAddress As String
        ' The returned drive serial and the three strings handed to this call become the middle
        ' fields of the plain text.
        Dim DriveSerialNumber As String = ZDL.GetVolumeSerialNumber(MotherBoardKey, WindowsKey, MACAddress)
        Randomize()


        Dim First, Last As String
        First = ""
        Last = ""
        ' Counter runs from 0 to 10, so First and Last each get 11 random characters.
        For Counter = 0 To 10
            Dim RandChar As String
            ' Rnd is below 1, so codes run from 43 to 105; for example, Rnd 0.02 gives Int(44.26)
            ' = 44, a comma.
            RandChar = Chr(CInt(Int(63 * Rnd() + 43)))

            ' A random comma would add an extra separator to the comma-joined plain text, so it is
            ' replaced.
            If RandChar = "," Then
                RandChar = "A"


            End If
            First = First & RandChar

            RandChar = Chr(CInt(Int(63 * Rnd() + 43)))

            If RandChar = "," Then
                RandChar = "B"
            End If
            Last = Last & RandChar

        Next

        ' This gives six comma-separated fields: random padding, drive serial, three system
        ' values, then random padding.
        Dim PlainText As String = First & "," & DriveSerialNumber & "," & MotherBoardKey & "," & WindowsKey & "," & MACAddress & "," & Last
        First = Chr(CInt(Int(63 * Rnd() + 43)))
        Last = Chr(CInt(Int(63 * Rnd() + 43)))
        ' One more random character sits both inside the encrypted text and unencrypted on each
        ' side of it.
        Dim LicenseKey As String = First & DES.Encrypt(First & PlainText & Last) & Last

        LicenseKeyStreamWriter.WriteLine(LicenseKey)
        LicenseKeyStreamWriter.Close()

        Dim file As New FileInfo("License.txt")

        TextBox1.Text = LicenseKey
        TextBox2.Text = "To obtain a license either paste the key above into an email and send to support@dorroto.com, or email the file " & file.FullName & " to support@dorroto.com as an attachment"
        MyBase.Show()

    End Sub

    Private Sub Button1_Click_1(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        ' An empty box shows a message and leaves the clipboard unchanged.
        If Not TextBox1.Text = "" Then
            Clipboard.SetDataObject(TextBox1.Text)

        Else
            MsgBox("No text to copy to clipboard")

        End If
    End Sub

    ''' <summary>
    ''' End stops the whole application, not only this form.
    ''' </summary>
    Private Sub btnDone_Click(sender As System.Object, e As System.EventArgs) Handles btnDone.Click
        End
    End Sub
End Class
