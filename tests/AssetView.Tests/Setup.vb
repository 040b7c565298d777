' The tests share one device stand-in, one database and the served sites, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Setup
    ' Rendering a control or building an HttpContext starts ASP.NET's configuration in the process, after
    ' which Mono gives the other tests an empty AppSettings; such a test runs in an AppDomain of its own.
    Public Sub EmOutroDominio(ByVal corpo As CrossAppDomainDelegate)
        Dim dominio = AppDomain.CreateDomain("Isolado", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            dominio.DoCallBack(corpo)
        Finally
            AppDomain.Unload(dominio)
        End Try
    End Sub
End Module
