' Looks up the rating record for a CO2 (refrigerant 744) compressor by model, frequency and
' nominal voltage, then computes its transcritical performance at the given evaporating
' temperature, gas cooler outlet and discharge pressure. The first matching database row supplies
' the power, current and mass-flow coefficients and the rated defaults, which are stored on the
' shared InputData object. Envelope data comes from a second database. objPerf then produces the
' raw values that are formatted into one pipe-delimited string. On a missing model or any
' exception, it returns the message followed by a run of blank pipe-separated fields instead of
' throwing.
Imports System.IO
Partial Public Class PSSManagerCom

    ''' <summary>
    ''' RGSH is read as a return gas temperature or as a superheat, depending on Setting; the result
    ''' is text, never an exception.
    ''' </summary>
    Public Function GetTCPerf(ByVal Model As String, ByVal Frequency As String, ByVal Voltage As String, ByVal Setting As String, ByVal RGSH As Double, ByVal EvapTemp As Double, ByVal GasCoolerOutlet As Double, ByVal EvapSH As Double, ByVal dblDischargePress As Double) As String
        Dim sSQL As String
        Dim dt As DataTable
        Dim ColumnName As String
        Dim Letter As String
        Dim ReturnGasTemp As String
        Dim SC_string As String
        Dim allPerfvals() As String
        Dim ConnectionStringTC As String
        Dim SettingName As String
        Dim COP As String
        Dim MassFlow As String
        Dim Superheat As String
        Dim Subcooling As String
        Dim IsenEfficiency As String
        Dim DischargeTemp As String
        Dim HEX_Capacity As String
        Dim HEX_Power As String
        Dim strDataFolder As String
        Try
            ' Any Setting that contains neither "def" nor "return" becomes "SH", including an
            ' empty string; a Nothing Setting throws here and ends up in the Catch.
            If Setting.ToLower.Contains("def") Then
                Setting = "Default"
            ElseIf Setting.ToLower.Contains("return") Then
                Setting = "RG"
            Else
                Setting = "SH"
            End If
            ' If strWorkingDir is empty and neither install folder exists, strDataFolder stays
            ' empty and the database paths begin at "\Data\".
            strDataFolder = strWorkingDir
            If strDataFolder = "" Then
                If Directory.Exists("C:\Program Files\Velledex Climate Technologies\Product Selection Software") Then
                    strDataFolder = "C:\Program Files\Velledex Climate Technologies\Product Selection Software"
                ElseIf Directory.Exists("C:\Program Files (x86)\Velledex Climate Technologies\Product Selection Software") Then
                    strDataFolder = "C:\Program Files (x86)\Velledex Climate Technologies\Product Selection Software"
                End If
            End If
            ' This assigns a connection string that is not declared in this method, so other code
            ' that reads it sees the P.mdb path built here.
            ConnectionStringCPSEC = "Provider=Microsoft.Jet.Oledb.4.0; Data Source=" & strDataFolder & "\Data\P.mdb;Jet OLEDB:Database Password=YOUR_DB_PASSWORD;Persist Security Info=False; Jet OLEDB:System Database=" & strDataFolder & "\secpss.exe;User ID=YOUR_USER_ID;Password=YOUR_PASSWORD;"
            ' These placeholders are all overwritten below on success; they only matter if a later
            ' step throws first.
            Subcooling = FormatNumber("0.0", 1)

            DischargeTemp = FormatNumber("0.0", 1)

            IsenEfficiency = FormatNumber("0.0", 1)
            dt = New DataTable
            SettingName = ""
            ' The computed Type column is 'VID' when the application code is in the listed set,
            ' the model starts with 'z' and its third character is 'd'; it is 'VI' for the listed
            ' set otherwise, and 'Normal' for the rest. NoOfUnloaders maps 1 to 'One Bank', 2 to
            ' 'Two Bank' and anything else to 'NA'.
            sSQL = "SELECT DISTINCT CompressorList.FC_RatingRefNo, CompressorList.FC_Model, " & _
               "CompressorList.FC_Refrigerant, CompressorList.FC_Frequency, CompressorList.FC_CFH, " & _
               "CompressorList.Unloader, dbo_Rating.RT_ApprVoltageCodes, dbo_Rating.RT_TestedVolts, " & _
               "dbo_Rating.RT_Phase, dbo_Rating.RT_Subcool, dbo_Rating.RT_Superheat, " & _
               "dbo_Rating.RT_ConstSuperHeat, dbo_Rating.RT_ReturnGasTemp, dbo_Rating.RT_ConstRG, " & _
               "dbo_Rating.RT_MinCond, dbo_Rating.RT_MaxCond, dbo_Rating.RT_MinEvap, dbo_Rating.RT_MaxEvap, " & _
               "dbo_Rating.RT_Ambient, dbo_Rating.RT_DemCool, dbo_Rating.RT_Booster, dbo_Rating.RT_TwoStg, " & _
               "dbo_Rating.RT_TwoStgwSC, dbo_Rating.RT_C0, dbo_Rating.RT_C1, dbo_Rating.RT_C2, dbo_Rating.RT_C3, " & _
               "dbo_Rating.RT_C4, dbo_Rating.RT_C5, dbo_Rating.RT_C6, dbo_Rating.RT_C7, dbo_Rating.RT_C8, " & _
               "dbo_Rating.RT_C9, dbo_Rating.RT_W0, dbo_Rating.RT_W1, dbo_Rating.RT_W2, dbo_Rating.RT_W3, " & _
               "dbo_Rating.RT_W4, dbo_Rating.RT_W5, dbo_Rating.RT_W6, dbo_Rating.RT_W7, dbo_Rating.RT_W8, " & _
               "dbo_Rating.RT_W9, dbo_Rating.RT_A0, dbo_Rating.RT_A1, dbo_Rating.RT_A2, dbo_Rating.RT_A3, " & _
               "dbo_Rating.RT_A4, dbo_Rating.RT_A5, dbo_Rating.RT_A6, dbo_Rating.RT_A7, dbo_Rating.RT_A8, " & _
               "dbo_Rating.RT_A9, dbo_Rating.RT_M0, dbo_Rating.RT_M1, dbo_Rating.RT_M2, dbo_Rating.RT_M3, " & _
               "dbo_Rating.RT_M4, dbo_Rating.RT_M5, dbo_Rating.RT_M6, dbo_Rating.RT_M7, dbo_Rating.RT_M8, " & _
               "dbo_Rating.RT_M9, dbo_Rating.RT_MidDew, dbo_Rating.RT_Accuracy, dbo_Rating.RT_Template, " & _
               "ProductType.Product_Type_Description, PublicationCode.Pub_Code_Description, " & _
               "CompressorList.FC_PubCode, dbo_Rating.RT_Application, dbo_Rating.RT_ProdType," & _
               "dbo_Rating.RT_RoundingMethod, CompressorList.FC_Application, dbo_Rating.RT_PubPerfNo, IIf" & _
               "([FC_Application] In ('MM','LM','HG','HI','AE','LV','MV','HV','HE') " & _
               "And Left([FC_Model],1)='z' And Mid([FC_Model],3,1)='d','VID'," & _
               "IIf([FC_Application] In ('MM','LM','HG','HI','AE','LV','MV','HV','HE'),'VI','Normal')) " & _
               "AS Type, dbo_Rating.RT_RecordDate, Application.ApplicationDescription, Application.ApplicationAbbreviation, " & _
               "CompressorList.RLA1 AS RLA, CompressorList.HiLRA1 AS LRA, Application.EvapTemp AS EvapTemp,Application.CondTemp AS CondTemp," & _
               "NominalVoltage, LTrim(RTrim([NominalVoltage])) AS Expr1, " & _
               "IIf([Unloader]>0,IIf([Unloader]=1,'One Bank',IIf([Unloader]=2,'Two Bank','NA')),'NA') AS NoOfUnloaders "
            sSQL &= ",CompressorList.FC_Family as FCFamily,CompressorList.FC_ProductLine as CompressorFamily,CompressorList.FC_HP as HorsePower,CompressorList.FC_MCC,CompressorList.ZXModel" & _
                    ",CompressorList.FC_Tandem as FCTandem,CompressorList.FC_Unloader1 as FCUnloader1,CompressorList.FC_Unloader2 as FCUnloader2 FROM ((CompressorList " & _
                    "INNER JOIN (dbo_Rating INNER JOIN ProductType ON dbo_Rating.RT_ProdType = ProductType.Product_Type_ID) " & _
                    "ON CompressorList.FC_RatingRefNo = dbo_Rating.RT_RatingRefNo) INNER JOIN PublicationCode ON " & _
                    "CompressorList.FC_PubCode = PublicationCode.Pub_code) INNER JOIN Application ON CompressorList.FC_Application = Application.ApplicationCode"

            ' Single quotes in Model and Voltage are doubled so they stay inside the SQL literals;
            ' Val turns a Frequency such as "60Hz" into 60 and non-numeric text into 0.
            sSQL &= " WHERE FC_Model Not like 'VS%' and FC_Model Not like 'ZPV%' AND FC_Model Not like 'T%' AND " & _
                    " FC_Model='" & Replace(Model, "'", "''") & "' And FC_Refrigerant = '744' And FC_Frequency = " & _
                    Val(Frequency) & " And NominalVoltage = '" & Replace(Voltage, "'", "''") & "'"

            ' A row passes when its publication code is in the list or when it is flagged as a ZX
            ' model.
            sSQL &= " AND (FC_PubCode in ('PRE','Pre','P','O','R','N','Y','W','E','C','A','F','X') or ZXModel = 1) ORDER BY FC_Model"

            dt = clsDataAccessLayer.GetDatatable(ConnectionStringCPSEC, CommandType.Text, sSQL)

            ' The trailing blank fields keep the reply splittable on "|" like the error reply in
            ' the Catch.
            If dt.Rows.Count = 0 Then
                Return "No Model Found. Select another Model.| | | | | | | | | | | | | | | | | | | | | | | | | | | | "
            End If

            ' Only the first returned row is used, even when DISTINCT leaves several rows for the
            ' same model.
            InputData.Application = dt.Rows(0)("FC_Application").ToString()
            InputData.Model = Model

            InputData.Frequency = Frequency
            SC_string = "N"

            With dt.Rows(0)
                ' Each coefficient string starts with "|" and gets one value plus "|" per matching
                ' column, giving the form "|w0|w1|...|w9|" in SELECT column order.
                InputData.PowerCoeff = "|"
                InputData.CurrentCoeff = "|"
                InputData.MFCoeff = "|"

                For Each column As DataColumn In dt.Columns
                    ColumnName = column.ColumnName

                    ' Five-character RT_ names such as RT_W3 match; the RT_C columns also match
                    ' but fall through the Select Case unused.
                    If ColumnName.Length = 5 And ColumnName.IndexOf("RT_") >= 0 Then
                        Letter = ColumnName.Substring(ColumnName.IndexOf("_") + 1, 1)
                        Select Case Letter
                            Case "W"
                                InputData.PowerCoeff = InputData.PowerCoeff & .Item(ColumnName).ToString & "|"
                            Case "A"
                                InputData.CurrentCoeff = InputData.CurrentCoeff & .Item(ColumnName).ToString & "|"
                            Case "M"
                                InputData.MFCoeff = InputData.MFCoeff & .Item(ColumnName).ToString & "|"
                        End Select

                    End If
                Next
                InputData.ConstRG = .Item("rt_ConstRG")
                InputData.SC_File = .Item("rt_Subcool")
                InputData.SH_File = .Item("rt_SuperHeat")
                ' The rated return gas temperature defaults to 65 when the column is null or
                ' empty.
                InputData.RG_File = IIf(IsDBNull(.Item("rt_ReturnGasTemp")), 65, IIf(.Item("rt_ReturnGasTemp").ToString = "", 65, .Item("rt_ReturnGasTemp").ToString))
                ' With Setting "RG", RGSH 65 and EvapTemp 20, superheat becomes 45; with "SH" and
                ' RGSH 20, return gas becomes 40; "Default" takes both values from the rating row.
                If Setting.ToLower() = "rg" Then
                    SettingName = "RG"
                    InputData.ReturnGasTemp = RGSH
                    InputData.SuperHeat = RGSH - EvapTemp
                ElseIf Setting.ToLower() = "sh" Then
                    SettingName = "SH"
                    InputData.ReturnGasTemp = RGSH + EvapTemp
                    InputData.SuperHeat = RGSH
                Else
                    SettingName = "Y"
                    InputData.ReturnGasTemp = .Item("RT_ReturnGasTemp")
                    InputData.SuperHeat = .Item("RT_Superheat")
                End If
                ' A constant-return-gas rating sends "N" to the performance call, and every other
                ' rating sends "Y".
                If InputData.ConstRG.Trim.ToLower.StartsWith("y") Then
                    SC_string = "N"
                Else
                    SC_string = "Y"
                End If

                InputData.Phase = .Item("rt_Phase")
                InputData.ProdType = .Item("rt_ProdType")
                ' A null tested voltage is treated as 460.
                InputData.TestedVolts = IIf(IsDBNull(.Item("rt_TestedVolts")), 460, .Item("rt_TestedVolts"))
                InputData.UseVoltCode = GetUseVoltCode_ByModel(.Item("NominalVoltage"))
                InputData.RTTemplate = .Item("rt_template")
            End With

            ' Envelope data is read from E.mdb, a separate database in the same Data folder,
            ' through the same security file.
            ConnectionStringTC = "Provider=Microsoft.Jet.Oledb.4.0; Data Source=" & strDataFolder & "\Data\E.mdb;Jet OLEDB:Database Password=YOUR_DB_PASSWORD;Persist Security Info=False; Jet OLEDB:System Database=" & strDataFolder & "\secpss.exe;User ID=YOUR_USER_ID;Password=YOUR_PASSWORD;"

            InputData.EnvString = GetEnvData(ConnectionStringTC, InputData.RTTemplate, False, Nothing, Nothing, Nothing)("EnvData")
            InputData.RestrictEnvString = GetEnvData(ConnectionStringTC, InputData.RTTemplate, False, Nothing, Nothing, Nothing)("RestrictEnvData")

            ' The data path must be set and the R744 properties loaded before PerfVals_CO2 is
            ' called; its pipe-delimited result is split so fields 2 to 5, 7, 10 and 11 can be
            ' picked by position.
            objPerf.SetPath(strDataFolder)
            objPerf.InitializeRefProps_Standard("R744")
            allPerfvals = objPerf.PerfVals_CO2(InputData.TestedVolts, Frequency, InputData.UseVoltCode, InputData.Phase, InputData.ProdType, InputData.RG_File, InputData.SH_File, SC_string, EvapTemp, GasCoolerOutlet, InputData.SuperHeat, InputData.ReturnGasTemp, 0, InputData.PowerCoeff, InputData.CurrentCoeff, InputData.MFCoeff, EvapSH, InputData.EnvString, InputData.RestrictEnvString, True, dblDischargePress, False, "", "", False).ToString.Split("|")

            'Extract the performance values out
            HEX_Capacity = FormatNumber(allPerfvals(2), 0)

            HEX_Power = FormatNumber(allPerfvals(3), 0)
            Subcooling = FormatNumber(allPerfvals(4), 1)
            MassFlow = FormatNumber(allPerfvals(5), 0)
            Superheat = FormatNumber(allPerfvals(10), 0)
            ReturnGasTemp = FormatNumber(allPerfvals(11), 0)
            ' COP uses the raw capacity and power fields, not the rounded strings, so 30000 /
            ' 10000 gives 3.00.
            COP = FormatNumber(allPerfvals(2) / allPerfvals(3), 2)
            ' The discharge temperature is given the already formatted power and mass-flow strings
            ' and the return gas temperature from InputData, not the one returned by the
            ' performance call.
            DischargeTemp = FormatNumber(calcCO2DischargeTemp(EvapTemp, InputData.ReturnGasTemp, HEX_Power, MassFlow, dblDischargePress), 1)
            ' The reply joins nine fields in the order capacity, superheat, subcooling, mass flow,
            ' power, COP, return gas temperature, discharge temperature and isentropic efficiency,
            ' which differs from the order of extraction.
            IsenEfficiency = FormatNumber(allPerfvals(7), 1)

            'Format output and pass back
            GetTCPerf = HEX_Capacity & "|" & Superheat & "|" & Subcooling & "|" & MassFlow & "|" & HEX_Power & "|" & COP & "|" & ReturnGasTemp & "|" & DischargeTemp & "|" & IsenEfficiency
        Catch ex As Exception
            ' Callers get the exception text in the first field instead of an exception, so they
            ' must check that field before using the numbers.
            Return ex.Message & "| | | | | | | | | | | | | | | | | | | | | | | | | | | | "
        End Try
    End Function

End Class
