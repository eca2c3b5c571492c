''' <summary>
''' Runs the trial check once for a product whose P3 is the first argument ("Example" without one)
''' and prints what it says.
''' </summary>
Module Program
    Sub Main(ByVal args As String())
        Dim check As New SN_Check2008_online.SNCheck2008_online()
        check.SetFriendlyName = "Job-1 Example"
        check.SetProductID = "Job1S"
        check.SetP3 = If(args.Length > 0, args(0), "Example")
        check.SetPurchaseURL = "www.vendor.example/Job1"
        check.SetLengthOfTrialInDays = 30
        Console.WriteLine("CheckSN: " & check.CheckSN().ToString())
        Console.WriteLine(check.GetErrorMessage)
        Console.WriteLine("MAC address: " & check.LocalMACAddress())
    End Sub
End Module
