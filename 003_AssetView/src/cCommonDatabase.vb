' Reads and writes graph series and block tags in a SQL Server database through one SqlConnection
' built from the "connStr" application setting. The constructor creates the trace component and
' the connection, then opens and closes it once as a check. Methods that use a data adapter let
' Fill open and close the closed connection around the query, while the insert opens it itself and
' closes it in Finally. Every method reports its progress and errors to the trace component, so
' the constructor must create that component before any query runs.
Imports system.globalization
Imports System.Data.SqlClient
Imports System.Data
Imports System.Exception
Imports System.Data.OleDb
Imports System.Diagnostics
Imports av = AVTerminal

''' <summary>
''' Each instance tries its connection in the constructor and closes it again; every query
''' method below opens that connection for its own run and closes it. A failed Open is only
''' traced, so constructing the object never throws.
''' </summary>
Public Class cCommonDatabase
    ''' <summary>
    ''' Created first in New; every method writes its start, end and error lines here with the same
    ''' level argument and a source name.
    ''' </summary>
    Private objTrace As av.IPageCommunicationClass 'var to Trace Component
    Const FileUDL As String = "AssetView.udl"
    ''' <summary>
    ''' Field initializers run before the body of New, so the connection string is already read when
    ''' the constructor assigns it.
    ''' </summary>
    Private connStr As String = System.Configuration.ConfigurationSettings.AppSettings("connStr")
    Private myCI As New System.Globalization.CultureInfo("pt-BR", True)
    ''' <summary>
    ''' One connection shared by all methods and left closed between calls.
    ''' </summary>
    Private cn As SqlConnection
    Private cor As av.enumColors
    ''' <summary>
    ''' Returns every SeriesGraficos row whose CodTipoGraf equals codGraphic, counted by the return
    ''' value of Fill.
    ''' </summary>
    Function fGetInformationOfGraphs(ByVal codGraphic As Integer) As System.Data.DataTable

        objTrace.AddLineToReport("Running fGetInformationOfGraphs", av.enumColors.Debug, 8, "cCommonDatabase")
        Try
            objTrace.AddLineToReport("Running DataBase Search", av.enumColors.Debug, 8, "cCommonDatabase")
            ' Because codGraphic is an Integer, the concatenated text holds only its digits; for
            ' example, 3 gives "CodTipoGraf = 3".
            Dim da As New System.Data.SqlClient.SqlDataAdapter("Select * from SeriesGraficos where CodTipoGraf = " & codGraphic, cn)
            Dim dt As New DataTable("graficos")
            Dim i As Integer = da.Fill(dt)

            objTrace.AddLineToReport("Database Founded", av.enumColors.Debug, 8, "cCommonDatabase")
            da = Nothing
            ' When no row matches, the function ends without a Return and yields Nothing, so
            ' callers get Nothing rather than an empty table.
            If i > 0 Then
                Return dt
            End If

        Catch mEx As Exception
            objTrace.AddLineToReport(mEx.Message, av.enumColors.Red, 8, "cCommonDatabase")
            Throw New Exception(mEx.Message)
        End Try
    End Function

    ''' <summary>
    ''' Stores one to four series strings for a graph type and returns a status text instead of
    ''' throwing on database errors.
    ''' </summary>
    Function fInsertGraphIntoDB(ByRef svalues() As String, ByVal TypeGraf As Integer, Optional ByVal parameters As VariantType = VariantType.Variant) As String
        'TIPOS DE GRAFICOS CARREGADOS
        'Select 1 - Gráfico Atual
        'Select 2 - Regulador Record
        'Select 3 - Link Active
        'Select 4 - Regulador Record
        'Select 5 - Consumers Actives Vazio
        'Select 6 - Draft Curve
        'Select 7 - Retransmissions
        objTrace.AddLineToReport("Running fInsertGraphIntoDB", av.enumColors.Debug, 8, "cCommonDatabase")
        Dim sSQL As String
        Dim cmd As SqlCommand
        ' The upper bound picks how many value columns are written. For example, three strings
        ' give an upper bound of 2, the third branch, the columns svalues, svalues1 and svalues2,
        ' and the parameters @svalues0 to @svalues2.
        If UBound(svalues) = 0 Then
            sSQL = "insert into SeriesGraficos (CodTipoGraf,eventmoment,svalues) values (" & TypeGraf & " ,getdate(),@svalues0)"
        ElseIf UBound(svalues) = 1 Then
            sSQL = "insert into SeriesGraficos (CodTipoGraf,eventmoment,svalues,svalues1) values (" & TypeGraf & ",getdate(),@svalues0,@svalues1)"
        ElseIf UBound(svalues) = 2 Then
            sSQL = "insert into SeriesGraficos (CodTipoGraf,eventmoment,svalues,svalues1,svalues2) values (" & TypeGraf & ",getdate(),@svalues0,@svalues1,@svalues2)"
        ElseIf UBound(svalues) = 3 Then
            sSQL = "insert into SeriesGraficos (CodTipoGraf,eventmoment,svalues,svalues1,svalues2,svalues3) values (" & TypeGraf & ",getdate(),@svalues0,@svalues1,@svalues2,@svalues3)"
        End If
        Debug.WriteLine(sSQL)

        Try
            objTrace.AddLineToReport("Running SQLCommand for Include in Database", av.enumColors.Debug, 8, "cCommonDatabase")
            cmd = New SqlCommand()
            cmd.CommandText = (sSQL)
            cmd.CommandType = CommandType.Text
            cmd.Connection = cn
            cn.Open()
            Dim iParam As Integer
            ' The loop uses the same upper bound, so its parameter names match the placeholders
            ' chosen above; the "" & turns a Nothing element into an empty string.
            For iParam = 0 To UBound(svalues)
                cmd.Parameters.Add(New SqlParameter("@svalues" & iParam, "" & svalues(iParam)))
            Next
            cmd.ExecuteNonQuery()
            objTrace.AddLineToReport("SQLCommand for include complete", av.enumColors.Debug, 8, "cCommonDatabase")
        Catch mex As System.Exception
            fInsertGraphIntoDB = mex.Message
            cmd = Nothing
            fInsertGraphIntoDB = "Record not Inserted"
            Exit Function
        Finally
            cn.Close()
        End Try

        Debug.WriteLine("Registro de Grafico Inserido com Sucesso " & "-- " & Now)
        cmd = Nothing 'dispose cmd
        objTrace.AddLineToReport("Record Inserted Succefully", av.enumColors.Debug, 8, "cCommonDatabase")
        ' Callers learn the outcome only from this text.
        fInsertGraphIntoDB = "Record Inserted Succefully"

    End Function
    ''' <summary>
    ''' Finds the row stored at the given moment and returns eight strings: type code, moment, the
    ''' four series, timeout and delay.
    ''' </summary>
    Function fGetGraphIntoDB(ByVal strEventMoment As String) As String()
        Dim mGraph(7) As String
        objTrace.AddLineToReport("Running fGetGraphIntoDB", av.enumColors.Debug, 8, "cCommonDatabase")
        Try
            Dim dr As System.Data.DataTable = New DataTable("dados")
            Dim mData As Date
            ' The text is parsed with the current culture and then written month-first for the
            ' query; the cast to smalldatetime keeps only minute precision.
            mData = CDate(strEventMoment)

            'create sql command

            Dim loadSQL As String = "select * from SeriesGraficos WHERE eventmoment = cast('" & Format(mData, "MM/dd/yyyy HH:mm:ss") & "' as smalldatetime)"

            Dim da As New System.Data.SqlClient.SqlDataAdapter(loadSQL, cn)

            'zera os valores
            mGraph(0) = ""
            mGraph(1) = ""
            mGraph(2) = ""
            mGraph(3) = ""
            mGraph(4) = ""
            mGraph(5) = ""
            mGraph(6) = ""
            mGraph(7) = ""
            'executa a query
            da.Fill(dr)

            'ler o datareader

            mGraph(0) = dr.Rows(0)("codTipoGraf")
            ' Each column is converted to String as it is assigned. A missing row makes Rows(0)
            ' throw, and the Catch then leaves the result unset.
            mGraph(1) = dr.Rows(0)("eventmoment")
            mGraph(2) = dr.Rows(0)("svalues")
            mGraph(3) = dr.Rows(0)("svalues1")
            mGraph(4) = dr.Rows(0)("svalues2")
            mGraph(5) = dr.Rows(0)("svalues3")
            mGraph(6) = dr.Rows(0)("timeout")
            mGraph(7) = dr.Rows(0)("delay")
            ' The result is set only after all eight columns are read, so any earlier failure
            ' returns Nothing.
            fGetGraphIntoDB = mGraph
            dr = Nothing
        Catch ex As System.Exception
            ' Errors here are only traced, not rethrown, unlike the other query methods.
            objTrace.AddLineToReport(ex.Message, av.enumColors.Red, 8, "cCommonDatabase - fGetGraphIntoDB")
        End Try


    End Function

    ''' <summary>
    ''' Finds the BlockTag of the block with the given Mnemonic on the device whose DeviceID
    ''' matches, reading only the first row.
    ''' </summary>
    Function fGetTagComplete(ByVal strDeviceID As String, ByVal strMnemonic As String) As String
        objTrace.AddLineToReport("Running fGetTagComplete", av.enumColors.Debug, 8, "cCommonDatabase")
        Try
            Dim dr As System.Data.DataTable = New DataTable("dados")
            'create sql command
            Dim loadSQL As String = "select BlockTag from Blocks WHERE codDevice = (select codDevice from Devices WHERE DeviceID = @DeviceID) and Mnemonic = @Mnemonic"

            Dim da As New System.Data.SqlClient.SqlDataAdapter(loadSQL, cn)
            ' Both values go in as parameters rather than SQL text, and the "" & turns Nothing
            ' into an empty string.
            da.SelectCommand.Parameters.Add(New SqlParameter("@DeviceID", "" & strDeviceID))
            da.SelectCommand.Parameters.Add(New SqlParameter("@Mnemonic", "" & strMnemonic))

            'executa a query
            da.Fill(dr)

            'ler o datareader

            fGetTagComplete = dr.Rows(0)("BlockTag")
            dr = Nothing
        Catch ex As System.Exception
            objTrace.AddLineToReport(ex.Message, av.enumColors.Red, 8, "cCommonDatabase")
            ' When no row is found, Rows(0) throws, and its message is traced and then rethrown in
            ' a new Exception.
            Throw New Exception(ex.Message)
        End Try
        ' Reached only on success, because the Catch always rethrows.
        objTrace.AddLineToReport("fGetTagComplete Complete", av.enumColors.Debug, 8, "cCommonDatabase")
    End Function
    ''' <summary>
    ''' Returns two tags for a HART device: index 0 from the block whose CodHIRTBlock points to the
    ''' device's block, and index 1 from the device's own block.
    ''' </summary>
    Function fGetTagsHart(ByVal strHartDeviceID As String) As String()
        Dim mTags(1) As String
        objTrace.AddLineToReport("Running fGetTagsHart", av.enumColors.Debug, 8, "cCommonDatabase")
        Try
            Dim dr As System.Data.DataTable = New DataTable("dados")
            'create sql command
            Dim loadSQL As String = "SELECT  hart.CodBlock, hart.DeviceID, hart.DeviceTag, " & vbTab & "Blocks_1.BlockTag AS Block_hvt, Blocks.BlockTag AS block_hirt " & _
                                    "FROM hart INNER JOIN Blocks ON hart.CodBlock = Blocks.CodBlock INNER JOIN Blocks Blocks_1 ON hart.CodBlock = Blocks_1.CodHIRTBlock " & _
                                    "WHERE DEVICEID = @DeviceID"

            Dim da As New System.Data.SqlClient.SqlDataAdapter(loadSQL, cn)
            da.SelectCommand.Parameters.Add(New SqlParameter("@DeviceID", "" & strHartDeviceID))
            'executa a query
            da.Fill(dr)
            'ler o datareader
            mTags(0) = dr.Rows(0)("Block_hvt")
            ' Only the first joined row is read; with no row, Rows(0) throws and the Catch
            ' rethrows its message.
            mTags(1) = dr.Rows(0)("block_hirt")
            dr = Nothing
        Catch ex As System.Exception
            objTrace.AddLineToReport(ex.Message, av.enumColors.Debug, 8, "cCommonDatabase - fGetTagsHart")
            Throw New Exception(ex.Message)
        End Try
        objTrace.AddLineToReport("fGetTagsHart Complete", av.enumColors.Debug, 8, "cCommonDatabase")
        Return mTags
    End Function

    Public Sub New()
        ' The trace object must exist before the first AddLineToReport call below.
        objTrace = New av.IPageCommunicationClass
        'Abrir Conexao
        objTrace.AddLineToReport("Instancing Database Connection", av.enumColors.Debug, 8, "cCommonDatabase")
        Try
            cn = New SqlConnection
            cn.ConnectionString = connStr
            ' Open and Close here only test that the database is reachable; the query methods then
            ' reopen the same connection object.
            cn.Open()
            objTrace.AddLineToReport("Database Connection Opened", av.enumColors.Debug, 8, "cCommonDatabase")
            cn.Close()
        Catch mex As Exception
            objTrace.AddLineToReport(mex.Message, av.enumColors.Red, 8, "cCommonDatabase - Sub New")
        End Try
    End Sub

End Class
