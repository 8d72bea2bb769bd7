Option Strict On
Option Explicit On
Imports System.IO

Public Class Main
    Private ReadOnly Key() As Byte = {CByte("&H01"), CByte("&H02"), CByte("&H03"), CByte("&H04"), CByte("&H05"), CByte("&H06"), CByte("&H07"), CByte("&H08"), CByte("&H09"), CByte("&H0A"), CByte("&H0B"), CByte("&H0C"), CByte("&H0D"), CByte("&H0E"), CByte("&H0F"), CByte("&H10"), CByte("&H11"), CByte("&H12"), CByte("&H13"), CByte("&H14"), CByte("&H15"), CByte("&H16"), CByte("&H17"), CByte("&H18")}
    Private ReadOnly IV() As Byte = {CByte("&H00"), CByte("&H00"), CByte("&H00"), CByte("&H00"), CByte("&H00"), CByte("&H00"), CByte("&H00"), CByte("&H00")}
    Dim DES As New cTripleDES(Key, IV)
    Dim ZDL As New ZoneDial_Licensing

    Private Sub Main_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim LicenseKeyBoolean As Boolean = False
        Dim LicenseKeyStreamWriter As New StreamWriter("License.txt", LicenseKeyBoolean)
        Dim LicenseField1, LicenseField2, LicenseField3 As String
        Dim DriveSerialNumber As String = ZDL.GetVolumeSerialNumber(LicenseField1, LicenseField2, LicenseField3)
        Randomize()


        Dim First, Last As String
        First = ""
        Last = ""
        For Counter = 0 To 10
            Dim RandChar As String
            RandChar = (Chr(CInt(Int(63 * Rnd() + 43))))

            If RandChar = "," Then
                RandChar = "A"


            End If
            First = First & RandChar

            RandChar = (Chr(CInt(Int(63 * Rnd() + 43))))

            If RandChar = "," Then
                RandChar = "B"
            End If
            Last = Last & RandChar

        Next

        Dim PlainText As String = First & "," & DriveSerialNumber & "," & LicenseField1 & "," & LicenseField2 & "," & LicenseField3 & "," & Last
        First = (Chr(CInt(Int(63 * Rnd() + 43))))
        Last = (Chr(CInt(Int(63 * Rnd() + 43))))
        Dim LicenseKey As String = (First) & DES.Encrypt((First) & PlainText & (Last)) & (Last)

        LicenseKeyStreamWriter.WriteLine(LicenseKey)
        LicenseKeyStreamWriter.Close()

        Dim file As New FileInfo("License.txt")

        TextBox1.Text = LicenseKey
        TextBox2.Text = "To obtain a license either paste the key above into an email and send to support@dorroto.com, or email the file " & file.FullName & " to support@dorroto.com as an attachment"
        MyBase.Show()

    End Sub

    Private Sub Button1_Click_1(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        If Not TextBox1.Text = "" Then
            Clipboard.SetDataObject(TextBox1.Text)

        Else
            MsgBox("No text to copy to clipboard")

        End If
    End Sub

    Private Sub btnDone_Click(sender As System.Object, e As System.EventArgs) Handles btnDone.Click
        End
    End Sub
End Class
