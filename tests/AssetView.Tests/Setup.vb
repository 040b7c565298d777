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

    ' Runs a statement on the SQL Server stand-in, which takes text parameters only (@p0, @p1, ...).
    Public Sub Executa(ByVal texto As String, ByVal ParamArray valores() As Object)
        Using cn As New System.Data.SqlClient.SqlConnection(System.Configuration.ConfigurationManager.AppSettings("connStr"))
            cn.Open()
            Dim cmd As New System.Data.SqlClient.SqlCommand(texto, cn)
            For i = 0 To valores.Length - 1 : cmd.Parameters.AddWithValue("@p" & i, If(valores(i) Is Nothing, DBNull.Value, CObj(CStr(valores(i))))) : Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub
End Module
