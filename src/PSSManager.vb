Imports System.IO
Imports System.Diagnostics
Imports Microsoft.Win32

''' <summary>
''' Gathers heat pump selection inputs, closes any running copy of the selection tool, then starts
''' it with the inputs on its command line.
''' </summary>
Public Class PSSManager
    Private m_ProjectName As String                   ' Project name
    Private m_Refrigerant As String                   ' Refrigerant
    Private m_IsMidPoint As Boolean                   ' True or False
    Private m_EvapTemp_dew As Double                  ' Evaporating Temp
    Private m_CondTemp_dew As Double                  ' Condensing Temp
    Private m_EvapTemp_mid As Double                  ' Evaporating Temp
    Private m_CondTemp_mid As Double                  ' Condensing Temp
    Private m_ConstRG As Boolean                      ' True or False
    Private m_RG_SHTemp As Double                     ' Degrees
    Private m_EvapSuperheat As Double                 ' Degrees
    Private m_voltage As String                      ' NA
    Private m_phase As String                         ' NA
    Private m_hertz As String                         ' NA
    Private m_CompClass As String                     ' Application Area
    Private m_IsEvapCap As Boolean                    ' True or False
    Private m_DesiredEvapOrCompCap As Double           ' Capacity in the units below
    Private m_IsVaporInjected As Boolean               ' True or False
    Private m_CondenserSubcooling As Double = 0     ' Degrees (Flags used for Coil Design)
    Private m_MaxSC_ConstSC_LiqTemp As String = "LiqTemp"      ' MaxSC, ConstSC or LiqTemp (Flags used for Coil Design)
    Private m_EconSC_LiqTemp As Double = 50

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Run Performance Selection Software for Heat Pump
    ''' </summary>
    ''' <param name="ProjectName"></param>
    ''' <param name="Refrigerant"></param>
    ''' <param name="IsMidPoint"></param>
    ''' <param name="EvapTemp"></param>
    ''' <param name="CondTemp"></param>
    ''' <param name="ConstRG"></param>
    ''' <param name="RG_SHTemp"></param>
    ''' <param name="EvapSuperheat"></param>
    ''' <param name="voltage"></param>
    ''' <param name="phase"></param>
    ''' <param name="hertz"></param>
    ''' <param name="CompClass"></param>
    ''' <param name="IsEvapCap"></param>
    ''' <param name="DesiredEvapOrCompCap"></param>
    ''' <param name="IsVaporInjected"></param>
    ''' <param name="CondenserSubcooling"></param>
    ''' <param name="MaxSC_ConstSC_LiqTemp"></param>
    ''' <param name="EconSC_LiqTemp"></param>
    ''' <remarks>
    ''' 
    ''' RunPSS_HP(pp, rt, True, Tevap, Tcond, False, -1, 5, "460", "3", "60", "2", True, 30000) ' 30,000 BTUH evap capacity with fixed RG flux
    ''' RunPSS_HP(pp, rt, True, Tevap, Tcond, True, 15, 5, "460", "3", "60", "2", True, 30000) ' 30,000 BTUH evap capacity with rcpt gas temp = 15F
    ''' RunPSS_HP(pp, rt, True, Tevap, Tcond, False, -1, 5, "460", "3", "60", "2", False, 30000) ' 30,000 BTUH comp capacity with fixed RG flux
    ''' RunPSS_HP(pp, rt, True, Tevap, Tcond, True, 15, 5, "460", "3", "60", "2", False, 30000) ' 30,000 BTUH comp capacity with rcpt gas temp = 15F
    ''' </remarks>
    Public Sub RunPSS_HP(ByVal ProjectName As String, _
                ByVal Refrigerant As String, _
                ByVal IsMidPoint As Boolean, _
                ByVal EvapTemp As Double, _
                ByVal CondTemp As Double, _
                ByVal ConstRG As Boolean, _
                ByVal RG_SHTemp As Double, _
                ByVal EvapSuperheat As Double, _
                ByVal voltage As String, _
                ByVal phase As String, _
                ByVal hertz As String, _
                ByVal CompClass As String, _
                ByVal IsEvapCap As Boolean, _
                ByVal DesiredEvapOrCompCap As Double, _
                ByVal IsVaporInjected As Boolean, _
                Optional ByVal CondenserSubcooling As Double = 0, _
                Optional ByVal MaxSC_ConstSC_LiqTemp As String = "LiqTemp", _
                Optional ByVal EconSC_LiqTemp As Double = 50)
        ' Any error in here is swallowed, so the caller gets no sign that the tool failed to
        ' start.
        Try

            ' Set Flags
            m_ProjectName = ProjectName
            m_Refrigerant = Refrigerant
            m_IsMidPoint = IsMidPoint
            m_EvapTemp_dew = EvapTemp
            m_CondTemp_dew = CondTemp
            ' The mid-point fields get the same values as the dew-point fields; only the dew-point
            ' ones go into the command.
            m_EvapTemp_mid = EvapTemp
            m_CondTemp_mid = CondTemp
            m_ConstRG = ConstRG
            m_RG_SHTemp = RG_SHTemp
            m_EvapSuperheat = EvapSuperheat
            m_voltage = voltage
            m_phase = phase
            m_hertz = hertz
            m_CompClass = CompClass
            m_IsEvapCap = IsEvapCap
            m_DesiredEvapOrCompCap = DesiredEvapOrCompCap
            m_IsVaporInjected = IsVaporInjected
            m_CondenserSubcooling = CondenserSubcooling
            m_MaxSC_ConstSC_LiqTemp = MaxSC_ConstSC_LiqTemp
            m_EconSC_LiqTemp = EconSC_LiqTemp

            ' The 18 fields are joined by "|" in a fixed order. Booleans become "True"/"False",
            ' and doubles use the current culture, so 30000 gives "...|True|30000|..." and 12.5
            ' may become "12,5".
            Dim Cmd = m_ProjectName & "|" & _
            m_Refrigerant & "|" & _
            m_IsMidPoint & "|" & _
            m_EvapTemp_dew & "|" & _
            m_CondTemp_dew & "|" & _
            m_ConstRG & "|" & _
            m_RG_SHTemp & "|" & _
            m_EvapSuperheat & "|" & _
            m_voltage & "|" & _
            m_phase & "|" & _
            m_hertz & "|" & _
            m_CompClass & "|" & _
            m_IsEvapCap & "|" & _
            m_DesiredEvapOrCompCap & "|" & _
            m_IsVaporInjected & "|" & _
            m_CondenserSubcooling & "|" & _
            m_MaxSC_ConstSC_LiqTemp & "|" & _
            m_EconSC_LiqTemp

            ' Running copies are closed first so the new instance is the only one. Failures here
            ' are ignored and the launch still goes ahead.
            Try 'Sometimes they end up with several copys running (may solve crossthreading issues)
                Dim ActiveProcesses() As Process = Process.GetProcesses()
                For Each process As Process In ActiveProcesses
                    ' ToLower makes the name match case-insensitive. The name carries no ".exe", but a
                    ' script's name may, so the extension is dropped before comparing.
                    If Path.GetFileNameWithoutExtension(process.ProcessName).ToLower = "pss" Then
                        process.Kill()
                    End If
                Next
            Catch ex As Exception
            End Try

            Dim installDir As String = ""

            Dim regWow64Key As RegistryKey = Nothing
            ' A missing key or an unreadable key leaves installDir empty, so the fixed folders
            ' below are tried instead.
            Try
                ' Try to check in HKEY_LOCAL_MACHINE\Software\Wow6432Node (for 64 bit machines)
                regWow64Key = Registry.LocalMachine.OpenSubKey("Software\Emerson Climate Technologies\Product Selection Software", False)
                If regWow64Key IsNot Nothing Then
                    ' If the value is absent this gives Nothing. VB compares Nothing equal to "",
                    ' so the fallback below still runs.
                    installDir = regWow64Key.GetValue("InstallDir")
                    regWow64Key.Close()

                End If
            Catch ex As Exception

            End Try

            ' Program Files is checked before Program Files (x86), so the first folder that exists
            ' wins.
            If installDir = "" Then
                If Directory.Exists("C:\Program Files\Emerson Climate Technologies\Product Selection Software\") Then
                    installDir = "C:\Program Files\Emerson Climate Technologies\Product Selection Software\"
                ElseIf Directory.Exists("C:\Program Files (x86)\Emerson Climate Technologies\Product Selection Software\") Then
                    installDir = "C:\Program Files (x86)\Emerson Climate Technologies\Product Selection Software\"
                End If
            End If

            'Start PSS with command line parameters.
            Dim PSSProcess As Process = New Process
            PSSProcess.StartInfo.WorkingDirectory = installDir
            ' The fallback paths already end in "\", so this doubles the separator, which Windows
            ' accepts. If no folder was found, Start throws and the outer Catch ends the call.
            PSSProcess.StartInfo.FileName = installDir & "\pss.exe"

            'Add command line argument to command
            PSSProcess.StartInfo.Arguments = Cmd

            PSSProcess.Start()

            ' Close only frees this Process object. The tool keeps running and is not waited on.
            PSSProcess.Close()
            Try
                ' The file is overwritten on each call and is written only after Start succeeded.
                Dim sw As New StreamWriter(AppDomain.CurrentDomain.BaseDirectory & "cmd_HP.txt", False)
                sw.Write(Cmd)
                sw.Flush()
                sw.Close()
            Catch ex As Exception
            End Try

        Catch ex As Exception
        End Try
    End Sub

End Class ' Do Not Remove
