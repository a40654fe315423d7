''' <summary>
''' Reads one named parameter value for a report from the NMDB store, filtering parameter objects by
''' report reference and parameter name together. A missing parameter goes to the debug log and an
''' exception goes to the error log, and both cases return an empty string.
''' </summary>
Public Class ReportPar

    Private Const O_ERMREPORTPAR As Integer = 9689

    '    name="ERM_P_REPORTREF">
    Private Const ERM_P_REPORTREF = 9573

    '    name="ERM_P_PARNAME">
    Private Const ERM_P_PARNAME = 9574

    '    name="ERM_P_PARVALUE">
    Private Const ERM_P_PARVALUE = 9575

    Public Shared Function load(ByVal parName As String, ByVal reportRef As Long, Optional ByVal nmdbsrvname As String = "") As String
        Try

            Dim log As New NMRCBase.LogFile
            Dim GetFilter As New tgnmdblib.GetFilter
            Dim NMDBSrv As New NMRCBase.NMDBSrv(nmdbsrvname)
            GetFilter.ObjectType = O_ERMREPORTPAR
            Dim cndfilter As New tgnmdblib.CndFilter
            ' CInt narrows the Long reference and throws beyond Integer range, which the Catch
            ' turns into an empty result.
            cndfilter(ERM_P_REPORTREF).eq(CInt(reportRef))
            cndfilter(ERM_P_PARNAME).eq(parName)

            Dim vec As tgnmdblib.Vector
            vec = NMDBSrv.srv.get(GetFilter, cndfilter)
            If vec.size > 0 Then
                ' When several parameters share the name, only the first match is returned.
                Return vec(0)(ERM_P_PARVALUE)
            Else
                log.debugLog("Could not find Report Parameter: """ & parName & """ ", 0, "tNMCReport", "ReportPar.load", 0)
                Return ""
            End If

        Catch ex As Exception

            Dim log As New NMRCBase.LogFile
            log.errorLog("Error:" & ex.ToString & vbNewLine & " While reading Report Parameter: """ & parName & """ Reportreference:" & reportRef, "tNMCReport", "ReportPar.load", 0)
            Return ""

        End Try
    End Function

End Class
