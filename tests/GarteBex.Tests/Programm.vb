''' <summary>
''' Runs the xUnit console runner (its path in XUNIT_CONSOLE) on this assembly inside this
''' process, so that the command line the program's code reads is this one. Started with two
''' arguments such as "ebene ev6://5/", only the tests of trait Ablauf=Deeplink run and see that
''' link; without arguments all other tests run. The tests run in this domain: unloading a domain
''' of their own raced Mono's timer thread at the end and now and then hung the run.
''' </summary>
Module Programm
    Function Main(args As String()) As Integer
        Dim auswahl = If(args.Length > 0, {"-trait", "Ablauf=Deeplink"}, {"-notrait", "Ablauf=Deeplink"})
        Dim argumente = {GetType(Programm).Assembly.Location, "-parallel", "none", "-appdomains", "denied"}.Concat(auswahl).ToArray()
        Return AppDomain.CurrentDomain.ExecuteAssembly(Environment.GetEnvironmentVariable("XUNIT_CONSOLE"), argumente)
    End Function
End Module
