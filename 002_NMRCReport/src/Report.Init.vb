Imports NMRCBase
Partial Public Class Report

    ''' <summary>
    ''' Fills the fields from the O_ERMREPORT object with this id. A null column leaves its field
    ''' at its default; no matching record, or a failure, is logged and leaves every field as it is.
    ''' </summary>
    Protected Sub init(ByVal reportref As Long, Optional ByVal nmdbsrvname As String = "")
        readReport(P_ID, reportref, nmdbsrvname)
    End Sub

    ''' <summary>
    ''' Like init, but finds the report by its uuid.
    ''' </summary>
    Protected Sub initByUUID(ByVal reportuuid As String, Optional ByVal nmdbsrvname As String = "")
        readReport(ERM_P_UUID, reportuuid, nmdbsrvname)
    End Sub

    Private Sub readReport(ByVal keyProp As Integer, ByVal key As Object, ByVal nmdbsrvname As String)
        Try
            Dim l_cndFilter As tgnmdblib.CndFilter = New tgnmdblib.CndFilterClass
            ' An id is narrowed with CInt like the other id filters; one beyond Int32 throws and is logged below.
            l_cndFilter(keyProp).eq(If(keyProp = P_ID, CInt(key), key))

            Dim l_getFilter As tgnmdblib.GetFilter = New tgnmdblib.GetFilterClass
            l_getFilter.ObjectType = O_ERMREPORT

            Dim l_NMDBSrv As Object = New NMRCBase.NMDBSrv(nmdbsrvname)
            Dim vector As tgnmdblib.Vector = l_NMDBSrv.srv.get(l_getFilter, l_cndFilter)

            If vector.size = 0 Then
                Dim logger As New NMRCBase.LogFile
                logger.errorLog("Error while reading Report: """ & key & """ ", LOG_CAT, "NMRCReport.Report.init", 0)
                Exit Sub
            End If

            Dim report As tgnmdblib.Object = vector(0)
            m_id = report(P_ID)
            If Not IsDBNull(report(ERM_P_UUID)) Then m_reportuuid = New System.Guid(CStr(report(ERM_P_UUID).as_string()))
            If Not IsDBNull(report(ERM_P_PARENTUUID)) Then m_parentreportuuid = New System.Guid(CStr(report(ERM_P_PARENTUUID).as_string()))
            If Not IsDBNull(report(P_NAME)) Then m_name = report(P_NAME)
            If Not IsDBNull(report(P_DESCRIPTION)) Then m_description = report(P_DESCRIPTION)
            If Not IsDBNull(report(ERM_P_ROXNAME)) Then m_filename = report(ERM_P_ROXNAME)
            ' The same report path that Subscription.refreshSubscriptions4L builds from this record.
            If Not IsDBNull(report(P_VERSION)) AndAlso report(P_VERSION) = 1 Then
                m_filepath = Setting.load("RS_ROOTPATH", 0, nmdbsrvname) & "/" & report(ERM_P_PATH)
            ElseIf Not IsDBNull(report(ERM_P_ROXPATH)) Then
                m_filepath = report(ERM_P_ROXPATH)
            End If
            If Not IsDBNull(report(ERM_P_REPORTTOPICREF)) Then m_reporttopicref = report(ERM_P_REPORTTOPICREF)
            If Not IsDBNull(report(P_DELETED)) Then m_deleted = report(P_DELETED)

        Catch ex As Exception
            Dim LogFile As New NMRCBase.LogFile
            LogFile.errorLog(ex.ToString, LOG_CAT, "report.init", 0)
        End Try
    End Sub

End Class
