''' <summary>
''' The licence entry form: the serial number and licence key the user was given. OK stores them
''' for tmp, with a full licence number whose next test date is today, so the next check
''' validates the key and tests the licence online; Cancel stores nothing.
''' </summary>
Public Class license

    Public tmp As cLicence

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim idt As String = ""
        Dim sDt As String = ""
        Dim Key As String = Replace(Trim(licKey.Text), "-", "")
        tmp.SerialNumber = Trim(serNo.Text)
        tmp.GetDatesFromSerial(tmp.SerialNumber, idt, sDt)
        tmp.LicenseNumber = Key
        tmp.PinNo = Mid(Key, 11, 5)
        tmp.LD = sDt
        tmp.WriteSerialNoToINI()
        tmp.SetupLic(Key, PackDate(tmp.PinNo, Format(Now.Date, "yyyy-MM-dd")), Mid(Replace(tmp.SerialNumber, "-", ""), 21))
        tmp.WriteLicenseFile()
        Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Close()
    End Sub

End Class
