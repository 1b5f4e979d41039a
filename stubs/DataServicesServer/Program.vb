''' <summary>
''' Stand-in for the data-services server: loads the seed data shipped beside it, starts the services
''' on the base address given as the first argument (else the BaseAddress setting) and serves until the
''' process is stopped.
''' </summary>
Public Module Program

    Public Sub Main(args As String())
        Dim baseAddress As New Uri(If(args.FirstOrDefault(), ConfigurationManager.AppSettings("BaseAddress")))
        Seed.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SeedData.xml"))
        Using host As New DataServicesHost(baseAddress)
            Console.WriteLine("Data services listening at " & baseAddress.ToString())
            Threading.Thread.Sleep(Threading.Timeout.Infinite)
        End Using
    End Sub

End Module
