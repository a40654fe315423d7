''' <summary>
''' Records, on a per-run render object in the NMDB store, which output formats a report run should
''' be produced in, with one flag property per format. save turns the format name into that flag's
''' property id and asks exists whether a render object for the run reference is already there. If
''' not, insertRun creates one, and then updateRun sets the flag. Each helper opens its own NMDBSrv
''' connection from the optional server name and turns any exception into an error log entry and a
''' False result, so save reports failure only through its Boolean.
''' </summary>
Public Class RenderReportRun

    Private Const LOG_CAT As String = "RENDERREPORTRUN"
    'Prop Reference of ERM_P_ACTUATEWEB
    Private Const ERM_P_RENDACTUATEWEB = 10623
    'Prop Reference of ERM_P_RENDEXCEL
    Private Const ERM_P_RENDEXCEL = 10624
    'Prop Reference of ERM_P_RENDHTML32
    Private Const ERM_P_RENDHTML32 = 10625
    'Prop Reference of ERM_P_RENDHTML40
    Private Const ERM_P_RENDHTML40 = 10626
    'Prop Reference of ERM_P_RENDHTMLOWC
    Private Const ERM_P_RENDHTMLOWC = 10627
    'Prop Reference of ERM_P_RENDXML
    Private Const ERM_P_RENDXML = 10628
    'Prop Reference of ERM_P_RENDCSV
    Private Const ERM_P_RENDCSV = 10629
    'Prop Reference of ERM_P_RENDPDF
    Private Const ERM_P_RENDPDF = 10630
    'Prop Reference of ERM_P_RENDIMAGE
    Private Const ERM_P_RENDIMAGE = 10631
    'Prop Reference of ERM_P_RENDMHTML
    Private Const ERM_P_RENDMHTML = 10632
    'name="O_ERMRENDERREPORTRUN">
    Private Const O_ERMRENDERREPORTRUN = 9834
    'Prop Reference of ERM_P_REPORTRUNREF
    Private Const ERM_P_REPORTRUNREF = 9576

    Sub New()

    End Sub

    'Render Report Run 
    Function save(ByVal format As String, ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As Boolean

        Dim lFormatProp As Integer
        ' Matching is case-insensitive through UCase, so "pdf" and "Pdf" both select ERM_P_RENDPDF
        ' (10630).
        Select Case UCase(format)
            Case "ACTUATEWEB"
                lFormatProp = ERM_P_RENDACTUATEWEB
            Case "EXCEL"
                lFormatProp = ERM_P_RENDEXCEL
            Case "HTML3.2"
                lFormatProp = ERM_P_RENDHTML32
            Case "HTML4.0"
                lFormatProp = ERM_P_RENDHTML40
            Case "HTMLOWC"
                lFormatProp = ERM_P_RENDHTMLOWC
            Case "XML"
                lFormatProp = ERM_P_RENDXML
            Case "CSV"
                lFormatProp = ERM_P_RENDCSV
            Case "PDF"
                lFormatProp = ERM_P_RENDPDF
            Case "IMAGE"
                lFormatProp = ERM_P_RENDIMAGE
            Case "MHTML"
                lFormatProp = ERM_P_RENDMHTML
            Case Else
                ' A format without a flag of its own can't be recorded.
                Return False
        End Select

        ' An existing render object only needs its flag set, while a new run first gets an object
        ' that carries just the run reference.
        If exists(reportrunref, nmdbsrvname) Then
            Return updateRun(lFormatProp, reportrunref, nmdbsrvname)
        Else
            ' AndAlso skips the update when creation fails, so the flag is not written when no
            ' object was created.
            Return insertRun(reportrunref, nmdbsrvname) AndAlso updateRun(lFormatProp, reportrunref, nmdbsrvname)
        End If
    End Function

    Private Function exists(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As Boolean

        Try

            Dim NMDBSrv As New NMRCBase.NMDBSrv(nmdbsrvname)
            Dim GetFilter As New tgnmdblib.GetFilter
            Dim CndFilter As New tgnmdblib.CndFilter

            ' The Long reference is narrowed with CInt, which throws OverflowException beyond
            ' Integer range; the Catch below turns that into False.
            CndFilter(ERM_P_REPORTRUNREF).eq(CInt(reportrunref))
            GetFilter.ObjectType = O_ERMRENDERREPORTRUN

            Dim vec As tgnmdblib.Vector
            vec = NMDBSrv.srv.get(GetFilter, CndFilter)

            ' Any number of matches counts as present; duplicates are not told apart.
            If vec.size > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ' A failed lookup reads as not found, which sends save down the insert path.
            Dim log As New NMRCBase.LogFile()
            log.errorLog(ex.ToString, LOG_CAT, "renderreportrun.exists", 0)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Creates the render object with only its object type and run reference set; the format flags
    ''' are written afterwards by updateRun.
    ''' </summary>
    Private Shared Function insertRun(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As Boolean

        Try
            Dim NMDBSrv As New NMRCBase.NMDBSrv(nmdbsrvname)
            Dim obj As New tgnmdblib.Object

            obj.ObjectType = O_ERMRENDERREPORTRUN
            obj(ERM_P_REPORTRUNREF) = CInt(reportrunref)

            NMDBSrv.srv.create(obj)

            Return True

        Catch ex As Exception
            Dim log As New NMRCBase.LogFile
            log.errorLog(ex.ToString, LOG_CAT, "renderreportrun.insertrun", 0)
            Return False
        End Try

    End Function

    Private Shared Function updateRun(ByVal propFormat As Long, ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As Boolean

        Try
            Dim NMDBSrv As New NMRCBase.NMDBSrv(nmdbsrvname)
            Dim obj As New tgnmdblib.Object
            Dim cndfilter As New tgnmdblib.CndFilter

            obj.ObjectType = O_ERMRENDERREPORTRUN

            ' When propFormat is ERM_P_RENDHTMLOWC, this line and the next write the same
            ' property, so only that one flag is set.
            obj(CInt(propFormat)) = 1
            obj(ERM_P_RENDHTMLOWC) = 1 'So we can actually see the report


            ' The set applies to every render object whose run reference matches, not to a single
            ' object chosen by id.
            cndfilter(ERM_P_REPORTRUNREF).eq(CInt(reportrunref))
            NMDBSrv.srv.set(obj, cndfilter)
            Return True

        Catch ex As Exception

            Dim log As New NMRCBase.LogFile
            log.errorLog(ex.ToString, LOG_CAT, "renderreportrun.updateRun", 0)

            Return False

        End Try

    End Function

End Class
