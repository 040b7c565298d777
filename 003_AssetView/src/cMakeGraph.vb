' Runs a set of valve tests by reading and writing device tags through IOPCCommunication, building
' each measured curve as semicolon-separated strings and redrawing a per-session image after every
' sample. Every public test follows the same order: copy the default image, resolve the device
' tags from cCommonDatabase, register the read list, and, on HART devices, save and override two
' parameters. It then steps or samples the output, puts the saved parameters back, and stores the
' series with fInsertGraphIntoDB. The caller sets isHart before a test, and that choice picks both
' the tag names and the array positions that svalue and Write are indexed by. fStepResponse alone
' depends on timerGraph and bStepResponseComplete to decide when sampling stops. Every test either
' returns True or throws after logging the message to the page report.
Imports System.IO
Imports Agenda
Imports AVTerminal
Imports MsgBoxWeb
Imports System.Math


Partial Public Class cMakeGraph

    ''' <summary>
    ''' Declared WithEvents, so the Handles clause on timerGraph_Elapsed1 follows each New Timer
    ''' assigned here; only fStepResponse starts and stops it.
    ''' </summary>
    Dim WithEvents timerGraph As New Timers.Timer
    ''' <summary>
    ''' Raised only by the timer's Elapsed handler and read by the fStepResponse sampling loop; it
    ''' is put back to False after every run so the next run starts sampling again.
    ''' </summary>
    Dim bStepResponseComplete As Boolean = False
    ''' <summary>
    ''' Set by the caller before a test. True makes each test use the pair of tags from fGetTagsHart
    ''' and the HART parameter names; False uses the AO tag from fGetTagComplete. fTrend accepts
    ''' only True.
    ''' </summary>
    Public isHart As Boolean = False

    ''' <summary>
    ''' Copies the placeholder over "&lt;sessionID&gt;.gif" in the zalmerenGraf folder, replacing
    ''' any earlier graph, so the page has an image before the first redraw. Returns True or throws.
    ''' </summary>
    Private Function fCreateDefaultImage(ByVal strSessionID As String) As Boolean

        Dim IPage As AVTerminal.IPageCommunicationClass = Nothing

        Try
            IPage = New AVTerminal.IPageCommunicationClass()


            Dim strBaseDir As String = String.Concat(AppDomain.CurrentDomain.BaseDirectory, "zalmerenGraf/")

            File.Copy(String.Concat(strBaseDir, "images/", "default_graph.gif"), String.Concat(strBaseDir, strSessionID.ToString, ".gif"), True)

        Catch exception As Exception
            IPage.AddLineToReport(exception.Message, enumColors.enumERROR, 8, "cMakeGraf - fCreateDefaultImage")
            ' The caller receives a plain Exception that carries only the message text; the
            ' original exception type is not passed on.
            Throw New Exception(exception.Message)
        Finally
            IPage = Nothing
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Samples the TV and PV values 11 times, iDelay seconds apart, after forcing VIEW_SELECTION to
    ''' "11". It restores that parameter afterwards and stores both series as graph type 6. For
    ''' example, with iDelay = 3 the sampling alone takes at least 33 seconds, plus 20 seconds of
    ''' fixed waits around the override.
    ''' </summary>
    Public Function fTrend(ByVal strDeviceID As String, ByVal iDelay As Integer, ByVal strSessionID As String) As Boolean

        Dim IPage As AVTerminal.IPageCommunicationClass = Nothing
        Dim iPosition As Integer

        Dim clsCommonDatabase As cCommonDatabase
        Dim objOPC As IOPCCommunication = Nothing

        Dim aReadArray(2), aTrendValues(1), strGrafData, strTag(1), aAO(1) As String
        Dim Value As Object

        Try
            IPage = New AVTerminal.IPageCommunicationClass()
            clsCommonDatabase = New cCommonDatabase
            objOPC = New IOPCCommunication

            System.Diagnostics.Debug.WriteLine("Iniciando -- fTrend")
            IPage.AddLineToReport("Iniciando fTrend", enumColors.enumTRACE, 8, "cMakeGraph - fTrend")

            ' fCreateDefaultImage either returns True or throws, so a failed copy ends this method
            ' through its Catch below.
            If Not fCreateDefaultImage(strSessionID.ToString) Then
                System.Diagnostics.Debug.WriteLine("Erro na fCreateDefaultImage")
            Else
                System.Diagnostics.Debug.WriteLine("Image Default Created")
            End If

            If Me.isHart Then
                strTag = clsCommonDatabase.fGetTagsHart(strDeviceID)
            Else
                IPage.AddLineToReport("Error - This Device is not HART", enumColors.enumERROR, 8, "cMakeGraph - fTrend")
                Throw New Exception("Error - This Device is not HART")
            End If


            aReadArray(1) = strTag(1) & ".A4_VAL.VALUE"   'Valor Aplicado
            aReadArray(2) = strTag(0) & ".FLOAT_ARRAY_2[1]" 'Set TV Value
            ' ReDim Preserve keeps entries 1 and 2 and extends the list to index 6. Entry 0 stays
            ' empty, and every svalue and Write position below counts from 1 to match this list.
            ReDim Preserve aReadArray(6)
            aReadArray(3) = strTag(1) & ".VIEW_SELECTION"
            aReadArray(4) = strTag(0) & ".U8B_ARRAY_3[18]"
            aReadArray(5) = strTag(1) & ".TV_VAL.VALUE"
            aReadArray(6) = strTag(1) & ".PV_VAL.VALUE"

            objOPC.read(aReadArray)
            Value = objOPC.svalue
            ' The VIEW_SELECTION value read before the override is kept here so the same value can
            ' be written back after sampling.
            aAO(0) = Value(3)
            objOPC.Write(3, "11")
            ' A fixed 10-second pause lets the written parameter take effect before the first
            ' sample.
            System.Threading.Thread.Sleep(10000)
            '--------------------------------------------------------
            iPosition = 0
            ' iPosition only counts passes here: it goes 0, 10, …, 100, which gives 11 samples,
            ' and no setpoint is written from it.
            Do
                System.Threading.Thread.Sleep(iDelay * 1000)
                Value = objOPC.svalue

                Dim retry As Integer = 0
                ' Either series being empty triggers a re-read every 5 seconds; the method gives
                ' up with an exception once the counter reaches 10.
                While (Value(5) = "") Or (Value(6) = "")
                    System.Threading.Thread.Sleep(5000)
                    System.Diagnostics.Debug.WriteLine("Refazendo Leitura " & retry & " Vezes")
                    Value = objOPC.svalue
                    If retry = 10 Then
                        Throw New Exception("Erro Ao Ler Valores")
                    End If
                    retry = retry + 1
                End While

                ' The first pass starts both strings and later passes append with ";", so two
                ' samples of TV give something like "12.1;12.4".
                If iPosition = 0 Then
                    aTrendValues(0) = Value(5)
                    aTrendValues(1) = Value(6)
                Else
                    aTrendValues(0) = aTrendValues(0) & ";" & Value(5)
                    aTrendValues(1) = aTrendValues(1) & ";" & Value(6)
                End If
                ' The whole accumulated series is handed over after each sample, so the session
                ' image shows progress while the test runs.
                Call makeGraf(aTrendValues, 6, strSessionID, 100, 10, False)
                iPosition += 10
            Loop While iPosition <= 100
            If Me.isHart Then
                objOPC.Write(3, aAO(0).ToString)
                System.Threading.Thread.Sleep(10000)
            End If

            ' Both series are stored as graph type 6; a non-empty return is only echoed to the
            ' debug output.
            strGrafData = clsCommonDatabase.fInsertGraphIntoDB(aTrendValues, 6, VariantType.Variant)

            If strGrafData <> "" Then
                System.Diagnostics.Debug.WriteLine(strGrafData)
            End If

            IPage.AddLineToReport("Execute fTrend with Success", enumColors.enumTRACE, 8, "cMakeGraph - fTrend")
        Catch exception As Exception
            IPage.AddLineToReport(exception.Message, enumColors.enumERROR, 8, "cMakeGraph - fTrend")
            Throw New Exception(exception.Message)
        Finally
            IPage = Nothing
            clsCommonDatabase = Nothing
            objOPC.FinalizeClass()
            objOPC = Nothing
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Records the feedback value and the output value without writing anything, until timerGraph
    ''' fires after two minutes. The two series are then stored as graph type 2. The number of
    ''' samples depends on iDelay; for example, iDelay = 5 gives about 24 passes in 120 seconds,
    ''' fewer if re-reads add waits.
    ''' </summary>
    Public Function fStepResponse(ByVal strDeviceID As String, ByVal iDelay As Integer, ByVal strSessionID As String) As Boolean

        Dim IPage As AVTerminal.IPageCommunicationClass = Nothing
        Dim iPosition As Integer

        Dim clsCommonDatabase As cCommonDatabase
        Dim objOPC As IOPCCommunication = Nothing

        Dim aReadArray(2), aStepResponse(1), strGrafData, strTag(1) As String
        Dim Value As Object
        Try
            IPage = New AVTerminal.IPageCommunicationClass()
            clsCommonDatabase = New cCommonDatabase
            objOPC = New IOPCCommunication

            System.Diagnostics.Debug.WriteLine("Iniciando -- fStepResponse")
            IPage.AddLineToReport("Starting fStepResponse", enumColors.enumTRACE, 8, "cMakeGraph - fStepResponse")

            If Not fCreateDefaultImage(strSessionID.ToString) Then
                System.Diagnostics.Debug.WriteLine("Erro na fCreateDefaultImage")
                IPage.AddLineToReport("Error in fCreateDefaultImage", enumColors.enumERROR, 8, "cMakeGraph - fStepResponse")
            Else
                System.Diagnostics.Debug.WriteLine("Image Default Created")
            End If

            If Me.isHart Then
                strTag = clsCommonDatabase.fGetTagsHart(strDeviceID)
            Else
                ' Without HART only strTag(0) is filled, and both read tags below are built from
                ' it.
                strTag(0) = clsCommonDatabase.fGetTagComplete(strDeviceID, "AO")
            End If

            aReadArray(1) = strTag(0) & ".READBACK.VALUE"
            aReadArray(2) = strTag(0) & ".OUT.VALUE"

            ' On HART both read positions are replaced, so positions 1 and 2 mean A4_VAL and
            ' FLOAT_ARRAY_2[1] instead of READBACK and OUT.
            If Me.isHart Then
                aReadArray(1) = strTag(1) & ".A4_VAL.VALUE"   'Valor Aplicado
                aReadArray(2) = strTag(0) & ".FLOAT_ARRAY_2[1]" 'Set TV Value
            End If

            objOPC.read(aReadArray)

            ' A new timer is created for each run; 120000 ms is two minutes, and setting Enabled
            ' starts the countdown.
            timerGraph = New Timers.Timer
            timerGraph.Interval = 120000
            timerGraph.Enabled = True

            iPosition = 0
            ' The flag is checked once per pass, so the pass in progress, including its sleep and
            ' re-reads, finishes before the loop ends.
            Do While bStepResponseComplete = False
                System.Threading.Thread.Sleep(iDelay * 1000)
                Dim retry As Integer
                Value = objOPC.svalue
                retry = 0
                ' Only position 1 is checked for emptiness; the counter is raised before the
                ' check, so the exception comes after the tenth 5-second re-read.
                While (Value(1) = "")
                    retry += 1
                    System.Diagnostics.Debug.WriteLine("Refazendo Leitura " & retry & " Vezes")
                    System.Threading.Thread.Sleep(5000)
                    Value = objOPC.svalue
                    If retry = 10 Then
                        Throw New Exception("Erro Ao Ler Valores")
                    End If
                End While

                If iPosition = 0 Then
                    aStepResponse(0) = Value(1)
                    aStepResponse(1) = Value(2)
                Else
                    aStepResponse(0) = aStepResponse(0) & ";" & Value(1)
                    aStepResponse(1) = aStepResponse(1) & ";" & Value(2)
                End If
                ' The counter only tells the first pass apart from later ones; the stop condition
                ' comes from the timer.
                iPosition += 1
                Call makeGraf(aStepResponse, 2, strSessionID, 100, 10, False)
            Loop
            ' The timer is disabled here because a Timers.Timer keeps raising Elapsed every
            ' interval until it is stopped.
            timerGraph.Enabled = False
            timerGraph = Nothing
            bStepResponseComplete = False

            ' Stored as graph type 2 with both series.
            strGrafData = clsCommonDatabase.fInsertGraphIntoDB(aStepResponse, 2, VariantType.Variant)

            If strGrafData <> "" Then
                System.Diagnostics.Debug.WriteLine(strGrafData)
            End If

        Catch exception As Exception
            IPage.AddLineToReport(exception.Message, enumColors.enumERROR, 8, "cMakeGraph - fStepResponse")
            Throw New Exception(exception.Message)
        Finally
            ' A run that failed while sampling leaves neither a running timer nor a raised flag.
            If Not timerGraph Is Nothing Then timerGraph.Enabled = False
            bStepResponseComplete = False
            objOPC.FinalizeClass()
            clsCommonDatabase = Nothing
            IPage = Nothing
            objOPC = Nothing
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Takes 10 rounds of 10 samples each, iDelay seconds apart, and averages each round's
    ''' difference between the two read values. Each average becomes one bar in a bar graph labelled
    ''' with cumulative times. A full run takes at least iDelay × 100 seconds.
    ''' </summary>
    Public Function fTravelDeviation(ByVal strDeviceID As String, ByVal iDelay As Integer, ByVal strSessionID As String) As Boolean

        Dim IPage As AVTerminal.IPageCommunicationClass = Nothing
        Dim iPosition As Integer

        Dim clsCommonDatabase As cCommonDatabase
        Dim objOPC As IOPCCommunication = Nothing
        Dim lVelocity As Long
        Dim strTime, strTag(1) As String
        Dim aReadArray(2) As String
        ' These arrays are Decimal, so assigning a reading converts the string; an empty or
        ' non-numeric reading throws and ends the test through the Catch.
        Dim aStepResponseAO(9), aReadDeviation(9), aDeviation(9) As Decimal
        Dim Value As Object
        Dim aTravelDeviation(0) As String


        Dim DvAvg As Decimal

        Try

            clsCommonDatabase = New cCommonDatabase()
            objOPC = New IOPCCommunication()
            IPage = New AVTerminal.IPageCommunicationClass()
            System.Diagnostics.Debug.WriteLine("Iniciando -- fTravelDeviation")
            IPage.AddLineToReport("Starting fTravelDeviation", enumColors.enumTRACE, 8, "cMakeGraph - fTravelDeviation")

            If Not fCreateDefaultImage(strSessionID.ToString) Then
                System.Diagnostics.Debug.WriteLine("Erro na fCreateDefaultImage")
                IPage.AddLineToReport("Error in fCreateDefaultImage", enumColors.enumERROR, 8, "cMakeGraph - fTravelDeviation")
            Else
                System.Diagnostics.Debug.WriteLine("Image Default Created")
                IPage.AddLineToReport("Image Degault Created", enumColors.enumTRACE, 8, "cMakeGraph - fTravelDeviation")
            End If

            If Me.isHart Then
                strTag = clsCommonDatabase.fGetTagsHart(strDeviceID)
            Else
                strTag(0) = clsCommonDatabase.fGetTagComplete(strDeviceID, "AO")
            End If
            ' Builds the bar labels as cumulative multiples of iDelay × 10, matching one round of
            ' 10 samples. For example, iDelay = 2 gives "20;40;60;80;100;120;140;160;180;200".
            For iPosition = 1 To 10
                If iPosition = 1 Then
                    strTime = CType((iDelay * 10), String)
                    lVelocity = iDelay * 10
                Else
                    lVelocity = lVelocity + (iDelay * 10)
                    strTime = String.Concat(strTime, ";", CType(lVelocity, String))
                End If
            Next

            aReadArray(1) = strTag(0) & ".READBACK.VALUE"
            aReadArray(2) = strTag(0) & ".OUT.VALUE"
            If Me.isHart Then
                aReadArray(1) = strTag(1) & ".A4_VAL.VALUE"
                aReadArray(2) = strTag(0) & ".FLOAT_ARRAY_2[1]"
            End If

            objOPC.read(aReadArray)

            ' Each outer pass produces one bar, so 10 bars in total.
            For iPosition = 0 To 9
                Dim iArray As Integer = 0
                For iArray = 0 To 9
                    System.Threading.Thread.Sleep(iDelay * 1000)
                    Value = objOPC.svalue
                    ' There is no empty-value retry in this loop; each reading is converted
                    ' straight into the arrays.
                    aStepResponseAO(iArray) = Value(1)

                    aReadDeviation(iArray) = Value(2)

                Next iArray

                iArray = 0
                For iArray = 0 To 9
                    ' Deviation is position 1 minus position 2, meaning feedback minus output, or
                    ' A4_VAL minus FLOAT_ARRAY_2[1] on HART.
                    aDeviation(iArray) = aStepResponseAO(iArray) - aReadDeviation(iArray)
                Next iArray

                DvAvg = 0
                iArray = 0
                For iArray = 0 To 9
                    DvAvg = DvAvg + aDeviation(iArray)
                Next iArray

                ' This is the mean of the ten deviations; for example, deviations summing to 3.5
                ' give 0.35.
                DvAvg = DvAvg / 10

                If iPosition = 0 Then
                    aTravelDeviation(0) = DvAvg.ToString
                    ' Replacing "," with "." keeps the decimal point uniform when the current
                    ' culture formats Decimal with a comma. The ";" separators are not affected.
                    aTravelDeviation(0) = Replace(aTravelDeviation(0), ",", ".")
                Else
                    aTravelDeviation(0) = String.Concat(aTravelDeviation(0), ";", DvAvg.ToString)
                    aTravelDeviation(0) = Replace(aTravelDeviation(0), ",", ".")
                End If
                ' The whole bar series so far is redrawn with the fixed time labels, adding one
                ' bar per round.
                Call makeGrafBAR(aTravelDeviation, 1, strSessionID, 100, 10, strTime)
            Next

            IPage.AddLineToReport("Travel Deviation Success", enumColors.enumTRACE, 8, "cMakeGraph - fTravelDeviation")
        Catch exception As Exception
            IPage.AddLineToReport(exception.Message, enumColors.enumERROR, 8, "cMakeGraph - fTravelDeviation")
            Throw New Exception(exception.Message)
        Finally
            objOPC.FinalizeClass()
            objOPC = Nothing
            clsCommonDatabase = Nothing
            IPage = Nothing
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Steps the output from 0 to 100 in steps of 10 and records the feedback at each step, giving
    ''' an 11-point curve stored as graph type 1. On HART it first saves two parameters, forces them
    ''' to "0" and "12", and writes them back at the end.
    ''' </summary>
    Public Function fCharacterization(ByVal strDeviceID As String, ByVal iDelay As Integer, ByVal strSessionID As String) As Boolean

        Dim IPage As AVTerminal.IPageCommunicationClass = Nothing
        Dim iPosition As Integer

        Dim clsCommonDatabase As cCommonDatabase
        Dim objOPC As IOPCCommunication = Nothing

        Dim aReadArray(2), aCharValues(0), strGrafData, strTag(1), aArray(1) As String
        Dim Value As Object

        Try
            IPage = New AVTerminal.IPageCommunicationClass()
            clsCommonDatabase = New cCommonDatabase
            objOPC = New IOPCCommunication

            IPage.AddLineToReport("Iniciando Gráfico Characterization", enumColors.enumTRACE, 8, "fCharacterization")

            If Not fCreateDefaultImage(strSessionID.ToString) Then
                System.Diagnostics.Debug.WriteLine("Error on fCreateDefaultImage")
                IPage.AddLineToReport("Error on fCreateDefaultImage", enumColors.enumTRACE, 8, "fCharacterization")
            Else
                System.Diagnostics.Debug.WriteLine("Image Default Created")
                IPage.AddLineToReport("Image Default Created", enumColors.enumTRACE, 8, "fCharacterization")
            End If

            IPage.AddLineToReport("Instancing CCommonDatabase", enumColors.enumTRACE, 8, "fCharacterization")
            clsCommonDatabase = New cCommonDatabase
            IPage.AddLineToReport("Instanced the CCommonDatabase", enumColors.enumTRACE, 8, "fCharacterization")
            If Me.isHart Then
                strTag = clsCommonDatabase.fGetTagsHart(strDeviceID)
            Else
                strTag(0) = clsCommonDatabase.fGetTagComplete(strDeviceID, "AO")
            End If
            IPage.AddLineToReport("GetTags Complete", enumColors.enumTRACE, 8, "fCharacterization")

            aReadArray(1) = strTag(0) & ".READBACK.VALUE"
            aReadArray(2) = strTag(0) & ".OUT.VALUE"

            If Me.isHart Then
                aReadArray(1) = strTag(1) & ".A4_VAL.VALUE"   'Valor Aplicado
                aReadArray(2) = strTag(0) & ".FLOAT_ARRAY_2[1]" 'Set TV Value
                ' Positions 3 and 4 exist only on HART; they hold the two parameters that are
                ' saved and overridden below.
                ReDim Preserve aReadArray(4)
                aReadArray(3) = strTag(1) & ".VIEW_SELECTION"
                aReadArray(4) = strTag(0) & ".U8B_ARRAY_3[18]"
            End If

            IPage.AddLineToReport("Making Read Parameters", enumColors.enumTRACE, 8, "fCharacterization")
            objOPC.read(aReadArray)
            IPage.AddLineToReport("Read Complete", enumColors.enumTRACE, 8, "fCharacterization")

            If Me.isHart Then
                ' Both parameter values are saved before any write so the restore at the end can
                ' use them.
                Value = objOPC.svalue
                'guarda no array os valores do parametro criador de mensagens
                aArray(0) = Value(3)
                aArray(1) = Value(4)

                'fixa o valor '0' no parametro criador de mensagens
                objOPC.Write(4, "0")
                IPage.AddLineToReport("Waiting 10000 MileSeconds Set some Parameters, cor.enumDKGREEN", , 8, "fCharacterization")
                System.Threading.Thread.Sleep(10000)
                'fixa o valor '12' no parametro do RD - requisição de dado
                objOPC.Write(3, "12")

                System.Threading.Thread.Sleep(10000)
            End If

            ' The output is written to 0 and held for iDelay seconds so the sweep starts from 0.
            objOPC.Write(2, "0")


            IPage.AddLineToReport("Waiting " & CStr((iDelay * 1000)) & " MileSeconds for Write 0 in Valve", enumColors.enumTRACE, 8, "fCharacterization")
            System.Threading.Thread.Sleep(iDelay * 1000)
            System.Diagnostics.Debug.WriteLine("Primeiro Write para 0 -- Baixar a Valvula")
            ' Covers 0, 10, …, 100, which is 11 setpoints; position 2 is OUT.VALUE without HART
            ' and FLOAT_ARRAY_2[1] with it.
            For iPosition = 0 To 100 Step 10
                System.Diagnostics.Debug.WriteLine("Escrever o Valor " & iPosition & " no Parametro AO.OUT" & " -- " & Now)
                IPage.AddLineToReport("Writing Value - " & CStr(iPosition), enumColors.enumTRACE, 8, "fCharacterization")
                objOPC.Write(2, iPosition.ToString())
                ' HART devices get an extra 10 seconds per step on top of iDelay.
                If Me.isHart Then
                    System.Threading.Thread.Sleep(10000)
                End If
                System.Threading.Thread.Sleep(iDelay * 1000)
                IPage.AddLineToReport("Waiting " & CStr((iDelay * 10000)) & " For Get Values", enumColors.enumTRACE, 8, "fCharacterization")
                Value = objOPC.svalue
                Dim retry As Integer = 0
                ' Re-reads every 5 seconds while the feedback is empty; the exception comes when
                ' the counter reaches 10.
                While (Value(1) = "")
                    System.Threading.Thread.Sleep(5000)
                    System.Diagnostics.Debug.WriteLine("Retry GetValues " & retry & " Times")
                    IPage.AddLineToReport("Retry GetValues " & retry & " Times", enumColors.enumWARNING, 8, "fCharacterization")
                    Value = objOPC.svalue
                    If retry = 10 Then
                        IPage.AddLineToReport("Error in Retry GetValues", enumColors.enumERROR, 8, "fCharacterization")
                        Throw New Exception("Error in Retry GetValues - fCharacterization")
                    End If
                    retry = retry + 1
                End While

                If iPosition = 0 Then
                    ' The first point is stored as a literal "0" whatever was read, so the curve
                    ' reads like "0;9.8;20.1;…" with 11 values.
                    aCharValues(0) = "0"
                Else
                    aCharValues(0) = aCharValues(0) & ";" & Value(1)
                End If
                IPage.AddLineToReport("Call the MakeGraf", enumColors.enumTRACE, 8, "fCharacterization")
                Call makeGraf(aCharValues, 1, strSessionID, 100, 10, False)
            Next


            ' The saved values are written back with no pause after them, before the series is
            ' stored.
            If Me.isHart Then
                'restauração dos parametros ao seu valor original
                objOPC.Write(4, aArray(1).ToString())
                objOPC.Write(3, aArray(0).ToString())

                IPage.AddLineToReport("Making Backup Restore of Parameters Needed", enumColors.enumTRACE, 8, "fCharacterization")
            End If

            IPage.AddLineToReport("Call the cCommonDatabase", enumColors.enumTRACE, 8, "fCharacterization")
            IPage.AddLineToReport("Call fInsertIntoDatabase", enumColors.enumTRACE, 8, "fCharacterization")

            ' Stored as graph type 1.
            strGrafData = clsCommonDatabase.fInsertGraphIntoDB(aCharValues, 1, VariantType.Variant)

            If strGrafData <> "" Then
                System.Diagnostics.Debug.WriteLine(strGrafData)
                IPage.AddLineToReport(strGrafData, enumColors.enumTRACE, 8, "fCharacterization")
            End If
            IPage.AddLineToReport("fCharacterization Complete - True", enumColors.enumTRACE, 8, "fCharacterization")
        Catch exception As Exception
            IPage.AddLineToReport(exception.Message, enumColors.enumERROR, 8, "cMakeGraph - fCharacterization")
            Throw New Exception(exception.Message)
        Finally
            objOPC.FinalizeClass()
            clsCommonDatabase = Nothing
            objOPC = Nothing
            IPage = Nothing
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Steps the output up from 0 to 100 and back down to 0 in steps of 10, recording the feedback
    ''' at each step. This builds a single 22-point series stored as graph type 4. On HART the two
    ''' parameters are saved and forced to "0" and "12" first, then restored with 10-second pauses.
    ''' </summary>
    Public Function fHysteresis(ByVal strDeviceID As String, ByVal iDelay As Integer, ByVal strSessionID As String) As Boolean

        Dim IPage As AVTerminal.IPageCommunicationClass = Nothing
        Dim iPosition As Integer

        Dim clsCommonDatabase As cCommonDatabase
        Dim objOPC As IOPCCommunication = Nothing

        Dim aReadArray(2), aHisteresis(0), strGrafData, strTag(1), aArray(1) As String
        Dim boolUp As Boolean
        Dim Value As Object

        Try

            objOPC = New IOPCCommunication
            clsCommonDatabase = New cCommonDatabase
            IPage = New AVTerminal.IPageCommunicationClass()

            System.Diagnostics.Debug.WriteLine("Iniciando -- fHysteresis")

            If Not fCreateDefaultImage(strSessionID.ToString) Then
                System.Diagnostics.Debug.WriteLine("Erro na fCreateDefaultImage")
            Else
                System.Diagnostics.Debug.WriteLine("Image Default Created")
            End If

            If Me.isHart Then
                strTag = clsCommonDatabase.fGetTagsHart(strDeviceID)
            Else
                strTag(0) = clsCommonDatabase.fGetTagComplete(strDeviceID, "AO")
            End If

            aReadArray(1) = strTag(0) & ".READBACK.VALUE"
            aReadArray(2) = strTag(0) & ".OUT.VALUE"

            If Me.isHart Then
                aReadArray(1) = strTag(1) & ".A4_VAL.VALUE"   'Valor Aplicado
                aReadArray(2) = strTag(0) & ".FLOAT_ARRAY_2[1]" 'Set TV Value
                ReDim Preserve aReadArray(4)
                aReadArray(3) = strTag(1) & ".VIEW_SELECTION"
                aReadArray(4) = strTag(0) & ".U8B_ARRAY_3[18]"
            End If

            objOPC.read(aReadArray)
            If Me.isHart Then
                Value = objOPC.svalue
                'guarda no array os valores atuais do CM e RD
                aArray(0) = Value(3)
                aArray(1) = Value(4)

                'escreve no CM e RD os valores '0'(zero) e '12'
                objOPC.Write(4, "0") 'Set RD value
                System.Threading.Thread.Sleep(10000)
                objOPC.Write(3, "12") 'Set CM value
                System.Threading.Thread.Sleep(10000)
            End If

            System.Diagnostics.Debug.WriteLine("Levar a Válvula pra Zero 0")
            ' The output is driven to 0 and held for a fixed 10 seconds before the upward sweep.
            objOPC.Write(2, "0")
            System.Threading.Thread.Sleep(10000)

            For iPosition = 0 To 100 Step 10
                System.Diagnostics.Debug.WriteLine("Escrever o Valor " & iPosition & " no Parametro AO.OUT" & " -- " & Now)
                objOPC.Write(2, iPosition.ToString())
                If Me.isHart Then
                    System.Threading.Thread.Sleep(10000)
                End If
                System.Threading.Thread.Sleep(iDelay * 1000)
                ' No empty-value retry is done here; an empty reading goes into the series as an
                ' empty field between semicolons.
                Value = objOPC.svalue
                If iPosition = 0 Then
                    aHisteresis(0) = Value(1)
                Else
                    aHisteresis(0) = aHisteresis(0) & ";" & Value(1)
                End If
                Call makeGraf(aHisteresis, 4, strSessionID, 100, 10, False)
            Next

            boolUp = True

            System.Threading.Thread.Sleep(iDelay * 1000)

            ' Value is not re-read after this extra wait, so the last reading at 100 appears twice
            ' in the series.
            aHisteresis(0) = aHisteresis(0) & ";" & Value(1)
            Call makeGraf(aHisteresis, 4, strSessionID, 100, 10, False)

            ' The downward sweep covers 90 to 0, which is 10 points; together with the 11 upward
            ' points and the repeat, that makes 22.
            For iPosition = 90 To 0 Step -10
                System.Diagnostics.Debug.WriteLine("Escrever o Valor " & iPosition & " no Parametro AO.OUT" & " -- " & Now)

                ' boolUp is still True when 0 is reached and is cleared only after that write, so
                ' every step from 90 to 0 is written.
                If boolUp = True Then
                    objOPC.Write(2, iPosition.ToString())
                End If
                If iPosition = 0 Then
                    boolUp = False
                End If
                If Me.isHart Then
                    System.Threading.Thread.Sleep(10000)
                End If
                System.Threading.Thread.Sleep(iDelay * 1000)
                Value = objOPC.svalue

                aHisteresis(0) = aHisteresis(0) & ";" & Value(1)
                Call makeGraf(aHisteresis, 4, strSessionID, 100, 10, False)

            Next

            If Me.isHart Then
                'restauração dos parametros ao seu valor original
                objOPC.Write(4, aArray(1).ToString())
                System.Threading.Thread.Sleep(10000)
                objOPC.Write(3, aArray(0).ToString())
                System.Threading.Thread.Sleep(10000)
            End If

            ' Stored as graph type 4.
            strGrafData = clsCommonDatabase.fInsertGraphIntoDB(aHisteresis, 4, VariantType.Variant)

            If strGrafData <> "" Then
                System.Diagnostics.Debug.WriteLine(strGrafData)
            End If

        Catch exception As Exception
            IPage.AddLineToReport(exception.Message, enumColors.enumERROR, 8, "cMakeGraph - fHisteresis")
            Throw New Exception(exception.Message)
        Finally
            objOPC.FinalizeClass()
            clsCommonDatabase = Nothing
            objOPC = Nothing
            IPage = Nothing
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Steps the output up from 0 to 100 and back down while recording three pressure readings.
    ''' This produces three 22-point series stored as graph type 3. Without HART, the pressures come
    ''' from the TRD tag; with HART, they come from A1–A3. In the HART case the parameters at
    ''' positions 5 and 6 are saved, forced, and restored.
    ''' </summary>
    Public Function fValveSignature(ByVal strDeviceID As String, ByVal iDelay As Integer, ByVal strSessionID As String) As Boolean

        Dim IPage As AVTerminal.IPageCommunicationClass = Nothing
        Dim iPosition As Integer

        Dim clsCommonDatabase As cCommonDatabase
        Dim objOPC As IOPCCommunication = Nothing

        Dim aReadArray(4), aValveSignature(2), aValveSignature_Legend(2), strGrafData, strTag(1), aArray(1) As String
        Dim boolUp As Boolean
        Dim Value As Object

        Try
            IPage = New AVTerminal.IPageCommunicationClass()
            clsCommonDatabase = New cCommonDatabase
            objOPC = New IOPCCommunication

            System.Diagnostics.Debug.WriteLine("Iniciando -- fValveSignature")

            If Not fCreateDefaultImage(strSessionID.ToString) Then
                System.Diagnostics.Debug.WriteLine("Erro na fCreateDefaultImage")
            Else
                System.Diagnostics.Debug.WriteLine("Image Default Created")
            End If

            If Me.isHart Then
                strTag = clsCommonDatabase.fGetTagsHart(strDeviceID)
            Else
                strTag(0) = clsCommonDatabase.fGetTagComplete(strDeviceID, "AO")
                ' Only this test looks up a second non-HART tag; the TRD tag supplies the three
                ' pressure reads.
                strTag(1) = clsCommonDatabase.fGetTagComplete(strDeviceID, "TRD")
            End If

            aReadArray(1) = strTag(1) & ".SENSOR_PRESS_OUT1.VALUE"
            aReadArray(2) = strTag(1) & ".SENSOR_PRESS_OUT2.VALUE"
            aReadArray(3) = strTag(1) & ".SENSOR_PRESS_IN.VALUE"
            ' Position 4 is the output, so every Write(4, …) below drives the sweep, while
            ' positions 1 to 3 are the readings.
            aReadArray(4) = strTag(0) & ".OUT.VALUE"


            If Me.isHart Then
                aReadArray(1) = strTag(1) & ".A1_VAL.VALUE"   'Sensor Out 1
                aReadArray(2) = strTag(1) & ".A2_VAL.VALUE"   'Sensor Out 2
                aReadArray(3) = strTag(1) & ".A3_VAL.VALUE"   'Sensor In
                aReadArray(4) = strTag(0) & ".FLOAT_ARRAY_2[1]" 'Set TV Value
                ' HART extends the list to positions 5 and 6 for the two parameters that are saved
                ' and overridden.
                ReDim Preserve aReadArray(6)
                aReadArray(5) = strTag(1) & ".VIEW_SELECTION"
                aReadArray(6) = strTag(0) & ".U8B_ARRAY_3[18]"
            End If


            ' The labels follow the series order 0 to 2, matching read positions 1 to 3.
            aValveSignature_Legend(0) = "SENSOR OUT1"
            aValveSignature_Legend(1) = "SENSOR OUT2"
            aValveSignature_Legend(2) = "SENSOR IN"

            objOPC.read(aReadArray)

            If Me.isHart Then
                Value = objOPC.svalue
                'guarda no array os valores atuais do CM e RD
                aArray(0) = Value(5)
                aArray(1) = Value(6)

                'escreve no CM e RD os valores '0'(zero) e '12'
                objOPC.Write(5, "12")   'Set CM value
                System.Threading.Thread.Sleep(10000)
                objOPC.Write(6, "0")    'Set RD value
                System.Threading.Thread.Sleep(15000)
            End If

            System.Diagnostics.Debug.WriteLine("Levar Válvula para Zero")
            objOPC.Write(4, "0")

            System.Threading.Thread.Sleep(iDelay * 1000)

            For iPosition = 0 To 100 Step 10
                System.Diagnostics.Debug.WriteLine("Escrever o Valor " & iPosition & " no Parametro AO.OUT" & " -- " & Now)
                objOPC.Write(4, iPosition.ToString())
                If Me.isHart Then
                    System.Threading.Thread.Sleep(10000)
                End If
                System.Threading.Thread.Sleep(iDelay * 1000)
                Value = objOPC.svalue

                Dim retry As Integer = 0
                ' Only the first pressure is checked for emptiness before all three are appended.
                While (Value(1) = "")
                    System.Threading.Thread.Sleep(5000)
                    System.Diagnostics.Debug.WriteLine("Refazendo Leitura " & retry & " Vezes")
                    Value = objOPC.svalue
                    If retry = 10 Then
                        Throw New Exception("Erro Ao Ler Valores")
                    End If
                    retry += 1
                End While

                If iPosition = 0 Then
                    aValveSignature(0) = Value(1)
                    aValveSignature(1) = Value(2)
                    aValveSignature(2) = Value(3)
                Else
                    aValveSignature(0) = aValveSignature(0) & ";" & Value(1)
                    aValveSignature(1) = aValveSignature(1) & ";" & Value(2)
                    aValveSignature(2) = aValveSignature(2) & ";" & Value(3)
                End If
                Call makeGraf(aValveSignature, 3, strSessionID, 100, 10, False)
            Next

            boolUp = True

            ' Value is not re-read here, so the readings at 100 appear twice in each series, just
            ' as in fHysteresis.
            aValveSignature(0) = aValveSignature(0) & ";" & Value(1)
            aValveSignature(1) = aValveSignature(1) & ";" & Value(2)
            aValveSignature(2) = aValveSignature(2) & ";" & Value(3)
            Call makeGraf(aValveSignature, 3, strSessionID, 100, 10, False)

            For iPosition = 90 To 0 Step -10
                System.Diagnostics.Debug.WriteLine("Escrever o Valor " & iPosition & " no Parametro AO.OUT" & " -- " & Now)


                ' The flag is cleared only after the write at 0, so all ten downward steps are
                ' written.
                If boolUp = True Then
                    objOPC.Write(4, iPosition.ToString())
                End If
                If iPosition = 0 Then

                    boolUp = False
                End If
                If Me.isHart Then
                    System.Threading.Thread.Sleep(10000)
                End If
                System.Threading.Thread.Sleep(iDelay * 1000)
                Value = objOPC.svalue
                aValveSignature(0) = aValveSignature(0) & ";" & Value(1)
                aValveSignature(1) = aValveSignature(1) & ";" & Value(2)
                aValveSignature(2) = aValveSignature(2) & ";" & Value(3)
                Call makeGraf(aValveSignature, 3, strSessionID, 100, 10, False)

            Next

            If Me.isHart Then
                'restauração dos parametros ao seu valor original
                objOPC.Write(5, aArray(0))
                System.Threading.Thread.Sleep(10000)
                objOPC.Write(6, aArray(1))
                System.Threading.Thread.Sleep(10000)
            End If

            ' Stored as graph type 3 with all three series.
            strGrafData = clsCommonDatabase.fInsertGraphIntoDB(aValveSignature, 3, VariantType.Variant)

            If strGrafData <> "" Then
                System.Diagnostics.Debug.WriteLine(strGrafData)
            End If

        Catch exception As Exception
            IPage.AddLineToReport(exception.Message, enumColors.enumERROR, 8, "cMakeGraph - fValveSignature")
            Throw New Exception(exception.Message)
        Finally
            objOPC.FinalizeClass()
            clsCommonDatabase = Nothing
            objOPC = Nothing
            IPage = Nothing
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Steps the output from 0 to 100 and records both the feedback curve and the
    ''' output-minus-feedback deviation at each step. After the sweep a final graph is drawn from
    ''' the deviations, and only the feedback curve is stored, as graph type 7. On HART the two
    ''' parameters are forced to "0" and "9".
    ''' </summary>
    Public Function fAsFoundAsLeft(ByVal strDeviceID As String, ByVal iDelay As Integer, ByVal strSessionID As String) As Boolean

        Dim IPage As AVTerminal.IPageCommunicationClass = Nothing
        Dim iPosition As Integer
        Dim clsCommonDatabase As cCommonDatabase
        Dim objOPC As IOPCCommunication = Nothing

        ' aDeviation is a single String, not an array; it starts as Nothing, so the first &= gives
        ' just the first number.
        Dim aReadArray(2), aAsFoundAsLeft(0), aDeviation, aResume(0), strGrafData, strTag(1), aArray(1) As String
        Dim Value As Object
        Dim boolSavedValuesRead As Boolean


        Try
            clsCommonDatabase = New cCommonDatabase
            objOPC = New IOPCCommunication
            IPage = New AVTerminal.IPageCommunicationClass()

            System.Diagnostics.Debug.WriteLine("Iniciando -- fAsFoundAsLeft")

            If Not fCreateDefaultImage(strSessionID.ToString) Then
                System.Diagnostics.Debug.WriteLine("Erro na fCreateDefaultImage")
            Else
                System.Diagnostics.Debug.WriteLine("Image Default Created")
            End If

            If Me.isHart Then
                strTag = clsCommonDatabase.fGetTagsHart(strDeviceID)
            Else
                strTag(0) = clsCommonDatabase.fGetTagComplete(strDeviceID, "AO")
            End If

            aReadArray(1) = strTag(0) & ".READBACK.VALUE"
            aReadArray(2) = strTag(0) & ".OUT.VALUE"

            If Me.isHart Then
                aReadArray(1) = strTag(1) & ".A4_VAL.VALUE"   'Valor Aplicado
                aReadArray(2) = strTag(0) & ".FLOAT_ARRAY_2[1]" 'Set TV Value
                ReDim Preserve aReadArray(4)
                aReadArray(3) = strTag(1) & ".VIEW_SELECTION"
                aReadArray(4) = strTag(0) & ".U8B_ARRAY_3[18]"
            End If

            objOPC.read(aReadArray)
            If Me.isHart Then
                boolSavedValuesRead = False
                ' Polls every 5 seconds with no limit until both saved parameters read non-empty,
                ' so a device that never answers keeps the test waiting here.
                While Not boolSavedValuesRead
                    Value = objOPC.svalue


                    If Not (Value(3) = "") And Not (Value(4) = "") Then
                        boolSavedValuesRead = True
                    Else
                        boolSavedValuesRead = False
                        Threading.Thread.Sleep(5000)
                    End If

                End While
                aArray(0) = Value(3)
                aArray(1) = Value(4)

                'fixa o valor '0' no parametro criador de mensagens
                objOPC.Write(4, "0")
                System.Threading.Thread.Sleep(10000)
                'fixa o valor '9' no parametro do RD - requisição de dado
                objOPC.Write(3, "9")
                System.Threading.Thread.Sleep(10000)
            End If
            objOPC.Write(2, "0")

            System.Threading.Thread.Sleep(iDelay * 1000)

            System.Diagnostics.Debug.WriteLine("Primeiro Write para 0 -- Baixar a Valvula")
            For iPosition = 0 To 100 Step 10
                System.Diagnostics.Debug.WriteLine("Escrever o Valor " & iPosition & " no Parametro AO.OUT" & " -- " & Now)
                objOPC.Write(2, iPosition.ToString())
                If Me.isHart Then
                    System.Threading.Thread.Sleep(10000)
                End If
                System.Threading.Thread.Sleep(iDelay * 1000)
                Value = objOPC.svalue


                Dim retry As Integer = 0
                While (Value(1) = "")
                    System.Threading.Thread.Sleep(5000)
                    System.Diagnostics.Debug.WriteLine("Refazendo Leitura " & retry & " Vezes")
                    Value = objOPC.svalue
                    If retry = 10 Then
                        Throw New Exception("Erro Ao Ler Valores")
                    End If
                    retry += 1
                End While
                ' Both readings are converted to Decimal; a non-numeric value throws and ends the
                ' test through the Catch.
                Dim valorReadback As Decimal = Value(1)
                Dim valorOut As Decimal = Value(2)

                If Not iPosition = 0 Then
                    ' Each deviation is output minus feedback; for example, output 50 and feedback
                    ' 48.5 add "1.5" to the string.
                    aDeviation = aDeviation & ";" & (valorOut - valorReadback)
                Else
                    aDeviation &= (valorOut - valorReadback)
                End If

                If iPosition = 0 Then
                    ' As in fCharacterization, the first point is a literal "0" rather than the
                    ' reading.
                    aAsFoundAsLeft(0) = "0"
                Else
                    aAsFoundAsLeft(0) = aAsFoundAsLeft(0) & ";" & Value(1)
                End If
                Call makeGraf(aAsFoundAsLeft, 1, strSessionID, 100, 10, False)
            Next

            aResume(0) = aDeviation

            ' The last argument is True only in this call, and the deviation series drawn here
            ' replaces the sweep image for the session.
            Call makeGraf(aResume, 1, strSessionID, 100, 10, True)

            If Me.isHart Then
                'restauração dos parametros ao seu valor original
                If Not aArray(1) = "0" Then
                    objOPC.Write(4, aArray(1).ToString())
                    System.Threading.Thread.Sleep(10000)
                End If
                If Not aArray(0) = "9" Then
                    objOPC.Write(3, aArray(0).ToString())
                    System.Threading.Thread.Sleep(10000)
                End If
            End If

            ' The feedback series is stored as graph type 7, although it was drawn with type 1
            ' above.
            strGrafData = clsCommonDatabase.fInsertGraphIntoDB(aAsFoundAsLeft, 7, VariantType.Variant)

            If strGrafData <> "" Then
                System.Diagnostics.Debug.WriteLine(strGrafData)
            End If
        Catch exception As Exception
            IPage.AddLineToReport(exception.Message, enumColors.enumERROR, 8, "cMakeGraph - fAsFoundAsLeft")
            Throw New Exception(exception.Message)
        Finally
            clsCommonDatabase = Nothing
            objOPC.FinalizeClass()
            objOPC = Nothing
            IPage = Nothing
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Deletes a file named relative to the application base directory, but only if its resolved
    ''' path lies strictly inside that directory. Any other name is ignored without an error.
    ''' </summary>
    Public Sub sDeleteFileGraph(ByVal strFileName As String)

        Dim IPage As AVTerminal.IPageCommunicationClass = Nothing
        System.Diagnostics.Debug.WriteLine("Iniciando -- sDeleteFileGraph")
        Try
            IPage = New AVTerminal.IPageCommunicationClass()

            Dim strBaseDir As String

            strBaseDir = AppDomain.CurrentDomain.BaseDirectory

            ' Ending the root with a separator stops a sibling folder from matching the prefix;
            ' for example, a root of "C:\app" would otherwise match "C:\application\x.gif".
            Dim strRoot As String = Path.GetFullPath(strBaseDir)
            If Not strRoot.EndsWith(Path.DirectorySeparatorChar.ToString) Then
                strRoot = strRoot & Path.DirectorySeparatorChar
            End If
            ' GetFullPath resolves ".." segments, so "..\x.gif" lands outside the root and fails
            ' the check below.
            Dim strTarget As String = Path.GetFullPath(strBaseDir + strFileName)

            ' The target must be longer than the root and start with it, compared without case. An
            ' empty name resolves to the root itself and is skipped, while "zalmerenGraf/abc.gif"
            ' passes.
            If strTarget.Length > strRoot.Length AndAlso String.Compare(strTarget, 0, strRoot, 0, strRoot.Length, True) = 0 Then
                ' A missing file is not an error; nothing happens.
                If IO.File.Exists(strTarget) Then
                    IO.File.Delete(strTarget)
                End If
            End If

        Catch exception As Exception
            System.Diagnostics.Debug.WriteLine("Erro -- " & exception.Message)
            IPage.AddLineToReport(exception.Message, enumColors.enumERROR, 8, "cMakeGraph - fDeleteFileGraph")
            Throw New Exception(exception.Message)
        Finally
            IPage = Nothing
        End Try
        System.Diagnostics.Debug.WriteLine("Finzalizando -- sDeleteFileGraph")
    End Sub

    ''' <summary>
    ''' Reverses the order of tab-separated fields and ends every field with a tab; for example,
    ''' "a&lt;TAB&gt;b&lt;TAB&gt;c" becomes "c&lt;TAB&gt;b&lt;TAB&gt;a&lt;TAB&gt;". The result is
    ''' returned through the function name, which starts as Nothing and so concatenates as an empty
    ''' string.
    ''' </summary>
    Private Function fInverte(ByVal Str As String) As String

        Dim strArray() As String
        Dim i As Integer

        strArray = Split(Str, vbTab)

        For i = UBound(strArray) To 0 Step -1
            fInverte = fInverte & strArray(i) & vbTab
        Next


    End Function

    ''' <summary>
    ''' Timers.Timer raises Elapsed on a thread-pool thread, so this write happens on a different
    ''' thread from the fStepResponse loop that polls the flag; with AutoReset it repeats every
    ''' interval until the timer is disabled.
    ''' </summary>
    Private Sub timerGraph_Elapsed1(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles timerGraph.Elapsed
        bStepResponseComplete = True
    End Sub
End Class
