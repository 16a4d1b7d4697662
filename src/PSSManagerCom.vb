' Declares a COM-visible class, registered under fixed class, interface and events GUIDs, that
' keeps per-instance fields and a working directory shared by every instance.
Option Strict Off
Option Explicit On

<ComClass(PSSManagerCom.ClassId, PSSManagerCom.InterfaceId, PSSManagerCom.EventsId)>
Partial Public Class PSSManagerCom

    Public Const ClassId As String = "2c8fca5d-7942-449c-a938-2ddd9391c460"

    Public Const InterfaceId As String = "184970cf-c713-4f77-b284-1768a741d17c"

    Public Const EventsId As String = "4aab08c5-7ae2-4d7a-ac7a-4e799de60f6c"

    ''' <summary>
    ''' The upper bound is 10, so the array has 11 elements, indices 0 through 10.
    ''' </summary>
    Private CC(10) As String
    Private CI(10) As String
    Private InputData As New Inputs_Manager
    Dim objPerf As New PerfdllNet.clsPerfdll
    Dim InjPress As Double
    Dim SatEconomizerTemp As Double
    Dim InjectionMassFlowRate As Double
    Dim ConnectionStringCPSEC As String
    Dim PSSPath As String = String.Empty
    ''' <summary>
    ''' This field is Shared, so a path set through any instance is seen by every instance in the
    ''' process.
    ''' </summary>
    Public Shared strWorkingDir As String

    Public Sub setWorkingDir(strWorkingDirPath As String)

        strWorkingDir = strWorkingDirPath

    End Sub

End Class
