' Computes subcritical R744 compressor performance for one model, frequency and voltage, and
' returns it as a pipe-delimited string. GetSubCriticalPerf normalizes the requested setting and
' locates the data folder. It then reads the model's first matching rating row, packs its power,
' current and mass-flow coefficients into InputData, and fetches envelope text from a second
' database. Everything goes to objPerf.PerfVals_CO2, whose output fields are reordered, rounded
' and extended with a capacity-to-power ratio and a discharge temperature. With Option Strict Off,
' the string parameters and database values convert implicitly to Double, and a failed conversion
' is an exception that the Catch turns into returned text.
Option Strict Off
Option Explicit On
Partial Public Class PSSManagerCom

    ''' <summary>
    ''' RGSH is read as a return gas temperature or as a superheat, depending on Setting. The result
    ''' has nine fields in this order: capacity, superheat, current, mass flow, power, ratio, return
    ''' gas, discharge temperature and isentropic efficiency.
    ''' </summary>
    Public Function GetSubCriticalPerf(ByVal Model As String, ByVal Frequency As String, ByVal Voltage As String, ByVal Setting As String, ByVal RGSH As Double, ByVal EvapTemp As Double, ByVal GasCoolerOutlet As Double, ByVal EvapSH As Double, ByVal dblDischargePress As Double) As String
        Try
            ' Confirm the Setting
            If Setting.ToLower.Contains("def") Then
                Setting = "Default"
            ElseIf Setting.ToLower.Contains("return") Then
                Setting = "RG"
            Else
                Setting = "SH"
            End If

            Dim strSqlString As String = ""
            Dim strWorkDir As String = ""

            ' Set Working Directory
            strWorkDir = strWorkingDir

            ' With no preset working directory, the install folder under Program Files is tried
            ' first and then the one under Program Files (x86). If neither exists, strWorkDir
            ' stays empty and the database paths begin at \Data.
            If strWorkDir = "" Then
                If System.IO.Directory.Exists("C:\Program Files\Velledex Climate Technologies\Product Selection Software") Then
                    strWorkDir = "C:\Program Files\Velledex Climate Technologies\Product Selection Software"
                ElseIf System.IO.Directory.Exists("C:\Program Files (x86)\Velledex Climate Technologies\Product Selection Software") Then
                    strWorkDir = "C:\Program Files (x86)\Velledex Climate Technologies\Product Selection Software"
                End If
            End If

            ' The same connection string is stored in ConnectionStringCPSEC as well as being used
            ' for the query below.
            Dim strConnString As String = "Provider=Microsoft.Jet.Oledb.4.0; Data Source=" & strWorkDir & "\Data\P.mdb;Jet OLEDB:Database Password=<database-password>;Persist Security Info=False; Jet OLEDB:System Database=" & strWorkDir & "\secpss.exe;User ID=<user-id>;Password=<password>;"
            Dim strConnStringEnv As String
            ConnectionStringCPSEC = strConnString
            Dim strTCPerf_String As String
            Dim strSettingName As String
            Dim strSuperheat As String = ""

            Dim strPower, strCurrent, strMassFlow, strCapacity, strReturnGas As String

            ' These placeholders are overwritten once PerfVals_CO2 returns.
            strPower = FormatNumber("0.0", 1)
            strCurrent = FormatNumber("0.0", 1)

            strMassFlow = FormatNumber("0.0", 1)

            Dim TempTable As DataTable = New DataTable

            Dim strMessage As String = ""

            ' The computed Type column is VID when the application code is in the listed set, the
            ' model starts with z and its third character is d. It is VI for the listed set
            ' otherwise, and Normal for anything else. NoOfUnloaders maps Unloader 1 to One Bank
            ' and 2 to Two Bank, and every other value to NA.
            strSqlString = "SELECT " & _
                            "DISTINCT CompressorList.FC_RatingRefNo, CompressorList.FC_Model, CompressorList.FC_Refrigerant, CompressorList.FC_Frequency, " & _
                            "CompressorList.FC_CFH, CompressorList.Unloader, " & _
                            "dbo_Rating.RT_ApprVoltageCodes, dbo_Rating.RT_TestedVolts, dbo_Rating.RT_Phase, " & _
                            "dbo_Rating.RT_Subcool, dbo_Rating.RT_Superheat, dbo_Rating.RT_ConstSuperHeat, " & _
                            "dbo_Rating.RT_ReturnGasTemp, dbo_Rating.RT_ConstRG, dbo_Rating.RT_MinCond, " & _
                            "dbo_Rating.RT_MaxCond, dbo_Rating.RT_MinEvap, dbo_Rating.RT_MaxEvap, dbo_Rating.RT_Ambient, " & _
                            "dbo_Rating.RT_DemCool, dbo_Rating.RT_Booster, dbo_Rating.RT_TwoStg, " & _
                            "dbo_Rating.RT_TwoStgwSC, dbo_Rating.RT_C0, " & _
                            "dbo_Rating.RT_C1, dbo_Rating.RT_C2, dbo_Rating.RT_C3, dbo_Rating.RT_C4, dbo_Rating.RT_C5, " & _
                            "dbo_Rating.RT_C6, dbo_Rating.RT_C7, dbo_Rating.RT_C8, dbo_Rating.RT_C9, dbo_Rating.RT_W0, dbo_Rating.RT_W1, " & _
                            "dbo_Rating.RT_W2, dbo_Rating.RT_W3, dbo_Rating.RT_W4, dbo_Rating.RT_W5, dbo_Rating.RT_W6, " & _
                            "dbo_Rating.RT_W7, dbo_Rating.RT_W8, dbo_Rating.RT_W9, dbo_Rating.RT_A0, dbo_Rating.RT_A1, dbo_Rating.RT_A2, " & _
                            "dbo_Rating.RT_A3, dbo_Rating.RT_A4, dbo_Rating.RT_A5, dbo_Rating.RT_A6, dbo_Rating.RT_A7, dbo_Rating.RT_A8, " & _
                            "dbo_Rating.RT_A9, dbo_Rating.RT_M0, dbo_Rating.RT_M1, dbo_Rating.RT_M2, dbo_Rating.RT_M3, dbo_Rating.RT_M4, " & _
                            "dbo_Rating.RT_M5, dbo_Rating.RT_M6, dbo_Rating.RT_M7, dbo_Rating.RT_M8, dbo_Rating.RT_M9, dbo_Rating.RT_MidDew, " & _
                            "dbo_Rating.RT_Accuracy, dbo_Rating.RT_Template, ProductType.Product_Type_Description, PublicationCode.Pub_Code_Description, " & _
                            "CompressorList.FC_PubCode, dbo_Rating.RT_Application, dbo_Rating.RT_ProdType," & _
                            "dbo_Rating.RT_RoundingMethod," & _
                            " CompressorList.FC_Application, dbo_Rating.RT_PubPerfNo, " & _
                            "IIf([FC_Application] In ('MM','LM','HG','HI','AE','LV','MV','HV','HE') And Left([FC_Model],1)=" & _
                            "'z' And Mid([FC_Model],3,1)='d','VID',IIf([FC_Application] In ('MM','LM','HG','HI','AE','LV','MV','HV','HE'),'VI','Normal')) " & _
                            "AS Type, dbo_Rating.RT_RecordDate, Application.ApplicationDescription, " & _
                            "Application.ApplicationAbbreviation, CompressorList.RLA1 AS RLA, CompressorList.HiLRA1 AS LRA, " & _
                            "Application.EvapTemp AS EvapTemp," & _
                            "Application.CondTemp AS CondTemp," & _
                            "NominalVoltage, LTrim(RTrim([NominalVoltage])) AS Expr1, " & _
                            "IIf([Unloader]>0,IIf([Unloader]=1,'One Bank',IIf([Unloader]=2,'Two Bank','NA')),'NA') AS NoOfUnloaders "

            strSqlString += ",CompressorList.FC_Family as FCFamily" & _
            ",CompressorList.FC_ProductLine as CompressorFamily" & _
            ",CompressorList.FC_HP as HorsePower" & _
            ",CompressorList.FC_MCC" & _
            ",CompressorList.ZXModel" & _
            ",CompressorList.FC_Tandem as FCTandem" & _
            ",CompressorList.FC_Unloader1 as FCUnloader1" & _
            ",CompressorList.FC_Unloader2 as FCUnloader2" & _
            " FROM ((CompressorList INNER JOIN (dbo_Rating INNER JOIN ProductType ON dbo_Rating.RT_ProdType = ProductType.Product_Type_ID) " & _
                            "ON CompressorList.FC_RatingRefNo = dbo_Rating.RT_RatingRefNo) INNER JOIN PublicationCode ON CompressorList.FC_PubCode = " & _
                            "PublicationCode.Pub_code) INNER JOIN Application ON CompressorList.FC_Application = Application.ApplicationCode"

            ' Single quotes in Model and Voltage are doubled so each stays one SQL string literal.
            ' CInt(Frequency) throws on non-numeric text, which ends in the Catch. Only R744
            ' ratings ('744') match, and VS, ZPV and T model prefixes are excluded.
            strSqlString = strSqlString & " WHERE FC_Model Not like 'VS%' and FC_Model Not like 'ZPV%' AND FC_Model Not like 'T%' AND  FC_Model='" & Replace(Model, "'", "''") & "' And FC_Refrigerant = '744' And FC_Frequency = " & CInt(Frequency) & " And " & _
            "NominalVoltage = '" & Replace(Voltage, "'", "''") & "'"

            strSqlString += " AND (FC_PubCode in ('PRE','Pre','P','O','R','N','Y','W','E','C','A','F','X') or ZXModel = 1) ORDER BY FC_Model"


            TempTable = clsDataAccessLayer.GetDatatable(strConnString, CommandType.Text, strSqlString)

            ' The no-model message uses the same padded shape as the Catch return.
            If TempTable.Rows.Count = 0 Then
                strMessage = "No Model Found. Select another Model."
                Return strMessage & "| | | | | | | | | | | | | | | | | | | | | | | | | | | | "
            End If

            ' Only the first row is used. When several rating rows survive DISTINCT, ORDER BY
            ' FC_Model does not decide which one comes first among rows with the same model.
            InputData.Application = TempTable.Rows(0)("FC_Application").ToString

            InputData.Model = Model
            InputData.Frequency = Frequency

            Dim strColumnToCheck, strFieldSuffix As String
            Dim strConstRG As String

            strConstRG = "N"

            Dim dataRow As DataRow

            dataRow = TempTable.Rows(0)
            ' Each coefficient string starts with a bar and gets one value plus a bar per matching
            ' column, giving for example "|w0|w1|...|w9|". The column order comes from the SELECT
            ' list.
            InputData.PowerCoeff = "|"
            InputData.CurrentCoeff = "|"
            InputData.MFCoeff = "|"
            For Each dataColumn As DataColumn In TempTable.Columns
                strColumnToCheck = dataColumn.ColumnName
                ' Only five-character names such as RT_W3 pass this test. The letter after the
                ' underscore selects the string, so W, A and M columns are packed and RT_C0 to
                ' RT_C9 match no case and are ignored.
                If (strColumnToCheck.Length = 5 And strColumnToCheck.IndexOf("RT_") >= 0) Then
                    strFieldSuffix = strColumnToCheck.Substring(strColumnToCheck.IndexOf("_") + 1, 1)

                    Select Case strFieldSuffix
                        Case "W"
                            InputData.PowerCoeff = InputData.PowerCoeff & dataRow(strColumnToCheck).ToString & "|"
                        Case "A"
                            InputData.CurrentCoeff = InputData.CurrentCoeff & dataRow(strColumnToCheck).ToString & "|"
                        Case "M"
                            InputData.MFCoeff = InputData.MFCoeff & dataRow(strColumnToCheck).ToString & "|"

                    End Select
                End If

            Next
            InputData.ConstRG = dataRow("rt_ConstRG")
            InputData.SC_File = dataRow("rt_Subcool")
            InputData.SH_File = dataRow("rt_SuperHeat")
            ' A null or empty return gas temperature in the rating falls back to 65.
            InputData.RG_File = IIf(IsDBNull(dataRow("rt_ReturnGasTemp")), 65, IIf(dataRow("rt_ReturnGasTemp").ToString = "", 65, dataRow("rt_ReturnGasTemp").ToString))
            ' For example, Setting "Return Gas" with RGSH 20 and EvapTemp -10 gives return gas 20
            ' and superheat 30. SH with RGSH 10 and EvapTemp -10 gives return gas 0 and superheat
            ' 10. Default takes both values from the rating row.
            If Setting.ToLower = "rg" Then
                strSettingName = "RG"
                InputData.ReturnGasTemp = RGSH
                InputData.SuperHeat = RGSH - EvapTemp

            ElseIf Setting.ToLower = "sh" Then
                strSettingName = "SH"
                InputData.ReturnGasTemp = RGSH + EvapTemp
                InputData.SuperHeat = RGSH
            Else
                strSettingName = "Y"
                InputData.ReturnGasTemp = dataRow("RT_ReturnGasTemp")
                InputData.SuperHeat = dataRow("RT_Superheat")
            End If

            ' The flag handed to PerfVals_CO2 is the opposite of the rating's ConstRG text: a
            ' value starting with y yields "N", and anything else yields "Y".
            If InputData.ConstRG.Trim.ToLower.StartsWith("y") Then
                strConstRG = "N"
            Else
                strConstRG = "Y"
            End If
            InputData.Phase = dataRow("rt_Phase")
            InputData.ProdType = dataRow("rt_ProdType")
            ' A null tested voltage falls back to 460.
            InputData.TestedVolts = IIf(IsDBNull(dataRow("rt_TestedVolts")), 460, dataRow("rt_TestedVolts"))
            InputData.UseVoltCode = GetUseVoltCode_ByModel(dataRow("NominalVoltage"))
            InputData.RTTemplate = dataRow("rt_template")
            dataRow = Nothing

            ' Fetch Env data from table
            strConnStringEnv = "Provider=Microsoft.Jet.Oledb.4.0; Data Source=" & strWorkDir & "\Data\E.mdb;Jet OLEDB:Database Password=<database-password>;Persist Security Info=False; Jet OLEDB:System Database=" & strWorkDir & "\secpss.exe;User ID=<user-id>;Password=<password>;"
            ' Both calls pass identical arguments and differ only in the key read from the result:
            ' EnvData or RestrictEnvData.
            InputData.EnvString = GetEnvData(strConnStringEnv, InputData.RTTemplate, False, Nothing, Nothing, Nothing)("EnvData")
            InputData.RestrictEnvString = GetEnvData(strConnStringEnv, InputData.RTTemplate, False, Nothing, Nothing, Nothing)("RestrictEnvData")

            ' The path is set and the R744 standard properties are initialized before PerfVals_CO2
            ' runs. dblDischargePress is passed in two argument positions.
            objPerf.SetPath(strWorkDir)

            objPerf.InitializeRefProps_Standard("R744")

            strTCPerf_String = objPerf.PerfVals_CO2(InputData.TestedVolts, Frequency, InputData.UseVoltCode, InputData.Phase, InputData.ProdType, InputData.RG_File, InputData.SH_File, strConstRG, EvapTemp, GasCoolerOutlet, InputData.SuperHeat, InputData.ReturnGasTemp, dblDischargePress, InputData.PowerCoeff, InputData.CurrentCoeff, InputData.MFCoeff, EvapSH, InputData.EnvString, InputData.RestrictEnvString, False, dblDischargePress, False, "", "", False).ToString()
            ' Fields of the split result used below: 2 capacity, 3 power, 4 current, 5 mass flow,
            ' 7 isentropic efficiency, 10 superheat and 11 return gas.
            Dim strPerformanceArr() As String = strTCPerf_String.Split("|")

            strCapacity = FormatNumber(strPerformanceArr(2), 0)
            strPower = FormatNumber(strPerformanceArr(3), 0)
            strCurrent = FormatNumber(strPerformanceArr(4), 1)
            strMassFlow = FormatNumber(strPerformanceArr(5), 0)
            strSuperheat = FormatNumber(strPerformanceArr(10), 0)
            strReturnGas = FormatNumber(strPerformanceArr(11), 0)

            ' The ratio uses the unrounded capacity and power. For example, 12000 / 4000 formats
            ' as 3.00.
            Dim strRatio As String = FormatNumber(CDbl(strPerformanceArr(2)) / CDbl(strPerformanceArr(3)), 2)
            Dim strIsenEfficiency As String = FormatNumber(strPerformanceArr(7), 1)

            ' The discharge temperature calculation receives the isentropic efficiency already
            ' rounded to one decimal, not the raw field.
            Dim strDischargeTemp As String = FormatNumber(calcCO2SubcriticalDischargeTemp(EvapTemp, GasCoolerOutlet, InputData.ReturnGasTemp, strIsenEfficiency), 1)

            ' This order differs from the order in which the fields were parsed, so callers must
            ' index by the order listed on the method.
            strTCPerf_String = strCapacity & "|" & strSuperheat & "|" & strCurrent & "|" & strMassFlow & "|" & strPower & "|" & strRatio & "|" & strReturnGas & "|" & strDischargeTemp & "|" & strIsenEfficiency

            Return strTCPerf_String
        Catch ex As Exception

            ' Any exception in the body, including conversion and database errors, comes back as
            ' its message followed by empty pipe-separated fields instead of propagating.
            Return ex.Message & "| | | | | | | | | | | | | | | | | | | | | | | | | | | | "

        End Try

    End Function


End Class
