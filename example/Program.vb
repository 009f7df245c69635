' A short calling program: saves and reads a Premium 2023 server list, checks the licence and
' tries to register the product key given on the command line.
Module Program
    Sub Main(ByVal Args() As String)
        Dim ServSet As New clServerSet(clServerSet.ObberenApplication.Premium2023)
        ServSet.Add(New clServerSetDT With {.ServerName = "Office", .ServerLocation = "OFFICE-PC\SQLEXPRESS", .UserName = "sa", .Password = "secret"})
        ServSet.Add(New clServerSetDT With {.ServerName = "Branch", .ServerLocation = "BRANCH-PC", .Port = 1500, .ActiveServer = True})
        ServSet.SaveSettings()

        Dim Active As clServerSetDT = New clServerSet(clServerSet.ObberenApplication.Premium2023).ActiveServer
        Console.WriteLine("Active server: " & Active.ServerName & " at " & Active.ServerLocation & Active.PortString)

        Dim ProdSet As New clProdSet(clProdSet.ObberenApplication.Premium2023)
        Console.WriteLine("Licence valid: " & ProdSet.CheckActivationValid("DISK-1") & " (" & PL_RegisteredCompanyName & ")")
        Try
            ProdSet.uPerformRegistration(False, Args(0), "DISK-1", "1.0")
            Console.WriteLine("Registered.")
        Catch ex As SoftwareActivationException
            Console.WriteLine("Registration refused: " & ex.Message)
        End Try
    End Sub
End Module
