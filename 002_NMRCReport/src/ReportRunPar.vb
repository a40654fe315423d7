' Stores and reads named parameter values for one report run as objects of type O_ERMREPORTRUNPAR
' on an NMDB server, each linked to its run through the ERM_P_REPORT attribute. Each method opens
' its own server connection by name and builds a condition filter on the run reference, plus the
' parameter name in every method except copy. Failures are logged and turned into an empty string,
' -1 or False instead of being thrown. Option Strict Off is required for the late-bound indexing
' on returned vector items.
Option Strict Off

Imports Microsoft.VisualBasic
Imports NMRCBase.Setting
Imports NMRCReport.Report
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Web
Imports System.Web.Services

Public Class ReportRunPar

    Const LOG_CAT As String = "NMRCReport"
    ''' <summary>
    ''' Integer ids of the stored object type and its attributes, used as indexers on filters and
    ''' objects.
    ''' </summary>
    Const O_ERMREPORTRUNPAR As Integer = 9490 ' (PK)
    'Properties of ReportRunPar
    Const ERM_P_REPORT As Integer = 9636 'LINK to ermreportrun PK
    Const P_NAME As Integer = 16
    Const P_VALUE As Integer = 1312

  Public Shared Function load(ByVal parname As String, ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "", Optional ByVal reportuuid As String = "") As String
    Try
      Dim mylog As New NMRCBase.LogFile
      ' A run reference of 0 means no run exists yet, so the report template's default is used,
      ' but only when a report uuid is given; otherwise the query below runs against reference 0.
      If reportrunref = 0 And reportuuid <> "" Then
        ' return default value from report template
        mylog.debugLog("Load default value for parameter " & parname & " because reportrunref = 0", , "tNMCReport", "ReportRunPar.load")
        Dim myreport As New Report(reportuuid, nmdbsrvname)
        Return ReportPar.load(parname, myreport.id, nmdbsrvname)
      End If

      'Initialise NMData Connection
      Dim mygetfilter As New tgnmdblib.GetFilter
      Dim mysrv As New NMRCBase.NMDBSrv(nmdbsrvname)
      mygetfilter.ObjectType = O_ERMREPORTRUNPAR
      Dim mycndfilter As New tgnmdblib.CndFilter

      ' CInt throws OverflowException for references outside the Int32 range, which the Catch
      ' turns into an empty result.
      mycndfilter(ERM_P_REPORT).eq(CInt(reportrunref)) 'LINK to ermreportrun PK
      mycndfilter(P_NAME).eq(parname)

      Dim myvector As tgnmdblib.Vector
      myvector = mysrv.srv.get(mygetfilter, mycndfilter)

      ' If several rows share the same run and name, only the first one the server returns is
      ' used.
      If myvector.size > 0 Then
        Return myvector(0)(P_VALUE)
      Else
        mylog.debugLog(parname, , "ReportRunPar.load", "Could not find Reportrun Parameter")
        Return ""
      End If
    Catch ex As Exception
      Dim mylog As New NMRCBase.LogFile()
      mylog.errorLog("Error:" & ex.ToString & vbCrLf & " While reading Reportrun Parameter: """ & parname & """ Reportreference:" & reportrunref, "tNMCReport", "ReportRunPar.load")
      Return ""
    End Try
  End Function


  ''' <summary>
  ''' Returns -1 for a missing parameter (CLng of "" throws) and for non-numeric text, which a
  ''' stored -1 cannot be told apart from.
  ''' </summary>
  Public Shared Function loadLong(ByVal parname As String, ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As Long
    Try
      Return CLng(ReportRunPar.load(parname, reportrunref, nmdbsrvname))
    Catch ex As Exception
      Dim mylog As New NMRCBase.LogFile()
      mylog.errorLog(ex.ToString & "Error while converting Reportrun Parameter: """ & parname & """ into a long value!", LOG_CAT, "ReportRunPar.load")
      Return -1
    End Try
  End Function


  ''' <summary>
  ''' Writes P_VALUE on whatever matches the run and name filter without checking that a match
  ''' exists, so it returns True even when nothing was changed; insert is the variant that creates
  ''' missing rows.
  ''' </summary>
  Public Shared Function update(ByVal parname As String, ByVal parvalue As String, ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As Boolean
    Try

      Dim mysrv As New NMRCBase.NMDBSrv(nmdbsrvname)
      Dim mygetfilter As New tgnmdblib.GetFilter
      mygetfilter.ObjectType = O_ERMREPORTRUNPAR
      Dim mycndfilter As New tgnmdblib.CndFilter

      mycndfilter(ERM_P_REPORT).eq(CInt(reportrunref))
      mycndfilter(P_NAME).eq(parname)

      Dim myobject As New tgnmdblib.Object
      myobject.ObjectType = O_ERMREPORTRUNPAR
      myobject(P_VALUE) = parvalue
      myobject(ERM_P_REPORT) = CInt(reportrunref)
      mysrv.srv.set(myobject, mycndfilter)

      Return True
    Catch ex As Exception
      Dim mylog As New NMRCBase.LogFile()
      mylog.errorLog("Error:" & ex.ToString & vbCrLf & " While updating Reportrun Parameter: """ & parname & """ Reportreference:" & reportrunref, "tNMCReport", "ReportRunPar.update")
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Works as an upsert: it looks for an existing run/name row first, then overwrites it or creates
  ''' a new one. For example, calling it twice with "Year" for run 5 creates the row once and then
  ''' updates it.
  ''' </summary>
  Public Shared Function insert(ByVal parname As String, ByVal parvalue As String, ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As Boolean
    Try
      Dim mysrv As New NMRCBase.NMDBSrv(nmdbsrvname)
      Dim mygetfilter As New tgnmdblib.GetFilter
      mygetfilter.ObjectType = O_ERMREPORTRUNPAR
      Dim mycndfilter As New tgnmdblib.CndFilter
      mycndfilter(ERM_P_REPORT).eq(CInt(reportrunref))
      mycndfilter(P_NAME).eq(parname)

      Dim myvector As tgnmdblib.Vector
      myvector = mysrv.srv.get(mygetfilter, mycndfilter)

      Dim myobject As New tgnmdblib.Object
      myobject.ObjectType = O_ERMREPORTRUNPAR
      ' P_NAME is set here, unlike in update, because a created row must carry its name for later
      ' lookups.
      myobject(P_NAME) = parname
      myobject(P_VALUE) = parvalue
      myobject(ERM_P_REPORT) = CInt(reportrunref)
      If myvector.size > 0 Then
        mysrv.srv.set(myobject, mycndfilter)
      Else
        mysrv.srv.create(myobject)
      End If

            Return True
    Catch ex As Exception
      Dim mylog As New NMRCBase.LogFile()
      mylog.errorLog("Error:" & ex.ToString & vbCrLf & " While inserting Reportrun Parameter: """ & parname & """ Reportreference:" & reportrunref, "tNMCReport", "ReportRunPar.load")
      Return False
        End Try
  End Function

  ''' <summary>
  ''' Reads every parameter of the source run and points each fetched object at the new run before
  ''' passing the whole vector to create. It returns True even when the source run has no
  ''' parameters.
  ''' </summary>
  Public Shared Function copy(ByVal reportrunref As Long, ByVal newreportrunref As Long, Optional ByVal nmdbsrvname As String = "") As Boolean
    Try
      Dim mysrv As New NMRCBase.NMDBSrv(nmdbsrvname)
      Dim mygetfilter As New tgnmdblib.GetFilter
      mygetfilter.ObjectType = O_ERMREPORTRUNPAR
      Dim mycndfilter As New tgnmdblib.CndFilter
      mycndfilter(ERM_P_REPORT).eq(CInt(reportrunref))

      Dim myvector As tgnmdblib.Vector
      myvector = mysrv.srv.get(mygetfilter, mycndfilter)
      Dim myobject As New tgnmdblib.Object
            Dim myrunpar As Object
            If myvector.size > 0 Then

                For Each myrunpar In myvector
                    myrunpar(ERM_P_REPORT) = CInt(newreportrunref)
                Next
                mysrv.srv.create(myvector)
            End If

            Return True
    Catch ex As Exception
      Dim mylog As New NMRCBase.LogFile()
      mylog.errorLog("Error:" & ex.ToString & vbCrLf & " While copying Reportrun Parameters for reportrunreference:" & reportrunref, "tNMCReport", "ReportRunPar.load")
      Return False
        End Try
    End Function
End Class
