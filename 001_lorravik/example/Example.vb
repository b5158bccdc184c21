' Example: asks the library's licence client and update client, and prints what came back.
' Arguments: user password app-code download-folder
Imports System.IO
Imports lorravik

Module Example
    Sub Main(args As String())
        ' Each argument falls back on its own default, so running with only a user and a password
        ' still uses app code ALPHA01 and a folder under the temp path.
        Dim user As String = If(args.Length > 0, args(0), "demo.user")
        Dim password As String = If(args.Length > 1, args(1), "demo.pass")
        Dim appCode As String = If(args.Length > 2, args(2), "ALPHA01")
        Dim folder As String = If(args.Length > 3, args(3), Path.Combine(Path.GetTempPath(), "lorravik-example"))

        ' In the library tests, False as the last argument makes the constructor open a dialog
        ' holding the server's answer.
        Dim licence As New services(user, password, appCode, True)
        Dim details As services.UserLicense = licence.ReturnLicenseDetails()
        Console.WriteLine("Licence: gotLicense=" & details.gotLicense & ", isTrial=" & details.isTrial & ", isExpired=" & details.isExpired)
        ' strMessages is read through the type, so it holds the answer to the latest call of any
        ' instance.
        Console.WriteLine("Messages: " & services.strMessages)
        ' The concatenation is evaluated left to right, so ActivateTrial runs before strMessages
        ' is read, and the second read shows the trial's answer rather than the licence check's.
        Console.WriteLine("ActivateTrial: " & licence.ActivateTrial() & " (" & services.strMessages & ")")
        Console.WriteLine("CloseLicenseSession: " & licence.CloseLicenseSession())

        Dim update As New CumulusUpdate(appCode)
        Console.WriteLine("Newest version: " & update.returnCurrentWebVersion())
        ' CreateDirectory does nothing if the folder already exists, so a folder passed as an
        ' argument may hold earlier downloads.
        Directory.CreateDirectory(folder)
        Console.WriteLine("downloadUpdate: " & update.downloadUpdate(folder))
    End Sub
End Module
