' Computes one compressor rating for a set of operating conditions and returns it as a single
' pipe-delimited text line. GetData_KW finds the model's rating records in P.mdb and narrows them
' by refrigerant, frequency and voltage. It then picks one application from the evaporating
' temperature and the injection type, and copies that row's coefficients and settings into the
' shared InputData member. After choosing a template and envelope data, and optionally converting
' to midpoint temperatures, it calls one of objPerf's performance routines chosen by application.
' It then adds discharge temperature, displacement, oil quantity, an unloader label and heat
' rejection, while objPerf.UseNewSITEquation is shared state that it sets and always resets.
Partial Public Class PSSManagerCom

#Region "Macros Checksum"

    ''' <summary>
    ''' Always returns a string split by "|": on success the rating fields in a fixed order (29 for
    ''' vapor-injection applications, 27 otherwise), and on failure a message followed by blank
    ''' pipe-separated fields, so callers can split every result the same way. Setting,
    ''' nonVI_VI_LiqIn and EconSettings are free text and are normalized first. RGSH is a return-gas
    ''' temperature or a superheat depending on Setting. CondenserSC defaults to 10 and
    ''' EconSC_LiqTemp to 0.
    ''' </summary>
    Public Function GetData_KW(ByVal Key As String, ByVal Model As String, ByVal Refrigerant As String, ByVal Voltage As String, ByVal Frequency As Integer, ByVal CondTemp As Double, ByVal EvapTemp As Double, ByVal Subcooling As Double, ByVal Setting As String, ByVal RGSH As Double, _
                            ByVal EvapSH As Double, ByVal nonVI_VI_LiqIn As String, ByVal IsMidPoint As Boolean, Optional ByVal EconSettings As String = "Auto", Optional ByVal EconSC_LiqTemp As Double = 0, Optional ByVal CondenserSC As Double = 10) As String

        ' The outer Try exists only for its Finally, which clears objPerf.UseNewSITEquation on
        ' every exit, including the early Returns and the Catch below, so a later call never
        ' inherits the flag set for this model.
        Try

            Dim dt As DataTable
            Dim sql As String
            Dim Temp, Temp1, strConn, strConnE As String
            Dim Row As DataRow
            Dim col As DataColumn
            Dim coeff As String
            Dim strMiscPwr As String
            Dim dtRatingSections As DataTable

            Dim ResultsLines(), StrResults, strWorkingDir As String

            Dim strOutputText_All As String
            Dim UCDischargeTemp, UCActualPwrFlip As String
            Dim Heating, WaterCooled, TotalCapacity, COP, EER As String
            Dim Discharge, Displacement, Quantity, Unloaders, Amp, LRA, MCC As String
            Dim Carnot_COP As String
            Dim strSum As String
            Dim HPR As String
            Dim UChipDischarge As String
            Dim CalculatedRGSH As String
            Dim Tevap_Midpoint As String
            Dim Tcond_Midpoint As String
            Dim dMidpointResults As String
            Dim qc As Double()

            Dim IsR407C As Boolean

            Dim SelectedTemplate As String
            Dim sn As Integer
            Dim i As Integer


            ' Any exception in the steps below, such as a null column, a model shorter than three
            ' characters or an unparsable result field, is caught at the end and returned as its
            ' message plus blank fields rather than thrown to the caller.
            Try

                ' Convert Setting 
                If Setting.ToLower.Contains("def") Then
                    ' Matching is by substring on the lower-cased text, checked in order: "Default
                    ' Settings" becomes Default, "Return Gas" becomes RG, and anything else,
                    ' including an empty string, becomes SH.
                    Setting = "Default"
                ElseIf Setting.ToLower.Contains("return") Then
                    Setting = "RG"
                Else
                    Setting = "SH"
                End If

                ' convert non_VI and Vapor Injection to liq inj
                If nonVI_VI_LiqIn.ToLower.Contains("liq") Then
                    ' Only text containing "liq" is rewritten. Other values such as "VI" or
                    ' "non-VI" are kept as given, and the application search below tests them with
                    ' StartsWith("liq") and StartsWith("vi").
                    nonVI_VI_LiqIn = "liq inj"
                End If

                ' convert EconSettings
                If EconSettings.ToLower.Contains("auto") Then
                    ' Auto is tested first, so text containing both "auto" and "subcool" becomes
                    ' Auto. Any value matching neither word, including an empty string, falls to
                    ' Const Liq. After this, EconSettings holds exactly one of these three values.
                    EconSettings = "Auto"
                ElseIf EconSettings.ToLower.Contains("subcool") Then
                    EconSettings = "Const SC"
                Else
                    EconSettings = "Const Liq"
                End If

                ' The instance's working directory is preferred. When it is empty, the install
                ' folder under Program Files is tried, then the one under Program Files (x86). If
                ' neither exists the directory stays empty and the database paths below become
                ' "\Data\...".
                strWorkingDir = Me.strWorkingDir

                If strWorkingDir = "" Then
                    If IO.Directory.Exists("C:\Program Files\Velledex Climate Technologies\Product Selection Software") = True Then
                        strWorkingDir = "C:\Program Files\Velledex Climate Technologies\Product Selection Software"
                    Else
                        If IO.Directory.Exists("C:\Program Files (x86)\Velledex Climate Technologies\Product Selection Software") = True Then
                            strWorkingDir = "C:\Program Files (x86)\Velledex Climate Technologies\Product Selection Software"
                        End If

                    End If
                End If

                ' Connection to the E-file
                strConn = "Provider=Microsoft.Jet.Oledb.4.0; Data Source=" & strWorkingDir & "\Data\E.mdb;Jet OLEDB:Database Password=<database-password>;Persist Security Info=False; Jet OLEDB:System Database=" & strWorkingDir & "\secpss.exe;User ID=<user-id>;Password=<password>;"

                ' Connection to the P-file
                strConnE = "Provider=Microsoft.Jet.Oledb.4.0; Data Source=" & strWorkingDir & "\Data\P.mdb;Jet OLEDB:Database Password=<database-password>;Persist Security Info=False; Jet OLEDB:System Database=" & strWorkingDir & "\secpss.exe;User ID=<user-id>;Password=<password>;"

                ' The P.mdb connection is also stored in the class member ConnectionStringCPSEC
                ' before any lookup runs. The model, rating, displacement and oil queries in this
                ' method all use strConnE, while strConn (E.mdb) is used only for envelope data.
                ConnectionStringCPSEC = strConnE
                dt = New DataTable
                dtRatingSections = New DataTable

                ' Joins compressor, rating, product type, publication code and application tables.
                ' It computes Type as VID when the application is in the vapor-injection list and
                ' the model starts with z and has d as third character, VI for other list members,
                ' and Normal otherwise. NoOfUnloaders maps Unloader 1 to One Bank, 2 to Two Bank,
                ' and anything else, including 0 or negative, to NA.
                sql = "SELECT DISTINCT CompressorList.FC_RatingRefNo, CompressorList.FC_Model, CompressorList.FC_Refrigerant, CompressorList.FC_Frequency, CompressorList.FC_CFH, CompressorList.Unloader, dbo_Rating.RT_ApprVoltageCodes, dbo_Rating.RT_TestedVolts, dbo_Rating.RT_Phase, dbo_Rating.RT_Subcool, dbo_Rating.RT_Superheat, dbo_Rating.RT_ConstSuperHeat, dbo_Rating.RT_ReturnGasTemp, dbo_Rating.RT_ConstRG, dbo_Rating.RT_MinCond, dbo_Rating.RT_MaxCond, dbo_Rating.RT_MinEvap, dbo_Rating.RT_MaxEvap, dbo_Rating.RT_Ambient, dbo_Rating.RT_DemCool, dbo_Rating.RT_Booster, dbo_Rating.RT_TwoStg, dbo_Rating.RT_TwoStgwSC, dbo_Rating.RT_C0, dbo_Rating.RT_C1, dbo_Rating.RT_C2, dbo_Rating.RT_C3, dbo_Rating.RT_C4, dbo_Rating.RT_C5, dbo_Rating.RT_C6, dbo_Rating.RT_C7, dbo_Rating.RT_C8, dbo_Rating.RT_C9, dbo_Rating.RT_W0, dbo_Rating.RT_W1, dbo_Rating.RT_W2, dbo_Rating.RT_W3, dbo_Rating.RT_W4, dbo_Rating.RT_W5, dbo_Rating.RT_W6, dbo_Rating.RT_W7, dbo_Rating.RT_W8, dbo_Rating.RT_W9, dbo_Rating.RT_A0, dbo_Rating.RT_A1, dbo_Rating.RT_A2, dbo_Rating.RT_A3, dbo_Rating.RT_A4, dbo_Rating.RT_A5, dbo_Rating.RT_A6, dbo_Rating.RT_A7, dbo_Rating.RT_A8, dbo_Rating.RT_A9, dbo_Rating.RT_M0, dbo_Rating.RT_M1, dbo_Rating.RT_M2, dbo_Rating.RT_M3, dbo_Rating.RT_M4, dbo_Rating.RT_M5, dbo_Rating.RT_M6, dbo_Rating.RT_M7, dbo_Rating.RT_M8, dbo_Rating.RT_M9, dbo_Rating.RT_MidDew, dbo_Rating.RT_Accuracy, dbo_Rating.RT_Template, dbo_Rating.RT_UseNewSITEquation, ProductType.Product_Type_Description, PublicationCode.Pub_Code_Description, CompressorList.FC_PubCode, dbo_Rating.RT_Application, dbo_Rating.RT_ProdType,dbo_Rating.RT_RoundingMethod, CompressorList.FC_Application, dbo_Rating.RT_PubPerfNo, IIf([FC_Application] In ('MM','LM','HG','HI','AE','LV','MV','HV','HE') And Left([FC_Model],1)='z' And Mid([FC_Model],3,1)='d','VID',IIf([FC_Application] In ('MM','LM','HG','HI','AE','LV','MV','HV','HE'),'VI','Normal')) AS Type, dbo_Rating.RT_RecordDate, Application.ApplicationDescription, Application.ApplicationAbbreviation, CompressorList.RLA1 AS RLA, CompressorList.HiLRA1 AS LRA, Application.EvapTemp AS EvapTemp,Application.CondTemp AS CondTemp,NominalVoltage, LTrim(RTrim([NominalVoltage])) AS Expr1, IIf([Unloader]>0,IIf([Unloader]=1,'One Bank',IIf([Unloader]=2,'Two Bank','NA')),'NA') AS NoOfUnloaders "
                sql += ",CompressorList.FC_Family as FCFamily,CompressorList.FC_ProductLine as CompressorFamily,CompressorList.FC_HP as HorsePower,CompressorList.FC_MCC,CompressorList.ZXModel,CompressorList.FC_Tandem as FCTandem,CompressorList.FC_Unloader1 as FCUnloader1,CompressorList.FC_Unloader2 as FCUnloader2 FROM ((CompressorList INNER JOIN (dbo_Rating INNER JOIN ProductType ON dbo_Rating.RT_ProdType = ProductType.Product_Type_ID) ON CompressorList.FC_RatingRefNo = dbo_Rating.RT_RatingRefNo) INNER JOIN PublicationCode ON CompressorList.FC_PubCode = PublicationCode.Pub_code) INNER JOIN Application ON CompressorList.FC_Application = Application.ApplicationCode"

                ' Drops model names beginning VS, ZPV or T and then requires an exact model match.
                ' Single quotes in Model are doubled so a name such as O'X stays one literal.
                sql = sql & " WHERE FC_Model Not like 'VS%' and FC_Model Not like 'ZPV%' AND FC_Model Not like 'T%' AND  FC_Model='" & Replace(Model, "'", "''") & "'"

                ' A row is kept if its publication code is in the listed set or it is flagged
                ' ZXModel = 1. The sort is by model only, so row order among the same model's
                ' records is not fixed here.
                sql = sql & " AND (FC_PubCode in ('PRE','Pre','P','O','R','N','Y','W','E','C','A','F','X') or ZXModel = 1) ORDER BY FC_Model"

                dt = clsDataAccessLayer.GetDatatable(strConnE, CommandType.Text, sql)


                ' An unknown model returns the standard not-found message padded with blank
                ' fields, the same shape every failure path uses.
                If dt.Rows.Count = 0 Then
                    Return "No Model Found. Select another Model.| | | | | | | | | | | | | | | | | | | | | | | | | | | | "
                End If

                Dim dvrows As DataView
                Dim Sorted As DataTable

                dvrows = New DataView(dt)
                ' The refrigerant is matched without its "R-" prefix, so "R-404A" is compared as
                ' "404A". Frequency is compared as a number and voltage as exact text. Sorting by
                ' FC_Application makes the first-match loops below deterministic, choosing the
                ' alphabetically first qualifying application.
                dvrows.RowFilter = "FC_Refrigerant = '" & Refrigerant.Replace("R-", "") & "' And FC_Frequency = " & Frequency & " And NominalVoltage = '" & Voltage & "'"
                dvrows.Sort = "FC_Application"
                Sorted = dvrows.ToTable

                ' A model can exist but lack a record for this refrigerant, frequency and voltage
                ' combination, which yields the same not-found result.
                If Sorted.Rows.Count = 0 Then
                    Return "No Model Found. Select another Model.| | | | | | | | | | | | | | | | | | | | | | | | | | | | "
                End If

                'If more than one entry then check the application.  
                'If there is one entry with the right application then use it
                'If no rows, then no model found
                Dim RowFound = False
                Dim Appln2 As String
                ' With several candidate records, one application code is chosen. The evaporating
                ' temperature band picks the code family (below 1, 1 to 25, above 25), and the
                ' injection type narrows it further. Each loop takes the first row in sorted order
                ' whose code starts with an allowed prefix.
                If Sorted.Rows.Count > 1 Then
                    ' The bands cover every value: 0.5 falls in Is < 1 and 25.5 in Is > 25,
                    ' because Case 1 To 25 is an inclusive range on the Double.
                    Select Case EvapTemp
                        Case Is < 1
                            ' Liquid injection in the lowest band accepts only codes starting "ll"
                            ' after trimming and lower-casing.
                            If nonVI_VI_LiqIn.ToLower.StartsWith("liq") Then
                                For i = 0 To Sorted.Rows.Count - 1
                                    If Sorted.Rows(i)("FC_Application").ToString.ToLower.Trim.StartsWith("ll") Then
                                        Appln2 = Sorted.Rows(i)("FC_Application").ToString
                                        RowFound = True
                                        Exit For
                                    End If
                                Next
                            ElseIf nonVI_VI_LiqIn.ToLower.StartsWith("vi") Then
                                ' Vapor injection in the lowest band accepts codes starting l0, lv
                                ' or lm.
                                For i = 0 To Sorted.Rows.Count - 1
                                    If (Sorted.Rows(i)("FC_Application").ToString.ToLower.Trim.StartsWith("l0") Or _
                                       Sorted.Rows(i)("FC_Application").ToString.ToLower.Trim.StartsWith("lv") Or _
                                       Sorted.Rows(i)("FC_Application").ToString.ToLower.Trim.StartsWith("lm")) Then
                                        Appln2 = Sorted.Rows(i)("FC_Application").ToString
                                        RowFound = True
                                        Exit For
                                    End If
                                Next
                            Else
                                ' Without liquid or vapor injection, any code starting l, x, 0, e
                                ' or d qualifies. This test does not trim, so a code with leading
                                ' spaces is skipped.
                                For i = 0 To Sorted.Rows.Count - 1
                                    If Sorted.Rows(i)("FC_Application").ToString.ToLower.StartsWith("l") Or Sorted.Rows(i)("FC_Application").ToString.ToLower.StartsWith("x") Or Sorted.Rows(i)("FC_Application").ToString.ToLower.StartsWith("0") Or Sorted.Rows(i)("FC_Application").ToString.ToLower.StartsWith("e") Or Sorted.Rows(i)("FC_Application").ToString.ToLower.StartsWith("d") Then
                                        Appln2 = Sorted.Rows(i)("FC_Application").ToString
                                        RowFound = True
                                        Exit For
                                    End If
                                Next
                            End If
                        ' The middle band mirrors the lowest one: ml for liquid injection, m0, mv
                        ' or mm for vapor injection, and m, e or tc otherwise.
                        Case 1 To 25
                            If nonVI_VI_LiqIn.ToLower.StartsWith("liq") Then
                                For i = 0 To Sorted.Rows.Count - 1
                                    If Sorted.Rows(i)("FC_Application").ToString.ToLower.Trim.StartsWith("ml") Then
                                        Appln2 = Sorted.Rows(i)("FC_Application").ToString
                                        RowFound = True
                                        Exit For
                                    End If
                                Next
                            ElseIf nonVI_VI_LiqIn.ToLower.StartsWith("vi") Then
                                For i = 0 To Sorted.Rows.Count - 1
                                    If Sorted.Rows(i)("FC_Application").ToString.ToLower.Trim.StartsWith("m0") Or
                                        Sorted.Rows(i)("FC_Application").ToString.ToLower.Trim.StartsWith("mv") Or
                                        Sorted.Rows(i)("FC_Application").ToString.ToLower.Trim.StartsWith("mm") Then
                                        Appln2 = Sorted.Rows(i)("FC_Application").ToString
                                        RowFound = True
                                        Exit For
                                    End If
                                Next
                            Else
                                For i = 0 To Sorted.Rows.Count - 1
                                    If Sorted.Rows(i)("FC_Application").ToString.ToLower.StartsWith("m") Or Sorted.Rows(i)("FC_Application").ToString.ToLower.StartsWith("e") Or Sorted.Rows(i)("FC_Application").ToString.ToLower.StartsWith("tc") Then
                                        Appln2 = Sorted.Rows(i)("FC_Application").ToString
                                        RowFound = True
                                        Exit For
                                    End If
                                Next
                            End If
                        ' Above 25 degrees, vapor injection accepts hg, hv or ae. The plain case
                        ' accepts h or a list of upper-case A prefixes, compared after ToUpper.
                        Case Is > 25
                            If nonVI_VI_LiqIn.ToLower.StartsWith("liq") Then

                            ElseIf nonVI_VI_LiqIn.ToLower.StartsWith("vi") Then
                                For i = 0 To Sorted.Rows.Count - 1
                                    If Sorted.Rows(i)("FC_Application").ToString.ToLower.Trim.StartsWith("hg") Or _
                                       Sorted.Rows(i)("FC_Application").ToString.ToLower.Trim.StartsWith("hv") Or
                                       Sorted.Rows(i)("FC_Application").ToString.ToLower.Trim.StartsWith("ae") Then
                                        Appln2 = Sorted.Rows(i)("FC_Application").ToString
                                        RowFound = True
                                        Exit For
                                    End If
                                Next
                            Else
                                For i = 0 To Sorted.Rows.Count - 1
                                    If Sorted.Rows(i)("FC_Application").ToString.ToLower.StartsWith("h") Or Sorted.Rows(i)("FC_Application").ToString.ToUpper.StartsWith("AC") Or Sorted.Rows(i)("FC_Application").ToString.ToUpper.StartsWith("A2") Or Sorted.Rows(i)("FC_Application").ToString.ToUpper.StartsWith("A3") Or Sorted.Rows(i)("FC_Application").ToString.ToUpper.StartsWith("A5") Or Sorted.Rows(i)("FC_Application").ToString.ToUpper.StartsWith("A6") Or Sorted.Rows(i)("FC_Application").ToString.ToUpper.StartsWith("A7") Or Sorted.Rows(i)("FC_Application").ToString.ToUpper.StartsWith("AB") Or Sorted.Rows(i)("FC_Application").ToString.ToUpper.StartsWith("AH") Or Sorted.Rows(i)("FC_Application").ToString.ToUpper.StartsWith("AI") Or Sorted.Rows(i)("FC_Application").ToString.ToUpper.StartsWith("AL") Or Sorted.Rows(i)("FC_Application").ToString.ToUpper.StartsWith("AS") Or Sorted.Rows(i)("FC_Application").ToString.ToUpper.StartsWith("AO") Or Sorted.Rows(i)("FC_Application").ToString.ToUpper.StartsWith("AP") Then
                                        Appln2 = Sorted.Rows(i)("FC_Application").ToString
                                        RowFound = True
                                        Exit For
                                    End If
                                Next
                            End If
                    End Select
                Else
                    ' With exactly one candidate, its application is used whatever the temperature
                    ' or injection type.
                    Appln2 = Sorted.Rows(0)("FC_Application").ToString
                    RowFound = True
                End If

                ' No matching prefix in the chosen band leaves RowFound False and Appln2 Nothing,
                ' which is reported as not found.
                If Not RowFound = True Or Appln2 Is Nothing Then
                    Return "No Model Found. Select another Model.| | | | | | | | | | | | | | | | | | | | | | | | | | | | "
                End If


                ' InputData is shared member state that the template, envelope and performance
                ' helpers below read, so these fields must be set before those calls.
                InputData.Application = Appln2
                InputData.Refrigerant = Refrigerant.Replace("R-", "")
                InputData.Model = Model
                InputData.Frequency = Frequency


                Dim Sorted2 As New DataTable
                If Sorted.Rows.Count > 1 Then
                    Dim dvrows2 = New DataView(dt)
                    ' The unfiltered query result is filtered again with the chosen application
                    ' added, so Sorted2 holds only that application's records. Row 0 of Sorted2
                    ' supplies every rating value used below.
                    dvrows2.RowFilter = "FC_Refrigerant = '" & Refrigerant.Replace("R-", "") & "' And FC_Frequency = " & Frequency & " And NominalVoltage = '" & Voltage & "' And FC_Application = '" & Appln2 & "'"
                    dvrows2.Sort = "FC_Application"
                    Sorted2 = dvrows2.ToTable

                    Try
                        If Not dvrows2 Is Nothing Then
                            dvrows2.Dispose()
                        End If

                    Catch ex As Exception ' Ignore the exception 
                    End Try
                Else
                    ' A single candidate is reused directly, since it already satisfies all the
                    ' filters.
                    Sorted2 = Sorted
                End If

                If Sorted2.Rows.Count = 0 Then
                    Return "No Model Found. Select another Model.| | | | | | | | | | | | | | | | | | | | | | | | | | | | "
                End If


                ' Row is released at the end of this block and taken again from Sorted2 before the
                ' unloader logic.
                Row = Sorted2.Rows(0)
                InputData.RatingRefNo = Row("FC_RatingRefNo").ToString.Trim()
                ' Each coefficient string starts with "|", and each value is appended followed by
                ' "|". Ten capacity values c0..c9 give "|c0|c1|...|c9|", with an empty slot for
                ' any null column.
                InputData.CapacityCoeff = "|"
                InputData.PowerCoeff = "|"
                InputData.CurrentCoeff = "|"
                InputData.MFCoeff = "|"

                ' Coefficient columns are recognized by name, not by position.
                For Each col In Sorted2.Columns
                    Temp1 = col.ColumnName
                    ' Only five-character names containing "RT_", such as RT_C3 or RT_W7, are
                    ' used. The character after the underscore picks the target string: C for
                    ' capacity, W for power, A for current, M for mass flow. Values are appended
                    ' in the column order of the SELECT, which lists 0 to 9.
                    If Temp1.Length = 5 And Temp1.IndexOf("RT_") >= 0 Then
                        Temp = Temp1.Substring(Temp1.IndexOf("_") + 1, 1)
                        Select Case Temp
                            Case "C"
                                InputData.CapacityCoeff = InputData.CapacityCoeff & Row(Temp1).ToString & "|"
                            Case "W"
                                InputData.PowerCoeff = InputData.PowerCoeff & Row(Temp1).ToString & "|"
                            Case "A"
                                InputData.CurrentCoeff = InputData.CurrentCoeff & Row(Temp1).ToString & "|"
                            Case "M"
                                InputData.MFCoeff = InputData.MFCoeff & Row(Temp1).ToString & "|"
                        End Select
                    End If
                Next

                InputData.RatingRefNo = Row("FC_RatingRefNo")
                ' A null accuracy becomes 0. The superheat, return-gas and subcool file values
                ' below are read without null checks.
                InputData.Accuracy = IIf(IsDBNull(Row("RT_Accuracy")) = True, 0, Row("RT_Accuracy"))
                InputData.ConstSuperHeat = Row("rt_ConstSuperHeat")
                InputData.ConstRG = Row("rt_ConstRG")
                InputData.SC_File = Row("rt_Subcool")
                InputData.SH_File = Row("rt_SuperHeat")
                ' Falls back to 65 when rt_ReturnGasTemp is null or empty text.
                InputData.RG_File = CDbl(IIf(IsDBNull(Row("rt_ReturnGasTemp")) = True, 65, IIf(Row("rt_ReturnGasTemp").ToString = "", 65, Row("rt_ReturnGasTemp").ToString)))


                ' convert RGSH and Setting 

                If Setting.ToLower = "rg" Then
                    ' In RG mode RGSH is the return-gas temperature, so superheat is the
                    ' difference. For example, RGSH 65 and EvapTemp 20 give ReturnGasTemp 65 and
                    ' SuperHeat 45.
                    CalculatedRGSH = "RG"
                    InputData.ReturnGasTemp = RGSH
                    InputData.SuperHeat = RGSH - EvapTemp

                ElseIf Setting.ToLower = "sh" Then
                    ' In SH mode RGSH is the superheat, so the return gas is derived. For example,
                    ' RGSH 20 and EvapTemp 20 give ReturnGasTemp 40 and SuperHeat 20.
                    CalculatedRGSH = "SH"
                    InputData.ReturnGasTemp = RGSH + EvapTemp
                    InputData.SuperHeat = RGSH
                Else
                    ' In Default mode both values come from the rating record, and the flag passed
                    ' to the performance routines becomes "Y".
                    CalculatedRGSH = "Y"
                    InputData.ReturnGasTemp = CDbl(Row("RT_ReturnGasTemp"))
                    InputData.SuperHeat = CDbl(Row("RT_Superheat"))
                End If

                ' CompSuperheat starts equal to SuperHeat and may be recalculated once ConstRG is
                ' known.
                InputData.CompSuperheat = InputData.SuperHeat

                InputData.Subcool = Subcooling
                InputData.ApprVoltageCodes = Row("rt_ApprVoltageCodes")
                InputData.RoundingMethod = CInt(Row("RT_RoundingMethod"))
                InputData.PubCode = Row("FC_PubCode")

                InputData.Booster = Row("rt_Booster")
                InputData.DemCool = Row("rt_DemCool")
                InputData.TwoStg = Row("rt_TwoStg")
                InputData.TwoStgwSC = Row("rt_TwoStgwSC")
                ' A null or empty ambient falls back to 95. A non-numeric string makes CDbl throw,
                ' which ends in the general error return.
                InputData.Ambient = CDbl(IIf(IsDBNull(Row("rt_Ambient")) = True, 95, IIf(Row("rt_Ambient").ToString = "", 95, Row("rt_Ambient").ToString)))
                InputData.Phase = Row("rt_Phase")

                ' Missing MidDew defaults to "M" and a missing published performance number to
                ' "0".
                InputData.MidDew = IIf(IsDBNull(Row("rt_MidDew")), "M", Row("rt_MidDew"))
                InputData.PubPerfNo = IIf(IsDBNull(Row("RT_PubPerfNo")), "0", Row("RT_PubPerfNo"))
                InputData.ProdType = Row("rt_ProdType")
                InputData.Te = EvapTemp
                InputData.Tc = CondTemp

                ' These eight application codes mark vapor injection and load the model's extra
                ' injection coefficients. HG is not in this list, so an HG compressor keeps
                ' EVIFlag False even though it takes the vapor-style branch further down.
                If InputData.Application = "LV" Or InputData.Application = "HE" Or InputData.Application = "MV" Or InputData.Application = "HV" Or InputData.Application = "MM" Or InputData.Application = "LM" Or InputData.Application = "HI" Or InputData.Application = "AE" Then
                    InputData.EVIFlag = True
                    GetVaporInjectionCoefficients_ByModel(InputData.RatingRefNo, strConnE)
                Else
                    InputData.EVIFlag = False
                End If

                ' A null tested voltage defaults to 460.
                InputData.TestedVolts = CDbl(IIf(IsDBNull(Row("rt_TestedVolts")) = True, 460, Row("rt_TestedVolts")))
                ' The path must be set before refrigerant properties are loaded. That call strips
                ' only "-", so "R-404A" is passed as "R404A", while InputData.Refrigerant holds
                ' "404A".
                objPerf.SetPath(strWorkingDir)
                Dim blnSuccess As Boolean
                blnSuccess = objPerf.InitializeRefProps_Standard(Refrigerant.Replace("-", ""))
                InputData.RTTemplate = Row("RT_Template")

                ' The last three characters of the model are passed as a suffix, so a model
                ' shorter than three characters throws and ends in the error return.
                SelectedTemplate = objPerf.SelectTemplateFromDB(InputData.Application, InputData.ProdType, InputData.Refrigerant, InputData.Model, InputData.Booster,
                                                                InputData.DemCool, InputData.TwoStgwSC, InputData.TwoStg, InputData.ApprVoltageCodes, CStr(InputData.Phase), InputData.TestedVolts, _
                                                                InputData.Frequency, InputData.Model.Substring(InputData.Model.Length - 3), InputData.RTTemplate)

                ' "|0|0|0|0|" is the result treated as a failed database lookup. It triggers the
                ' second selector with an empty template name instead of the stored one.
                If SelectedTemplate = "|0|0|0|0|" Then
                    SelectedTemplate = objPerf.SelectTemplate(InputData.Application, InputData.ProdType, InputData.Refrigerant, InputData.Model, InputData.Booster,
                                                                InputData.DemCool, InputData.TwoStgwSC, InputData.TwoStg, InputData.ApprVoltageCodes, CStr(InputData.Phase), InputData.TestedVolts, _
                                                                InputData.Frequency, InputData.Model.Substring(InputData.Model.Length - 3), "")

                End If

                InputData.NominalVoltage = Row("NominalVoltage").ToString

                ' The voltage-use code comes from the nominal voltage of the selected record.
                InputData.UseVoltCode = GetUseVoltCode_ByModel(Row("NominalVoltage"))

                ' The template string starts with "|", so index 0 is empty, index 1 is the
                ' template name, 2 the refrigerant attribute and 3 the scroll attribute. A result
                ' with fewer than four parts throws.
                Dim ModelCheck() As String = SelectedTemplate.Split("|")

                Temp = ModelCheck(1)

                InputData.Template = Temp
                InputData.ReportAtrributeScroll = ModelCheck(3)
                InputData.ReportAttributeRefirgerant = ModelCheck(2)
                Dim strItem As String

                ' The model's text after its last "-" is searched for in every template part that
                ' also contains "-". For model "ABC-XYZ", a part "460V XYZ-1" gives "XYZ   460V".
                ' When several parts match, the last one wins, and when none match the field keeps
                ' its previous value.
                For Each strItem In ModelCheck
                    If strItem.Contains(InputData.Model.Substring(InputData.Model.LastIndexOf("-") + 1)) And strItem.Contains("-") Then
                        InputData.ReportAttributeVoltCode = InputData.Model.Substring(InputData.Model.LastIndexOf("-") + 1) & "   " & strItem.Split(" ").GetValue(0).ToString
                    End If
                Next


                ' The same envelope lookup runs twice, once for each key of its result.
                InputData.EnvString = GetEnvData(strConn, Temp, False)("EnvData")

                InputData.RestrictEnvString = GetEnvData(strConn, Temp, False)("RestrictEnvData")

                ' A bare "|" restriction string means no restricted envelope, and any other value
                ' turns on the restriction flag.
                If InputData.RestrictEnvString = "|" Then
                    InputData.EnvRestrictFlag = False
                Else
                    InputData.EnvRestrictFlag = True
                End If

                ' Restriction notes are loaded here so they are in place before the performance
                ' calls that pass InputData.EnvRestrictNotes.
                GetEnvRestrictionNotes(Temp, strConn)
                ' Displacement per hour is looked up with the chosen application and the
                ' refrigerant without its "R-" prefix.
                InputData.CFH = GetCFH_ByModel(InputData.Model, InputData.Frequency, InputData.Application, InputData.Refrigerant, strConnE)


                'If RG is constant then  calculate active suction line temperature if it is not, then suction line

                If InputData.ConstRG.Trim.ToLower.StartsWith("y") Then
                    ' calculated temp
                    InputData.CompSuperheat = Format((Val(InputData.ReturnGasTemp) - InputData.Te), "0.0")
                    ' With a constant return-gas rating, superheat is recomputed from the return
                    ' gas and rounded to one decimal. In Default mode with a file return gas of 65
                    ' and Te of 20, SuperHeat becomes 45.0.
                    InputData.SuperHeat = CDbl(InputData.CompSuperheat)
                Else
                    ' "use Superheat value
                    InputData.CompSuperheat = InputData.SuperHeat
                    ' Otherwise the return gas follows from superheat. In Default mode with a file
                    ' superheat of 20 and Te of 20, ReturnGasTemp becomes 40.
                    InputData.ReturnGasTemp = CDbl(InputData.CompSuperheat) + InputData.Te
                End If

                'Convert EvapSH to string 

                InputData.EvapSuperHeat = CStr(EvapSH)

                'FOR MIDPOINT RATINGS
                If IsMidPoint Then 'Midpoint rating
                    ' Midpoint ratings convert the dew-point inputs to midpoint evaporating and
                    ' condensing temperatures. Non-injection models pass the user subcooling.
                    If InputData.EVIFlag = False Then
                        dMidpointResults = CalcDewPtCondEvapTemp(InputData.Tc, InputData.Te, InputData.Subcool, False)
                    Else
                        If EconSettings = "Auto" Then
                            ' For injection models, Auto uses the condenser subcooling alone, for
                            ' example 10.
                            dMidpointResults = CalcDewPtCondEvapTemp(InputData.Tc, InputData.Te, CondenserSC, False)
                        ElseIf EconSettings = "Const SC" Then
                            ' Const SC adds economizer and condenser subcooling, for example 5 +
                            ' 10 = 15.
                            dMidpointResults = CalcDewPtCondEvapTemp(InputData.Tc, InputData.Te, EconSC_LiqTemp + CondenserSC, False)
                        ElseIf EconSettings = "Const Liq" Then
                            ' Const Liq passes the liquid temperature itself, with the last
                            ' argument True telling the helper that the value is a temperature.
                            dMidpointResults = CalcDewPtCondEvapTemp(InputData.Tc, InputData.Te, EconSC_LiqTemp, True)
                        Else
                            dMidpointResults = CalcDewPtCondEvapTemp(InputData.Tc, InputData.Te, InputData.Subcool, False)
                        End If
                    End If
                    ' The helper returns "evap|cond": the first field is evaporating, the second
                    ' condensing.
                    Tevap_Midpoint = dMidpointResults.Split("|")(0)
                    Tcond_Midpoint = dMidpointResults.Split("|")(1)
                Else
                    ' Without midpoint conversion the Double inputs are stored as text, the form
                    ' the performance routines receive.
                    Tevap_Midpoint = InputData.Te
                    Tcond_Midpoint = InputData.Tc
                End If

                ' These three record values are read before Row is cleared.
                strMiscPwr = Row("HorsePower").ToString
                MCC = Row("FC_MCC").ToString
                LRA = Row("LRA").ToString

                Row = Nothing

                StrResults = ""
                ' The R407C flag is a substring test on the refrigerant code, so any code
                ' containing "407C" sets it.
                IsR407C = InputData.Refrigerant.Contains("407C")
                Dim strCCoeff As String = "|"


                ' Builds "|" followed by CC(0) through CC(9), each followed by "|". When all ten
                ' are empty, the result is eleven pipes in a row, the case tested below.
                For sn = 0 To 9
                    strCCoeff = strCCoeff & CC(sn) & "|"
                Next

                ' Vapor-style calculation runs for the eight injection codes plus HG. Every other
                ' application goes through the standard routine in the Else branch.
                If InputData.Application = "LV" Or InputData.Application = "MV" Or InputData.Application = "HV" Or InputData.Application = "MM" Or InputData.Application = "LM" Or InputData.Application = "HI" Or InputData.Application = "AE" Or InputData.Application = "HG" Or InputData.Application = "HE" Then
                    If InputData.Application = "HG" Then
                        ' HG uses its own routine and passes the economizer value and RGSH
                        ' directly. Superheat comes from InputData.SuperHeat rather than the
                        ' evaporator superheat argument.
                        StrResults = objPerf.PerfValsG(Tevap_Midpoint, Tcond_Midpoint, InputData.Refrigerant, RGSH, EconSC_LiqTemp, _
                                                    CalculatedRGSH, IsR407C, InputData.MidDew, InputData.UseVoltCode, InputData.Frequency, InputData.SC_File, _
                                                            InputData.RG_File, InputData.SH_File, InputData.ConstSuperHeat, InputData.CapacityCoeff, _
                                                            InputData.PowerCoeff, InputData.CurrentCoeff, InputData.MFCoeff, InputData.TestedVolts, InputData.Phase, InputData.ProdType, InputData.CFH, InputData.EnvString, _
                                                              InputData.RestrictEnvString, InputData.EnvRestrictNotes, _
                                                               False, InputData.SuperHeat, "btu/hr", "lb/hr", InputData.RoundingMethod)

                        ResultsLines = StrResults.Split("|")
                        ' All of fields 2 through 7 being zero is the routine's failure signal.
                        ' Field 10 then holds the reason, and only the low-superheat text gets its
                        ' own message.
                        If ResultsLines(2) = 0 And ResultsLines(3) = 0 And ResultsLines(4) = 0 And ResultsLines(5) = 0 And ResultsLines(6) = 0 And ResultsLines(7) = 0 Then
                            If ResultsLines(10).Contains("Compressor superheat too low") Then
                                Return "Compressor superheat too low.| | | | | | | | | | | | | | | | | | | | | | | | | | | | "
                            Else
                                Return "Your Conditions Are Outside Operating Envelope. Check your Inputs.| | | | | | | | | | | | | | | | | | | | | | | | | | | | "
                            End If
                        End If

                        ' Field 2 is kept unformatted here. Field 3 is rounded to a whole number,
                        ' fields 4 and 5 to one decimal, and field 11 is used as the discharge
                        ' value.
                        Heating = ResultsLines(2)
                        Amp = FormatNumber(ResultsLines(3), 0)
                        COP = FormatNumber(ResultsLines(4), 1)
                        EER = FormatNumber(ResultsLines(5), 1)
                        Discharge = ResultsLines(11)
                        ' The ratio is taken from the raw fields before rounding. For example,
                        ' 1200 / 100 gives "12.00".
                        Carnot_COP = FormatNumber((ResultsLines(2) / ResultsLines(3)), 2)
                        ' Adds 3.413 times the rounded Amp value to Heating. Heating 1200 and Amp
                        ' 100 give 1541.3, shown with no decimals. The same formula is applied
                        ' again before the output is built.
                        TotalCapacity = FormatNumber((Heating + (Amp * 3.413)), 0)
                        ' Heating minus Discharge, kept as text. For example, 1200 - 150 gives
                        ' "1050".
                        strSum = Heating - Discharge
                        HPR = "NA"
                    Else 'Not HG

                        ' The economizer value is used as condenser subcool for the vapor routine,
                        ' with a fixed temperature difference and superheat of 10 each.
                        InputData.CondenserSubcool = EconSC_LiqTemp
                        InputData.EconomizerSettings = EconSettings
                        InputData.EconomizerTD = 10
                        InputData.EconomizerSuperheat = 10
                        coeff = "|"

                        ' The stored flag is reduced to a single "Y" or "N" from its first letter,
                        ' so "yes" becomes "Y" and anything not starting with y becomes "N".
                        If InputData.ConstSuperHeat.Trim.ToLower.StartsWith("y") Then
                            InputData.ConstSuperHeat = "Y"
                        Else
                            InputData.ConstSuperHeat = "N"
                        End If

                        InputData.EconBaseRRNo = "NA"
                        ' A null column means the older equation. The flag is copied onto objPerf
                        ' because the performance call reads it there, and the Finally clears it
                        ' afterwards.
                        InputData.UseNewSITEquation = IIf(IsDBNull(Sorted2.Rows(0)("RT_UseNewSITEquation")), False, Sorted2.Rows(0)("RT_UseNewSITEquation"))

                        If InputData.UseNewSITEquation = True Then
                            objPerf.UseNewSITEquation = True
                        Else
                            objPerf.UseNewSITEquation = False
                        End If

                        ' When all ten CC entries are empty, this fixed ten-value coefficient set
                        ' is used in their place. This branch also passes EvapSH as a number
                        ' instead of InputData.EvapSuperHeat.
                        If strCCoeff = "|||||||||||" Then
                            strCCoeff = "|129.4159195|1.617544326|-3.216978152|0.011476326|-0.012565001|0.031184344|-1.08035E-05|-0.000135449|3.84099E-05|-8.67616E-05|"
                            StrResults = objPerf.PerfVals_Vapor1(Tevap_Midpoint, Tcond_Midpoint, InputData.Refrigerant, RGSH, _
                                                                InputData.CondenserSubcool, CalculatedRGSH, IsR407C, InputData.MidDew, InputData.UseVoltCode, InputData.Frequency, InputData.SC_File, _
                                                                InputData.RG_File, InputData.SH_File, InputData.ConstSuperHeat, InputData.CapacityCoeff, _
                                                                InputData.PowerCoeff, InputData.CurrentCoeff, InputData.MFCoeff, strCCoeff, InputData.TestedVolts, InputData.Phase, InputData.ProdType, InputData.CFH, InputData.EnvString, _
                                                                  InputData.RestrictEnvString, CondenserSC, InputData.EconomizerTD, _
                                                                  InputData.EconomizerSuperheat, InputData.EconomizerSettings, True, InputData.EconBaseRRNo, _
                                                                  False, EvapSH, "btu/hr", "lb/hr", InputData.RoundingMethod, InputData.Model)
                        Else

                            ' With CC values present, they are passed as built, along with the
                            ' evaporator superheat in its text form.
                            StrResults = objPerf.PerfVals_Vapor1(Tevap_Midpoint, Tcond_Midpoint, InputData.Refrigerant, RGSH, _
                                                                InputData.CondenserSubcool, CalculatedRGSH, IsR407C, InputData.MidDew, InputData.UseVoltCode, InputData.Frequency, InputData.SC_File, _
                                                                InputData.RG_File, InputData.SH_File, InputData.ConstSuperHeat, InputData.CapacityCoeff, _
                                                                InputData.PowerCoeff, InputData.CurrentCoeff, InputData.MFCoeff, strCCoeff, InputData.TestedVolts, InputData.Phase, InputData.ProdType, InputData.CFH, InputData.EnvString, _
                                                                  InputData.RestrictEnvString, CondenserSC, InputData.EconomizerTD, _
                                                                  InputData.EconomizerSuperheat, InputData.EconomizerSettings, True, InputData.EconBaseRRNo, _
                                                                  False, InputData.EvapSuperHeat, "btu/hr", "lb/hr", InputData.RoundingMethod, InputData.Model)
                        End If
                        ResultsLines = StrResults.Split("|")
                        ' The same all-zero failure test as the HG branch. For this routine the
                        ' reason text is in field 17.
                        If ResultsLines(2) = 0 And ResultsLines(3) = 0 And ResultsLines(4) = 0 And ResultsLines(5) = 0 And ResultsLines(6) = 0 And ResultsLines(7) = 0 Then
                            If ResultsLines(17).Contains("Compressor superheat too low") Then
                                ' The routine's own low-superheat message is returned as is, not
                                ' the fixed wording used for HG.
                                Return ResultsLines(17) & "| | | | | | | | | | | | | | | | | | | | | | | | | | | | "
                            Else
                                Return "Your Conditions Are Outside Operating Envelope. Check your Inputs.| | | | | | | | | | | | | | | | | | | | | | | | | | | | "
                            End If
                        End If

                        ' Fields 2 and 3 are rounded to whole numbers, 4 and 5 to one decimal. In
                        ' this layout the discharge value is field 18, not 11.
                        Heating = FormatNumber(ResultsLines(2), 0)
                        Amp = FormatNumber(ResultsLines(3), 0)
                        COP = FormatNumber(ResultsLines(4), 1)
                        EER = FormatNumber(ResultsLines(5), 1)
                        Carnot_COP = FormatNumber((ResultsLines(2) / ResultsLines(3)), 2)
                        ' UCDischargeTemp (field 10) and UCActualPwrFlip (field 13) are passed
                        ' through unformatted and appear only in the injection output layout.
                        Discharge = FormatNumber(ResultsLines(18), 0)
                        TotalCapacity = FormatNumber((Heating + (Amp * 3.413)), 0)
                        strSum = Heating - Discharge
                        UCDischargeTemp = ResultsLines(10)
                        UCActualPwrFlip = ResultsLines(13)
                        HPR = "NA"

                        ' The saturated economizer temperature (field 19) and injection pressure
                        ' (field 12) feed the discharge-temperature calculation below.
                        SatEconomizerTemp = FormatNumber(ResultsLines(19), 1)
                        ' Adds 14.696 to field 12 and keeps one decimal. For example, 45.3 becomes
                        ' "60.0".
                        InjPress = Format((ResultsLines(12) + 14.696), "0.0")

                    End If
                Else 'Compressor is standard (non-heat pump)


                    ' CO2 medium-temperature codes have no standard rating here and return a
                    ' message at once.
                    If InputData.Application.ToLower = "tc" Then
                        Return "Function not yet ready for CO2 Medium temperature compressors| | | | | | | | | | | | | | | | | | | | | | | | | | | | "
                    End If

                    Dim _PT As String = InputData.ProdType

                    ' Low-temperature applications with product type D are rated with the
                    ' "D_Correction" type. The original value is saved so it can be restored after
                    ' the call.
                    If InputData.Application.ToUpper.StartsWith("L") And InputData.ProdType = "D" Then
                        InputData.ProdType = "D_Correction"
                    End If

                    Dim PerfString1 As String = objPerf.PerfVals(Tevap_Midpoint, Tcond_Midpoint, InputData.Refrigerant, RGSH, InputData.Subcool, _
                        CalculatedRGSH, IsR407C, InputData.MidDew, InputData.UseVoltCode, InputData.Frequency, InputData.SC_File, _
                        InputData.RG_File, InputData.SH_File, InputData.ConstSuperHeat, InputData.CapacityCoeff, _
                        InputData.PowerCoeff, InputData.CurrentCoeff, InputData.MFCoeff, InputData.TestedVolts, InputData.Phase, InputData.ProdType, InputData.CFH, InputData.EnvString, _
                          InputData.RestrictEnvString, InputData.EnvRestrictNotes, False, InputData.EvapSuperHeat, "btu/hr", "lb/hr", InputData.RoundingMethod, "")

                    ResultsLines = PerfString1.Split("|")
                    ' The product type is restored right after the call, because the unloader
                    ' checks below compare it with "D".
                    InputData.ProdType = _PT
                    ' Same all-zero failure test. In the standard routine the reason text is in
                    ' field 10.
                    If ResultsLines(2) = 0 And ResultsLines(3) = 0 And ResultsLines(4) = 0 And ResultsLines(5) = 0 And ResultsLines(6) = 0 And ResultsLines(7) = 0 Then
                        If ResultsLines(10).Contains("Compressor superheat too low") Then
                            Return ResultsLines(10) & "| | | | | | | | | | | | | | | | | | | | | | | | | | | | "
                        Else
                            Return "Your Conditions Are Outside Operating Envelope. Check your Inputs.| | | | | | | | | | | | | | | | | | | | | | | | | | | | "
                        End If
                    End If

                    Heating = FormatNumber(ResultsLines(2), 0)
                    Amp = FormatNumber(ResultsLines(3), 0)
                    COP = FormatNumber(ResultsLines(4), 1)
                    EER = FormatNumber(ResultsLines(5), 1)
                    Carnot_COP = FormatNumber((ResultsLines(2) / ResultsLines(3)), 2)
                    Discharge = FormatNumber(ResultsLines(11), 0)
                    TotalCapacity = FormatNumber((Heating + (Amp * 3.413)), 0)
                    strSum = Heating - Discharge
                    ' Only the standard path reports a heat-pump ratio, from field 7 to one
                    ' decimal. The other paths return "NA".
                    HPR = FormatNumber(ResultsLines(7), 1)
                End If 'End HG

                'CALL CDT
                If CBool(InputData.EVIFlag) Then
                    ' In Const SC mode with zero economizer subcooling, no chip discharge
                    ' temperature is calculated.
                    If EconSettings.ToLower = "const sc" And EconSC_LiqTemp = 0 Then
                        UChipDischarge = "NA"
                    Else
                        ' Injection models pass the economizer temperature, condenser subcooling,
                        ' the routine's discharge value and the injection pressure. EER, Heating
                        ' and Amp go in as their formatted text.
                        UChipDischarge = CalcDischargeTemp(InputData.Refrigerant, Tevap_Midpoint, Tcond_Midpoint, InputData.ReturnGasTemp, InputData.Subcool, EER, Heating, Amp, InputData.RatingRefNo, True, SatEconomizerTemp, CondenserSC, UCDischargeTemp, InjPress)
                    End If
                Else
                    'UChip discharge loop for 'TC' like MRZBA4 & ZFLD6 
                    If InputData.Application.ToLower = "tc" Then '
                        UChipDischarge = "NA"
                    Else
                        ' Non-injection models, including HG, pass zeros for the four injection
                        ' inputs.
                        UChipDischarge = CalcDischargeTemp(InputData.Refrigerant, Tevap_Midpoint, Tcond_Midpoint, InputData.ReturnGasTemp, InputData.Subcool, EER, Heating, Amp, InputData.RatingRefNo, False, 0, 0, 0, 0)
                    End If
                End If

                Dim sqlDis As String
                Dim dataDis As Object
                ' Displacement and initial oil charge are single values keyed by rating number,
                ' with quotes doubled as in the main query. A missing row gives a blank that is
                ' later shown as "--".
                sqlDis = "SELECT FC_CuInPerRev FROM dbo_FlatCompressors where FC_RatingRefNo = '" & Replace(InputData.RatingRefNo, "'", "''") & "'"

                dataDis = clsDataAccessLayer.ExecuteScalar(strConnE, CommandType.Text, sqlDis)

                ' ExecuteScalar returns Nothing when no row matches.
                If Not dataDis Is Nothing Then
                    Displacement = dataDis.ToString
                Else
                    Displacement = " "
                End If

                Dim sqlQty As String
                Dim dataQty As Object

                sqlQty = "SELECT FC_InitOilCharge FROM dbo_FlatCompressors where FC_RatingRefNo = '" & Replace(InputData.RatingRefNo, "'", "''") & "'"

                dataQty = clsDataAccessLayer.ExecuteScalar(strConnE, CommandType.Text, sqlQty)

                If Not dataQty Is Nothing Then
                    Quantity = dataQty.ToString
                Else
                    Quantity = " "
                End If

                ' determine unloaders for VI, TANDEMS, REGUALR Compressors.

                Row = Sorted2.Rows(0)

                ' The unloader label is decided by an ElseIf chain, so the first matching rule
                ' wins. Mid(Model, n, 1) takes the n-th character (1-based), and its comparisons
                ' with "U", "D", "H" and "X" are case-sensitive. Injection models get labels
                ' prefixed "EVI".
                If InputData.EVIFlag Then

                    ' In VB, And binds tighter than Or, so each "A And B Or C And D" reads as (A
                    ' And B) Or (C And D).
                    If Mid(Model, 3, 1) = "U" And Row("FCTandem").ToString.ToLower = "y" Or Mid(Model, 3, 1) = "U" And Row("FCTandem").ToString.ToLower = "y" Then ' Case (16)
                        Unloaders = "EVI + Unevn Tan"  ' 6dUs, 6dDs, 6dUw, 4dUs, 4dUc, 6dDk, 4dDe
                    ElseIf Mid(Model, 4, 1) = "U" And Row("FCTandem").ToString.ToLower = "y" And Mid(Model, 3, 1) = "D" Then 'Case (15)
                        Unloaders = "EVI + Dig UnevnTan" 'ZP66k6-PFJ-950,  ZF40k6-PFJ-950-FCM, 'ZF54K-6M-PFJ-950
                    ElseIf Mid(Model, 3, 1) = "H" And InputData.ProdType = "Z" Then ' Case (14) 
                        Unloaders = "EVI + Digital"
                    ElseIf Row("FCTandem").ToString.ToLower = "y" And Mid(Model, 3, 1) = "D" Then 'Case (13)
                        Unloaders = "EVI + Dig Evn Tan" ' ZF40k6-PFJ-950-FCM, ZF54K-6M-PFJ-950
                    ElseIf Row("FCTandem").ToString.ToLower = "y" Then 'Case (12)
                        Unloaders = "EVI + Evn Tan" ' 6dCs,
                    ElseIf Mid(Model, 4, 1) = "D" And InputData.ProdType = "D" Then 'Case(11)
                        Unloaders = "EVI + Digital" '6dDk8
                    ElseIf Mid(Model, 4, 1) = "X" And InputData.ProdType = "D" Then 'Case (10)
                        Unloaders = "EVI + Digital" ' 6dxk8
                    ElseIf Mid(Model, 3, 1) = "D" And InputData.ProdType = "Z" Then ' Case (9)
                        Unloaders = "EVI + Digital"
                    ElseIf Row("FCUnloader1").ToString.ToLower = "y" And InputData.ProdType = "D" Then 'Case (8)
                        Unloaders = "EVI + 1 Unloader" ' 6dYk3 CS15K6E-PFV-902-FCD
                    ElseIf Mid(Model, 3, 1).ToLower = "s" And InputData.ProdType = "Z" Then 'Case (7)
                        Unloaders = "EVI + 2 Stage" ' 2 Stage, 3 stage
                    ElseIf Row("FCUnloader2").ToString.ToLower = "y" And InputData.ProdType = "D" Then 'Case (6)
                        Unloaders = "EVI + 2 Unloader"
                    ElseIf Row("FCUnloader2").ToString.ToLower = "y" Then ' Case (5) This Applies to ZRZB, ZFZB, ZB
                        Unloaders = "EVI + 3 Stage"
                    ElseIf Row("FCUnloader1").ToString.ToLower = "y" Then 'Case (4)
                        Unloaders = "EVI + 1 Unloader"
                    ElseIf Row("NoOfUnloaders").ToString = "NA" Then 'Case(3)
                        Unloaders = "EVI"
                    Else 'Case (1) 
                        'No Unloaders: this applies to 4DC, 4DE
                        Unloaders = "EVI" '4gf119eg-pfh-875 ; 
                    End If
                Else

                    ' Non-injection labels follow the same order, with specific model prefixes of
                    ' type D placed early. The tandem-digital and two-stage rules also require
                    ' both unloader columns to be non-blank.
                    If Mid(Model, 3, 1) = "U" And Row("FCTandem").ToString.ToLower = "y" Or Mid(Model, 3, 1) = "U" And Row("FCTandem").ToString.ToLower = "y" Then ' Case (16)
                        Unloaders = "Unevn Tan"  ' 6dUs, 6dDs, 6dUw, 4dUs, 4dUc, 6dDk, 4dDe
                    ElseIf Model.ToUpper.StartsWith("6DKDF93K") And InputData.ProdType = "D" Or Model.ToUpper.StartsWith("6DRDF11M") And InputData.ProdType = "D" Or Model.ToUpper.StartsWith("6DKDR35M") And InputData.ProdType = "D" Or Model.ToUpper.StartsWith("6DMDR37M") And InputData.ProdType = "D" Or Model.ToUpper.StartsWith("6DRDR40M") And InputData.ProdType = "D" Then
                        Unloaders = "1 Unl + Digital"
                    ElseIf Model.ToUpper.StartsWith("6DHDF93K") And InputData.ProdType = "D" Or Model.ToUpper.StartsWith("6DJDF11M") And InputData.ProdType = "D" Or Model.ToUpper.StartsWith("6DHDR35M") And InputData.ProdType = "D" Or Model.ToUpper.StartsWith("6DGDR37M") And InputData.ProdType = "D" Or Model.ToUpper.StartsWith("6DJDR40M") And InputData.ProdType = "D" Then
                        Unloaders = "Digital"
                    ElseIf Mid(Model, 3, 1) = "H" And InputData.ProdType = "Z" Then ' Case (14) 
                        Unloaders = "Digital"
                    ElseIf Mid(Model, 4, 1) = "U" And Row("FCTandem").ToString.ToLower = "y" And Mid(Model, 3, 1) = "D" And (Row("FCUnloader1").ToString.ToLower.Trim <> "" And Row("FCUnloader2").ToString.ToLower.Trim <> "") Then 'Case (15)
                        Unloaders = "Dig UnevnTan" 'ZP66k6-PFJ-950, ZF54K-6E-PFJ-425 ZF40k6-PFJ-950-FCM, 'ZF54K-6M-PFJ-950
                    ElseIf Row("FCTandem").ToString.ToLower = "y" And Mid(Model, 3, 1) = "D" And (Row("FCUnloader1").ToString.ToLower.Trim <> "" And Row("FCUnloader2").ToString.ToLower.Trim <> "") Then 'Case (13)
                        Unloaders = "Dig Evn Tan" ' ZF40k6-PFJ-950-FCM, ZF54K-6M-PFJ-950
                    ElseIf Row("FCTandem").ToString.ToLower = "y" Then 'Case (12)
                        Unloaders = "Evn Tan" ' 6dCs,
                    ElseIf Mid(Model, 4, 1) = "D" And InputData.ProdType = "D" Then 'Case(11)
                        Unloaders = "Digital" '6dDk8
                    ElseIf Mid(Model, 4, 1) = "X" And InputData.ProdType = "D" Then 'Case (10)
                        Unloaders = "Digital" ' 6dxk8
                    ElseIf Mid(Model, 3, 1) = "D" And InputData.ProdType = "Z" Then ' Case (9)
                        Unloaders = "Digital"
                    ElseIf Row("FCUnloader1").ToString.ToLower = "y" And InputData.ProdType = "D" Then 'Case (8)
                        Unloaders = "1 Unloader" ' 6dYk3 CS15K6E-PFV-902-FCD
                    ElseIf Mid(Model, 3, 1).ToLower = "s" And InputData.ProdType = "Z" And (Row("FCUnloader1").ToString.ToLower.Trim <> "" And Row("FCUnloader2").ToString.ToLower.Trim <> "") Then 'Case (7)
                        Unloaders = "2 Stage" ' 2 Stage, 3 stage
                    ElseIf Row("FCUnloader2").ToString.ToLower = "y" And InputData.ProdType = "D" Then 'Case (6)
                        Unloaders = "2 Unloader"
                    ElseIf Row("FCUnloader2").ToString.ToLower = "y" Then ' Case (5) This Applies to ZRZB, ZFZB, ZB
                        Unloaders = "3 Stage"
                    ElseIf Row("FCUnloader1").ToString.ToLower = "y" Then 'Case (4)
                        Unloaders = "1 Unloader"
                    ElseIf Row("NoOfUnloaders").ToString = "NA" Then 'Case(3)
                        Unloaders = "-"
                    Else 'Case (1) 
                        'No Unloaders: this applies to 4DC, 4DE
                        Unloaders = "-" '4gf119eg-pfh-875 ;  
                    End If
                End If

                ' These prefix overrides run after both chains and replace whatever they chose,
                ' including "EVI" labels. For example, a 4DE model labelled "EVI" becomes "1
                ' Unloader".
                If Model.ToLower.StartsWith("4de") Or Model.ToLower.StartsWith("4dc") Or Model.ToLower.StartsWith("4dk") Or Model.ToLower.StartsWith("4dr") Or Model.ToLower.StartsWith("6dk") Or Model.ToLower.StartsWith("6dw") Or Model.ToLower.StartsWith("6dm") Or Model.ToLower.StartsWith("6dr") Or Model.ToLower.StartsWith("6dc") Or Model.ToLower.StartsWith("6de") Or Model.ToLower.StartsWith("4dn") Or Model.ToLower.StartsWith("4dp") Or Model.ToLower.StartsWith("4ds") Or Model.ToLower.StartsWith("3de") Or Model.ToLower.StartsWith("3dp") Or Model.ToLower.StartsWith("3dk") Or Model.ToLower.StartsWith("3dt") Or Model.ToLower.StartsWith("3dh") Or Model.ToLower.StartsWith("3dj") Or Model.ToLower.StartsWith("3dg") Or Model.ToLower.StartsWith("3dr") Then
                    Unloaders = "1 Unloader"
                ElseIf Model.ToLower.StartsWith("6dp") Or Model.ToLower.StartsWith("6dy") Or Model.ToLower.StartsWith("6dn") Or Model.ToLower.StartsWith("6ds") Or Model.ToLower.StartsWith("6dd") Or Model.ToLower.StartsWith("6df") Then
                    Unloaders = "2 Unloader"
                End If

                ' Runs after the family override, so a model starting "6DKDF93K" of type D first
                ' becomes "1 Unloader" at the line above, then "1 Unl + Digital" here.
                If Model.ToUpper.StartsWith("6DKDF93K") And InputData.ProdType = "D" Or Model.ToUpper.StartsWith("6DRDF11M") And InputData.ProdType = "D" Or Model.ToUpper.StartsWith("6DKDR35M") And InputData.ProdType = "D" Or Model.ToUpper.StartsWith("6DMDR37M") And InputData.ProdType = "D" Or Model.ToUpper.StartsWith("6DRDR40M") And InputData.ProdType = "D" Then
                    Unloaders = "1 Unl + Digital"
                ElseIf Model.ToUpper.StartsWith("6DHDF93K") And InputData.ProdType = "D" Or Model.ToUpper.StartsWith("6DJDF11M") And InputData.ProdType = "D" Or Model.ToUpper.StartsWith("6DHDR35M") And InputData.ProdType = "D" Or Model.ToUpper.StartsWith("6DGDR37M") And InputData.ProdType = "D" Or Model.ToUpper.StartsWith("6DJDR40M") And InputData.ProdType = "D" Then
                    Unloaders = "Digital"
                End If

                ' Third character H with product type Z is always reported as "Digital",
                ' overriding everything above.
                If Mid(Model, 3, 1) = "H" And InputData.ProdType = "Z" Then ' Case (14) 
                    Unloaders = "Digital"
                End If

                Row = Nothing

                ' Blank-style values become "--", so every placeholder in the output looks the
                ' same. "NA" is treated as blank for the record fields.
                If Unloaders = "-" Then
                    Unloaders = "--"
                End If

                If strMiscPwr.Trim = "" Or strMiscPwr = "NA" Then
                    strMiscPwr = "--"
                End If

                If MCC.Trim = "" Or MCC = "NA" Then
                    MCC = "--"
                End If

                If LRA.Trim = "" Or LRA = "NA" Then
                    LRA = "--"
                End If

                If Displacement.Trim = "" Or Displacement = "NA" Then
                    Displacement = "--"
                End If

                If Quantity.Trim = "" Or Quantity = "NA" Then
                    Quantity = "--"
                End If

                ' Heat rejection is computed differently for injection models. Non-injection
                ' models, HG included, pass zeros for discharge temperature and injection values,
                ' and pass the computed liquid temperature in the temperature-difference position.
                If InputData.EVIFlag = False Then


                    Dim _liq As Double = objPerf.LiquidTemp(Tcond_Midpoint, Tevap_Midpoint, Subcooling, InputData.Refrigerant)
                    qc = CalculateCondenserHeatRejection_VI(InputData.Refrigerant.Replace("-", ""), Tevap_Midpoint, Tcond_Midpoint, InputData.ReturnGasTemp, EER, 0, 0, InputData.Subcool, CondenserSC, _liq, Heating, Amp)

                Else

                    ' The liquid temperature for injection models uses condenser subcooling and
                    ' the refrigerant without "-".
                    Dim _liq As Double = objPerf.LiquidTemp(Tcond_Midpoint, Tevap_Midpoint, CondenserSC, InputData.Refrigerant.Replace("-", ""))

                    Dim bpt As Double = objPerf.BPT

                    Dim _subcooling, _tempDiff As Double

                    ' In Auto mode, the temperature difference is field 7 of the vapor result, and
                    ' subcooling is field 16 plus condenser subcooling.
                    If EconSettings.ToLower.Contains("auto") Then
                        _tempDiff = ResultsLines(7)
                        _subcooling = ResultsLines(16) + CondenserSC
                    ElseIf EconSettings.ToLower = "const sc" Then
                        _tempDiff = ResultsLines(7)
                        ' In Const SC mode, subcooling is fixed by the inputs, for example 5 + 10
                        ' = 15, and the temperature difference still comes from field 7.
                        _subcooling = EconSC_LiqTemp + CondenserSC
                    Else
                        ' In Const Liq mode, the input is a liquid temperature. Subcooling is
                        ' objPerf.BPT minus that value, for example 100 - 80 = 20.
                        _tempDiff = EconSC_LiqTemp
                        _subcooling = objPerf.BPT - _tempDiff
                    End If

                    qc = CalculateCondenserHeatRejection_VI(InputData.Refrigerant.Replace("-", ""), Tevap_Midpoint, Tcond_Midpoint, InputData.ReturnGasTemp, EER, UCDischargeTemp, ResultsLines(11), _subcooling, CondenserSC, _tempDiff, Heating, Amp)

                End If

                ' The third element of the heat-rejection array is the water-cooled value. If the
                ' helper returns Nothing, an empty string is output.
                If Not qc Is Nothing Then
                    If qc.Length > 1 Then
                        WaterCooled = qc(2)
                    End If

                Else
                    WaterCooled = ""
                End If

                ' Recomputed with the same formula as in each branch, so the output always uses
                ' Heating plus 3.413 times Amp.
                TotalCapacity = FormatNumber((Heating + (Amp * 3.413)), 0)
                If InputData.EVIFlag Then

                    ' Output for injection models has 29 fields. UCActualPwrFlip and
                    ' UCDischargeTemp sit between Quantity and WaterCooled, so the fields after
                    ' Quantity shift relative to the other layout.
                    strOutputText_All = InputData.Model & "|" & Refrigerant & "|" & InputData.NominalVoltage.ToString & "|" & InputData.Phase.ToString & "|" & _
                               InputData.Frequency.ToString() & "|" & strMiscPwr & "|" & InputData.Tc.ToString() & "|" & InputData.Te.ToString & "|" & _
                               Heating & "|" & Discharge & "|" & InputData.EvapSuperHeat.ToString & "|" & InputData.ReturnGasTemp.ToString & "|" & _
                               InputData.Subcool.ToString & "|" & COP & "|" & MCC & "|" & LRA & "|" & Unloaders & "|" & strSum & "|" & _
                               TotalCapacity & "|" & EER & "|" & Amp & "|" & Carnot_COP & "|" & Displacement & "|" & UChipDischarge & "|" & _
                               Quantity & "|" & UCActualPwrFlip & "|" & UCDischargeTemp & "|" & WaterCooled & "|" & HPR

                Else 'No VI. This includes 'Standard compressors and HNBP Stage 1
                    ' The non-injection output has 27 fields and leaves out the two chip values.
                    ' WaterCooled comes right after Quantity, and HPR is last.
                    strOutputText_All = InputData.Model & "|" & Refrigerant & "|" & InputData.NominalVoltage.ToString & "|" & InputData.Phase.ToString & "|" & _
                               InputData.Frequency.ToString() & "|" & strMiscPwr & "|" & InputData.Tc.ToString() & "|" & InputData.Te.ToString & "|" & _
                               Heating & "|" & Discharge & "|" & InputData.EvapSuperHeat.ToString & "|" & InputData.ReturnGasTemp.ToString & "|" & _
                               InputData.Subcool.ToString & "|" & COP & "|" & MCC & "|" & LRA & "|" & Unloaders & "|" & strSum & "|" & _
                               TotalCapacity & "|" & EER & "|" & Amp & "|" & Carnot_COP & "|" & Displacement & "|" & UChipDischarge & "|" & _
                               Quantity & "|" & WaterCooled & "|" & HPR
                End If

                ' Disposal errors are ignored so they cannot replace a finished result with an
                ' error message.
                Try
                    If Not dt Is Nothing Then
                        dt.Dispose()
                    End If
                    If Not Sorted Is Nothing Then
                        Sorted.Dispose()
                    End If
                    If Not Sorted2 Is Nothing Then
                        Sorted2.Dispose()
                    End If
                    If Not dvrows Is Nothing Then
                        dvrows.Dispose()
                    End If
                Catch ex As Exception ' Ignore the exception 
                End Try

                ' Reached only after every step succeeds. Every early Return above uses the padded
                ' message form instead.
                Return strOutputText_All

            Catch ex As Exception
                ' The exception message becomes the first field, followed by blank fields, so
                ' error and success results split the same way.
                Return ex.Message & "| | | | | | | | | | | | | | | | | | | | | | | | | | | "
            End Try
        Finally
            ' Runs after every Return and after the Catch, so the new-equation flag set for a
            ' non-HG injection model never carries over to the next rating.
            objPerf.UseNewSITEquation = False
        End Try

    End Function

#End Region

End Class
