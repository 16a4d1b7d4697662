' Looks up rating data for a compressor model and derives values from it: vapor injection
' coefficients, a voltage code string, envelope point strings, a CFH value and a discharge
' temperature. The methods are private members of PSSManagerCom and share its state. They write
' results into the shared CC and CI arrays and the InputData object, and read the model, frequency
' and phase from InputData and property routines from objPerf. Queries go through
' clsDataAccessLayer using connection strings passed in, except CalcDischargeTemp, which uses the
' class's ConnectionStringCPSEC. GetEnvData can also filter tables the caller has already loaded
' instead of querying.
Imports System.Data
Imports System.Collections.Generic

Partial Public Class PSSManagerCom

    ''' <summary>
    ''' Fills CC and CI from the first dbo_RatingVapor row for the rating, in column order, and sets
    ''' InputData.EconBaseRRNo. With no row, CC(0) to CC(9) get fixed defaults, while CI and
    ''' EconBaseRRNo keep their previous values.
    ''' </summary>
    Private Sub GetVaporInjectionCoefficients_ByModel(ByVal RatingRefNo As String, ByRef ConnectionStringRatings As String)

        Dim dtbVapor As New DataTable
        Dim iCIndex As Integer = 0
        Dim iIIndex As Integer = 0
        Dim strColName As String = ""
        Dim sLeftChar As String = ""

        dtbVapor = clsDataAccessLayer.GetDatatable(ConnectionStringRatings, CommandType.Text,
                                                                "Select * from dbo_RatingVapor where RV_RatingRefNo='" & Replace(RatingRefNo, "'", "''") & "'")
        If dtbVapor.Rows.Count > 0 Then
            For Each col As DataColumn In dtbVapor.Columns
                strColName = col.ColumnName
                ' Takes the text after the first underscore, so "RV_C1" gives "C1". A name with no
                ' underscore gives IndexOf -1, which becomes 0, so the whole name is kept. Columns
                ' whose suffix starts with neither C nor I, such as RV_RatingRefNo, are skipped.
                sLeftChar = strColName.Substring(strColName.IndexOf("_") + 1)
                If sLeftChar.StartsWith("C") Then
                    ' CC and CI are filled in the order the columns come back, so that column
                    ' order fixes which index each coefficient lands at.
                    CC(iCIndex) = dtbVapor.Rows(0)(strColName).ToString
                    iCIndex += 1
                ElseIf sLeftChar.StartsWith("I") Then
                    CI(iIIndex) = IIf(IsDBNull(dtbVapor.Rows(0)(strColName)), "-1", dtbVapor.Rows(0)(strColName).ToString)
                    iIIndex += 1
                End If
            Next
            InputData.EconBaseRRNo = IIf(IsDBNull(dtbVapor.Rows(0)("RV_EconBaseRRNo")), "NA", dtbVapor.Rows(0)("RV_EconBaseRRNo"))
        Else
            CC(0) = "129.4159195"
            CC(1) = "1.617544326"
            CC(2) = "-3.216978152"
            CC(3) = "0.011476326"
            CC(4) = "-0.012565001"
            CC(5) = "0.031184344"
            CC(6) = "-1.08035E-05"
            CC(7) = "-0.000135449"
            CC(8) = "3.84099E-05"
            CC(9) = "-8.67616E-05"
        End If
        dtbVapor.Dispose()

    End Sub
    ''' <summary>
    ''' Builds a string of the model's last three characters, four spaces, then the voltage, phase
    ''' and frequency. For model "XYZ12K" at 60 Hz with voltage "460", it returns "12K    460-3-60".
    ''' </summary>
    Private Function GetUseVoltCode_ByModel(Optional ByVal strVoltageValue As String = "") As String

        Dim lstValue As String = ""

        Try

            ' Right(Right(Model,3),1) is just the model's last character. K, N and 8 all assume
            ' three phase, and any frequency other than 60 is written as 50.
            If Right(Right(InputData.Model, 3), 1) = "K" Or Right(Right(InputData.Model, 3), 1) = "N" Then
                If InputData.Frequency = 60 Then
                    lstValue = Right(InputData.Model, 3) & "    " & strVoltageValue & "-3-60"
                Else
                    lstValue = Right(InputData.Model, 3) & "    " & strVoltageValue & "-3-50"
                End If
            ElseIf Right(Right(InputData.Model, 3), 1) = "8" Then
                If InputData.Frequency = 60 Then
                    lstValue = Right(InputData.Model, 3) & "    " & strVoltageValue & "-3-60"
                Else
                    lstValue = Right(InputData.Model, 3) & "    " & strVoltageValue & "-3-50"
                End If
            ElseIf Right(Right(InputData.Model, 3), 1) = "L" Then
                ' Models ending in L ignore the voltage argument and frequency and always get the
                ' fixed 380/420-3-50 text.
                lstValue = Right(InputData.Model, 3) & "    380/420-3-50"
            Else
                ' If DetermineVoltageValue throws, control goes to the Catch and the 460-3-60
                ' fallback is returned.
                lstValue = Left(Right(InputData.Model, 3) & "    " & objPerf.DetermineVoltageValue(Right(InputData.Model, 3), InputData.Frequency, InputData.Phase, InputData.ProdType), 20)
                ' This branch takes the phase and frequency from InputData as they are, so an
                ' empty voltage argument gives "12A    -1-60" style text.
                lstValue = Right(InputData.Model, 3) & "    " & strVoltageValue & "-" & InputData.Phase & "-" & InputData.Frequency
            End If

        Catch ex As Exception
            ' Any exception, including one from a Model shorter than expected or a failing lookup,
            ' gives a fixed 460-3-60 code.
            lstValue = Right(InputData.Model, 3) & "    460-3-60"
        End Try

        Return lstValue

    End Function
    ''' <summary>
    ''' Returns a dictionary with the keys EnvData, RestrictEnvData and EnvRestrictNotes. The point
    ''' strings use the form "|1;Te;Tc;EnvType|2;...|", numbered from 1 in DataOrder order. With no
    ''' matching rows they are just "|". Notes default to "".
    ''' </summary>
    Private Function GetEnvData(ByRef ConnectionStringEnvelopes As String,
                        ByVal Template As String, ByVal Metric As Boolean,
                                Optional _dtEnvelope As DataTable = Nothing, Optional ByVal _dtEnvelopeRestriction As DataTable = Nothing,
                                Optional _dtEnvelopeRestrictionNotes As DataTable = Nothing) As Dictionary(Of String, String)
        '"EnvData", "RestrictEnvData", EnvRestrictNotes
        Dim output As New Dictionary(Of String, String)

        Dim dtb As New DataTable
        Dim strEnvData As String = "|"
        Dim i As Integer = 1
        ' When no preloaded envelope table is given, all three results are queried from the
        ' database. Otherwise all three come from the supplied tables. Passing _dtEnvelope without
        ' the other two tables fails on the Select calls.
        If IsNothing(_dtEnvelope) Then

            dtb = clsDataAccessLayer.GetDatatable(ConnectionStringEnvelopes, CommandType.Text,
                                                    " Select * from Envelopes Where Template='" & Replace(Template, "'", "''") & "' and Metric=" & IIf(Metric.ToString() = "True", 1, 0).ToString & " order by DataOrder")
            If dtb.Rows.Count > 0 Then
                For Each row As DataRow In dtb.Rows
                    strEnvData = strEnvData & i.ToString & ";" & row("Te").ToString & ";" & row("Tc").ToString & ";" & row("EnvType").ToString & "|"
                    i = i + 1
                Next
            End If
            output.Add("EnvData", strEnvData)


            Dim dtbRestr As New DataTable
            strEnvData = "|"
            i = 1
            dtbRestr = clsDataAccessLayer.GetDatatable(ConnectionStringEnvelopes, CommandType.Text,
                                                    " Select * from EnvRestrictions Where Template='" & Replace(Template, "'", "''") & "' and Metric=" & IIf(Metric.ToString() = "True", 1, 0).ToString & "  order by DataOrder")
            If dtbRestr.Rows.Count > 0 Then
                For Each row As DataRow In dtbRestr.Rows
                    strEnvData = strEnvData & i.ToString & ";" & row("Te").ToString & ";" & row("Tc").ToString & ";" & row("EnvType").ToString & "|"
                    i = i + 1
                Next
            End If
            output.Add("RestrictEnvData", strEnvData)


            Dim dtb3 As New DataTable
            strEnvData = ""
            i = 1
            dtb3 = clsDataAccessLayer.GetDatatable(ConnectionStringEnvelopes, CommandType.Text,
                                                    " Select * from EnvRestrictionsNotes Where Template='" & Replace(Template, "'", "''") & "' and Metric=" & IIf(Metric.ToString() = "True", 1, 0).ToString)
            If dtb3.Rows.Count > 0 Then
                ' Only the first notes row is used in the database path.
                strEnvData = dtb3.Rows(0)("Notes")
            End If
            output.Add("EnvRestrictNotes", strEnvData)

        Else
            ' DataTable.Select filters and sorts in memory by DataOrder. LIKE with a pattern that
            ' has no wildcards matches only the exact template text.
            For Each row As DataRow In _dtEnvelope.Select("Template LIKE '" + Replace(Template, "'", "''") + "' AND Metric = " + IIf(Metric.ToString() = "True", 1, 0).ToString, "DataOrder")
                strEnvData = strEnvData & i.ToString & ";" & row("Te").ToString & ";" & row("Tc").ToString & ";" & row("EnvType").ToString & "|"
                i = i + 1
            Next
            output.Add("EnvData", strEnvData)

            Dim dtbRestr As New DataTable
            strEnvData = "|"
            i = 1

            For Each row As DataRow In _dtEnvelopeRestriction.Select("Template LIKE '" + Replace(Template, "'", "''") + "' and Metric=" & IIf(Metric.ToString() = "True", 1, 0).ToString, "DataOrder")
                strEnvData = strEnvData & i.ToString & ";" & row("Te").ToString & ";" & row("Tc").ToString & ";" & row("EnvType").ToString & "|"
                i = i + 1
            Next
            output.Add("RestrictEnvData", strEnvData)


            Dim dtb3 As New DataTable
            strEnvData = ""
            i = 1
            For Each row As DataRow In _dtEnvelopeRestrictionNotes.Select("Template LIKE '" + Replace(Template, "'", "''") + "' and Metric=" & IIf(Metric.ToString() = "True", 1, 0).ToString)
                ' Every matching row overwrites strEnvData, so the last matching notes row wins
                ' here, whereas the query path keeps the first.
                strEnvData = row("Notes").ToString
            Next
            output.Add("EnvRestrictNotes", strEnvData)
        End If

        dtb.Dispose()

        Return output

    End Function
    ''' <summary>
    ''' Reads the imperial (Metric=0) restriction notes straight into InputData.EnvRestrictNotes. If
    ''' no row matches, the existing value is left unchanged.
    ''' </summary>
    Private Sub GetEnvRestrictionNotes(ByVal Template As String, ByVal ConnectionStringEnvelopes As String)

        Dim dtb3 As New DataTable
        dtb3 = clsDataAccessLayer.GetDatatable(ConnectionStringEnvelopes, CommandType.Text, " Select * from EnvRestrictionsNotes Where Template='" & Replace(Template, "'", "''") & "' And Metric=0")
        If dtb3.Rows.Count > 0 Then
            InputData.EnvRestrictNotes = dtb3.Rows(0)("Notes")
        End If
        dtb3.Dispose()

    End Sub

    ''' <summary>
    ''' Returns the scalar FC_CFH for the exact model, frequency, application and refrigerant. The
    ''' return type is an untyped Object.
    ''' </summary>
    Private Function GetCFH_ByModel(ByVal myModel As String, ByVal myFreq As String, ByVal myAppl As String, ByVal myref As String, ByRef ConnectionStringRatings As String)


        Dim lstValue As Object
        Dim strQuery As String

        ' Val reads only the leading number, so "60Hz" becomes 60, and an empty or non-numeric
        ' frequency becomes 0.
        strQuery = "SELECT CompressorList.FC_CFH FROM CompressorList where FC_Model = '" & Replace(myModel, "'", "''") & "' and FC_Frequency = " & Val(myFreq) & " and FC_Application = '" & Replace(myAppl, "'", "''") & "' and FC_Refrigerant = '" & Replace(myref, "'", "''") & "'"
        lstValue = clsDataAccessLayer.ExecuteScalar(ConnectionStringRatings, CommandType.Text, strQuery)

        ' An empty or blank result, as when no row matches, is returned as "0".
        If (lstValue & "").ToString.Trim = "" Then
            lstValue = "0"
        End If

        Return lstValue

    End Function

    ''' <summary>
    ''' Returns the discharge temperature as a one-decimal string. It returns "NA" when the product
    ''' type has no method here, and "N/A" when any step throws, including when the rating reference
    ''' is not found.
    ''' </summary>
    Private Function CalcDischargeTemp(ByVal strRefrigerant As String, ByVal dblEvapTemp As Double, ByVal dblCondTemp As Double, ByVal dblRG As Double, ByVal dblSubcooling As Double, ByVal dblRefrigerantMassFlowRate As Double, ByVal intCapacity As Double, ByVal intPower As Double, ByVal strRatingRefNo As String, Optional ByVal IsEVI As Boolean = False, Optional ByVal dblSET As Double = 0.0#, Optional ByVal dblCondenserExitSubcooling As Double = 0.0#, Optional ByVal dblInjectionFlowRate As Double = 0.0#, Optional ByVal dblInjectionPressure As Double = 0.0#) As String '//hermetic compressor change
        '//format of function could also be used in the datasheet calculations

        Try

            Dim tmpSQL As String
            Dim dr As DataTable
            Dim tmpAmbient As String
            Dim tmpProdType As String
            Dim tmpApplication As String
            Dim strDischargeTemp As String = "NA"
            Dim dblSuctionEnthalpy As Double
            Dim dblEvapPressure As Double
            Dim dblCondPressure As Double
            Dim PressureRatio As Double
            Dim TempDrop As Double

            dr = New DataTable

            ' Hyphens are removed before the property calls, so "R-410A" is passed as "R410A".
            strRefrigerant = strRefrigerant.Replace("-", "")
            tmpSQL = "SELECT RT_ProdType,RT_Ambient,RT_Application,RT_Model FROM dbo_rating where rt_RatingRefNo = '" & Replace(strRatingRefNo, "'", "''") & "' "
            dr = clsDataAccessLayer.GetDatatable(ConnectionStringCPSEC, CommandType.Text, tmpSQL)

            tmpProdType = dr.Rows(0)("RT_ProdType").ToString()
            ' A null or blank ambient defaults to 95, which is the ambient used in Tsd, Tsg and
            ' dTdis below.
            tmpAmbient = IIf(IsDBNull(dr.Rows(0)("rt_Ambient")), 95, IIf(dr.Rows(0)("rt_Ambient").ToString = "", 95, dr.Rows(0)("rt_Ambient").ToString())) '//ambient temperature changed from 90 to 95 as per dec16 release
            tmpApplication = dr.Rows(0)("RT_Application").ToString()

            '//hermetic compressor change
            If tmpProdType.ToLower() = "h" And (dr.Rows(0)("RT_Model").ToString().ToLower().StartsWith("cr") Or dr.Rows(0)("RT_Model").ToString().ToLower().StartsWith("cs") Or dr.Rows(0)("RT_Model").ToString().ToLower().StartsWith("cf") Or dr.Rows(0)("RT_Model").ToString().ToLower().StartsWith("cp")) Then
                ' Hermetic ratings whose model starts with cr, cs, cf or cp go to the hermetic
                ' routine, and its result is returned without the one-decimal formatting.
                strDischargeTemp = CalcDischargeTemp_Hermetic(strRefrigerant, dblEvapTemp, dblCondTemp, dblRG, dblRefrigerantMassFlowRate, intPower, False)
                Return strDischargeTemp
            ElseIf tmpProdType.ToLower() = "h" And Not (dr.Rows(0)("RT_Model").ToString().ToLower().StartsWith("cr") Or dr.Rows(0)("RT_Model").ToString().ToLower().StartsWith("cs") Or dr.Rows(0)("RT_Model").ToString().ToLower().StartsWith("cf") Or dr.Rows(0)("RT_Model").ToString().ToLower().StartsWith("cp")) Then
                ' Other hermetic models get "NA".
                Return strDischargeTemp
            End If

            ' These are the default regression coefficients. The EVI branch uses them as they are,
            ' and the "d" branch replaces all ten.
            Dim a0 As Double = 7.7626506
            Dim a1 As Double = -0.0024886
            Dim a2 As Double = 4.406 / 10000
            Dim a3 As Double = 0.0764987
            Dim a4 As Double = 0.0027517
            Dim a5 As Double = 0.0161853
            Dim a6 As Double = -0.0097354
            Dim a7 As Double = -0.463943
            Dim a8 As Double = 0.3032435
            Dim a9 As Double = -0.5724302
            Dim Tsd As Double = 0.0
            Dim Tsg As Double = 0.0
            Dim pr As Double = 0.0

            If tmpProdType.ToLower() = "z" Or tmpProdType.ToLower() = "d" Then 'use new coefficients
                ' Each Format call rounds an intermediate to a fixed number of decimals before it
                ' is assigned back to a Double, so later steps work on rounded values.
                dblEvapPressure = Format(objPerf.P_Dew_(strRefrigerant, dblEvapTemp), "0.000")
                dblCondPressure = Format(objPerf.P_Dew_(strRefrigerant, dblCondTemp), "0.00")
                dblSuctionEnthalpy = Format(objPerf.E_tp(dblRG, dblEvapPressure, strRefrigerant), "0.00")

                If IsEVI Then
                    Dim dblCondenserExitTemp As Double = dblSET + dblCondenserExitSubcooling
                    Dim dblInjectionEnthalpy As Double = Format(objPerf.E_tp(dblCondenserExitTemp, dblInjectionPressure, strRefrigerant), "0.00")
                    ' The three terms are mass-weighted into one enthalpy. With power 1000,
                    ' suction flow 100, suction enthalpy 110 and no injection flow, this gives
                    ' (3412 + 11000) / 100 = 144.12.
                    Dim dblMixedPowerEnthalpy As Double = Format((intPower * 3.412 + dblRefrigerantMassFlowRate * dblSuctionEnthalpy + dblInjectionFlowRate * dblInjectionEnthalpy) / (dblRefrigerantMassFlowRate + dblInjectionFlowRate), "0.00")
                    Dim dblMixedPowerTemp As Double = Format(objPerf.T_pe(dblCondPressure, dblMixedPowerEnthalpy, strRefrigerant), "0.00")

                    'output is tx2
                    Tsd = Format((CDbl(tmpAmbient) - dblRG) * ((dblRefrigerantMassFlowRate) / 100) ^ (-0.8), "0.0000")
                    ' Tsd uses only the suction flow, while Tsg uses suction plus injection flow.
                    ' Ambient 95, RG 65 and flow 100 give Tsd = 30 × 1^-0.8 = 30.
                    Tsg = Format((dblMixedPowerTemp - CDbl(tmpAmbient)) * ((dblRefrigerantMassFlowRate + dblInjectionFlowRate) / 100) ^ (-0.8), "0.0000")
                    PressureRatio = Format(dblCondPressure / dblEvapPressure, "0.0000")
                    TempDrop = a0 + a1 * Tsd ^ 2 + a2 * Tsg ^ 2 + a3 * PressureRatio ^ 2 + a4 * Tsd * Tsg + a5 * Tsd * PressureRatio + a6 * Tsg * PressureRatio + a7 * Tsd + a8 * Tsg + a9 * PressureRatio
                    ' The temperature drop from the quadratic fit is subtracted from the mixed
                    ' temperature. CInt rounds to the nearest whole number, with halves going to
                    ' even.
                    strDischargeTemp = CStr(CInt(dblMixedPowerTemp - TempDrop))
                Else
                    Dim dblPowerEnthalpy As Double
                    ' With suction enthalpy 110, power 1000 and flow 100, this gives 110 + 10 ×
                    ' 3.412 = 144.12.
                    dblPowerEnthalpy = Format(dblSuctionEnthalpy + intPower / dblRefrigerantMassFlowRate * 3.412, "0.00")
                    Dim dblSuctionEntropy As Double
                    dblSuctionEntropy = Format(objPerf.S_tp(dblRG, dblEvapPressure, strRefrigerant), "0.00000")
                    ' pr is passed into T_pe here, and its value afterwards is the divisor in OR_
                    ' in the non-"d" branch.
                    Dim dblPowerTemp As Double = Format(objPerf.T_pe(dblCondPressure, dblPowerEnthalpy, strRefrigerant, pr), "0.00")
                    If tmpProdType.ToLower() = "d" Then
                        a0 = 12.2610259
                        a1 = 3.409135 / 10
                        a2 = 2.0147 / 1000
                        a3 = 1.370218 / 10
                        a4 = -(4.89965 / 100)
                        a5 = -(8.04921 / 100)
                        a6 = -(8.1664 / 1000)
                        a7 = -4.1955993
                        a8 = 0.8759201
                        a9 = -1.0445701

                        Tsd = Format((CDbl(tmpAmbient) - dblRG) * ((dblRefrigerantMassFlowRate) / 100) ^ (-0.8), "0.0000")
                        Tsg = Format((dblPowerTemp - CDbl(tmpAmbient)) * ((dblRefrigerantMassFlowRate) / 100) ^ (-0.8), "0.0000")
                        PressureRatio = Format(dblCondPressure / dblEvapPressure, "0.0000")
                        TempDrop = a0 + a1 * Tsd ^ 2 + a2 * Tsg ^ 2 + a3 * PressureRatio ^ 2 + a4 * Tsd * Tsg + a5 * Tsd * PressureRatio + a6 * Tsg * PressureRatio + a7 * Tsd + a8 * Tsg + a9 * PressureRatio
                        strDischargeTemp = CStr(CInt(dblPowerTemp - TempDrop))
                    Else
                        ' Any product type reaching this point is "z". It uses this single linear
                        ' correction instead of the quadratic fit.
                        Dim OR_ As Double = Format((dblRefrigerantMassFlowRate) ^ (-0.8) / pr, "0.000")
                        Dim dTdis As Double = Format(dblPowerTemp - CDbl(tmpAmbient), "0.0")
                        ' With dTdis 50 and OR_ 0.1, this gives 2.6564 × 5 + 1.428 = 14.71, which
                        ' is subtracted from the power temperature.
                        Dim dTbase As Double = 2.6564 * dTdis * OR_ + 1.428
                        strDischargeTemp = CStr(CInt(dblPowerTemp - dTbase))
                    End If
                End If

            Else
                'use old coefficients
                Return strDischargeTemp
            End If

            ' FormatNumber adds one decimal to the whole-number result, so 187 becomes "187.0".
            strDischargeTemp = FormatNumber(strDischargeTemp, 1)

            Return strDischargeTemp
        Catch ex As Exception
            Return "N/A"
        End Try


    End Function


End Class
