' Stand-in for the separate TaxBrowser program that ModThis.StartTaxBrowser starts with the
' invoice check request. It records the request it was started with in TaxBrowser.log beside it,
' then stays open a moment, as the browser does, for the caller's AppActivate.
Module TaxBrowser
    Sub Main(ByVal args As String())
        IO.File.AppendAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TaxBrowser.log"), String.Join(" ", args) & vbLf)
        Threading.Thread.Sleep(3000)
    End Sub
End Module
