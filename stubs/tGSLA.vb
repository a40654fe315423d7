' Plain stand-ins for the components of the system's SLA and inventory engine (tGSLA), a separate
' program that is not rebuilt here. PrepareData creates them with CreateObject by these names.
' Each writes what it was asked to do through NMRCBase.LogFile and returns the run reference
' where a number is expected.
Namespace tGSLA

    Public Class IMGroupHardware
        Private Function Called(ByVal name As String, ByVal reportrunref As Integer) As Integer
            Dim log As New NMRCBase.LogFile
            log.infoLog(name & "(" & reportrunref & ")", "tGSLA", "IMGroupHardware." & name)
            Return reportrunref
        End Function

        Public Function mainSingleHardwareSoftware(ByVal reportrunref As Integer) As Integer
            Return Called("mainSingleHardwareSoftware", reportrunref)
        End Function

        Public Function mainGroupHardware(ByVal reportrunref As Integer) As Integer
            Return Called("mainGroupHardware", reportrunref)
        End Function

        Public Function mainGroupHardwareByNode(ByVal reportrunref As Integer) As Integer
            Return Called("mainGroupHardwareByNode", reportrunref)
        End Function

        Public Function mainGroupSoftware(ByVal reportrunref As Integer) As Integer
            Return Called("mainGroupSoftware", reportrunref)
        End Function

        Public Function mainSingleHardwareChanges(ByVal reportrunref As Integer) As Integer
            Return Called("mainSingleHardwareChanges", reportrunref)
        End Function

        Public Function mainSingleSoftwareChanges(ByVal reportrunref As Integer) As Integer
            Return Called("mainSingleSoftwareChanges", reportrunref)
        End Function

        Public Function mainGroupHardwareChanges(ByVal reportrunref As Integer) As Integer
            Return Called("mainGroupHardwareChanges", reportrunref)
        End Function

        Public Function mainGroupSoftwareChanges(ByVal reportrunref As Integer) As Integer
            Return Called("mainGroupSoftwareChanges", reportrunref)
        End Function

        Public Function mainSoftwareUsage(ByVal reportrunref As Integer) As Integer
            Return Called("mainSoftwareUsage", reportrunref)
        End Function
    End Class

    Public Class SLAPrepare
        Public Property useSoltavelStep2 As Boolean

        Public Function prepareMOData(ByVal reportrunref As Integer) As Integer
            Dim log As New NMRCBase.LogFile
            log.infoLog("prepareMOData(" & reportrunref & ") useSoltavelStep2=" & useSoltavelStep2, "tGSLA", "SLAPrepare.prepareMOData")
            Return reportrunref
        End Function
    End Class

    ''' <summary>No database server of the kind the statements are written for runs here: each call is logged.</summary>
    Public Class Database
        Private Sub Called(ByVal text As String)
            Dim log As New NMRCBase.LogFile
            log.infoLog(text, "tGSLA", "Database")
        End Sub

        Public Sub initreg()
            Called("initreg")
        End Sub

        Public Sub writeReg()
            Called("writeReg")
        End Sub

        Public Sub InitMain()
            Called("InitMain")
        End Sub

        Public Sub execute(ByVal statement As String)
            Called("execute: " & statement)
        End Sub
    End Class

    Public Class Datafile
        Public Const LOG_ERROR As Integer = 1

        Public Sub writeLog(ByVal level As Integer, ByVal text As String)
            Dim log As New NMRCBase.LogFile
            log.errorLog(text, "tGSLA", "Datafile.writeLog")
        End Sub
    End Class

End Namespace
