' Provides helpers for the service-center reports: one builds a ranked count query from column and
' table names, and two look up values through NMDBSrv. The lookups return their result as a string
' and fall back to "" after logging any exception.
Imports NMRCBase
Imports System.IO
Imports tgnmdblib

Public Class SCUtils
	Private Const LOG_CAT As String = "NMRCReport"

	Private Const O_ERMSTATE As Integer = 9647
	Private Const O_ERMUSERPAR As Integer = 9605

	Private Const ERM_P_STATEID As Integer = 10244 ' Integer
	Private Const ERM_P_PARNAME As Integer = 9574 ' String
	Private Const ERM_P_PARVALUE As Integer = 9575 ' String
	Private Const ERM_P_CLASSID As Integer = 10175 ' Integer

	''' <summary>
	''' Counts cube rows per value of ref and name, with the largest counts first. All four
	''' arguments are placed into the SQL text unchanged.
	''' </summary>
	Overloads Public Shared Function getDistributionSQL(ByVal ref, ByVal name, ByVal cuberef, ByVal table)

		Dim thisString As String
		thisString = "SELECT COUNT(ErmSCCube.taskref) AS callcount, " & ref & ", " & name & " " _
			& "FROM ErmSCCube INNER JOIN " & table & " ON " & ref & " = " & cuberef & " " _
			& "GROUP BY " & ref & ", " & name & " " _
			& "ORDER BY count(ErmSCCube.taskref) DESC"
		Return thisString
	End Function

	''' <summary>
	''' Returns the matching state ids as one ", "-separated string for use in an SQL IN list. It
	''' returns "" when no state matches or when the lookup fails.
	''' </summary>
	Shared Function getClosedRelevantStates(Optional ByVal nmdbsrvname As String = "")
		Try
			Dim objLogFile As New LogFile
			Dim objFilter As New GetFilter
            Dim objNMDBSrv As New NMDBSrv(nmdbsrvname)
            objFilter.ObjectType = O_ERMSTATE

			Dim objCndFilter As New CndFilter
            ' Limits the states to those whose ERM_P_CLASSID falls in the range 1 to 2.
            objCndFilter(ERM_P_CLASSID).range(1, 2)

            Dim objVector As Vector = objNMDBSrv.srv().get(objFilter, objCndFilter)

            Dim i As Integer
            Dim allValues As String = ""
            ' The first id is written without a separator, and later ids are prefixed with ", ".
            ' Three matches give "a, b, c".
            If objVector.size > 0 Then
                For i = 0 To objVector.size - 1
                    If i = 0 Then
                        allValues = objVector(0)(ERM_P_STATEID)
                    Else
                        allValues = allValues & ", " & objVector(i)(ERM_P_STATEID)
                    End If
                Next
            End If

            Return allValues
        Catch e As Exception
            Dim objLogFile As New LogFile
            objLogFile.errorLog("Error:" & e.ToString() _
                            & vbCrLf & " getClosedRelevantStates ", "tNMCReport", "SCUtils.getClosedRelevantStates", 0)
            Return ""
        End Try
    End Function

    ' Fetch path
    Shared Function getServiceCenterURL(Optional ByVal nmdbsrvname As String = "")
        Try
            Dim objLogFile As New LogFile
            Dim objFilter As New GetFilter
            Dim objNMDBSrv As New NMDBSrv(nmdbsrvname)

            objFilter.ObjectType = O_ERMUSERPAR

            Dim objCndFilter As New CndFilter
            ' Looks up the user parameter named "sys_hd_path". When several match, only the first
            ' returned value is used.
            objCndFilter(ERM_P_PARNAME).eq("sys_hd_path")

            Dim objVector As Vector = objNMDBSrv.srv().get(objFilter, objCndFilter)
            Dim thisReturn As String = ""
            If objVector.size > 0 Then
                thisReturn = objVector(0)(ERM_P_PARVALUE)
            End If

            Return thisReturn

        Catch e As Exception
            Dim objLogFile As New LogFile
            objLogFile.errorLog("Error:" & e.ToString() _
                            & vbCrLf & " getServiceCenterURL ", "tNMCReport", "SCUtils.getServiceCenterURL", 0)
            Return ""
        End Try
    End Function

End Class
