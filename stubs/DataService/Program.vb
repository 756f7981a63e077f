' Stand-in for the host of the data service behind IxrinixService.Service1Client: a ServiceHost with a
' BasicHttpBinding endpoint at the Address in App.config (127.0.0.1), running until the process is stopped.
Module Program

    Sub Main()
        Dim binding As New BasicHttpBinding() With {.MaxReceivedMessageSize = Integer.MaxValue}
        binding.ReaderQuotas = Xml.XmlDictionaryReaderQuotas.Max
        Dim host As New ServiceHost(GetType(Service), New Uri(ConfigurationManager.AppSettings("Address")))
        host.AddServiceEndpoint(GetType(IService1), binding, "")
        host.Open()
        Console.WriteLine("Data service listening at " & ConfigurationManager.AppSettings("Address"))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

End Module
