' Turns the stored parameters of a matrix-table report run into SQL text. The run parameters
' matrixtablerows, matrixtablecolumns and matrixtablefilters hold comma-separated
' ErmDimensionRatio ids. getSQL makes rows and columns into aliased SELECT expressions and picks
' the FROM table with getCubeName. It then adds joins, a time window, filter conditions from
' SQLFilters and a positional ORDER BY. Filter values come from run parameters named by each
' filter's record and are quoted by convertFilterValue. Other public functions return the header,
' aggregate type, unit or UUID of one column, or a union query naming the run's filters.
Imports NMRCBase

Public Class MatrixTable
	''' <summary>
	''' Log category handed to errorLog by most handlers here; getParentreportuuid, getCubeName and
	''' getSQL log under "tNMCReport" instead.
	''' </summary>
	Const LOG_CAT As String = "NMRCReport"
	''' <summary>
	''' Object type ids, set on GetFilterClass.ObjectType to choose which record type a get call
	''' reads. ErmDimensionRatio records are read by id, ErmDimensionRatioReport records are matched
	''' by their DIMENSIONRATIOREF in getCubeName, and ErmUnit records are read by id for units.
	''' </summary>
	Const O_ERMDIMENSIONRATIO As Integer = 9844
	Const O_ERMDIMENSIONRATIOREPORT As Integer = 9845
	Const O_ERMUNIT As Integer = 9846
	''' <summary>
	''' Property ids. P_ID is the key every by-id query compares with eq; the others index a column
	''' of a returned record, as in returnVector(0)(ERM_P_COLUMN).
	''' </summary>
	Const P_ID As Integer = 1
	Const P_NAME As Integer = 16
	Const ERM_P_DISPLAYNAME As Integer = 10082
	Const P_DESCRIPTION As Integer = 17
	Const ERM_P_AGGTYPE As Integer = 10659
	Const ERM_P_DIMENSION As Integer = 10660
	Const ERM_P_RATIO As Integer = 10661
	Const ERM_P_FILTERNAME As Integer = 10662
	Const ERM_P_PARNAME As Integer = 9574
	Const ERM_P_COLFILTER As Integer = 10663
	Const ERM_P_UNIT As Integer = 1613
	Const ERM_P_DIMENSIONRATIOREF As Integer = 10664
	Const ERM_P_SI As Integer = 10665
	Const ERM_P_SIDIFF As Integer = 10666
	Const ERM_P_LEFTJOIN As Integer = 10667
	Const ERM_P_COLUMN As Integer = 10668
	''' <summary>
	''' ERM_P_UUID is read from ErmDimensionRatio records by getUUID, and ERM_P_PARENTUUID from
	''' ErmDimensionRatioReport records by getCubeName, both through as_string.
	''' </summary>
	Const ERM_P_UUID as Integer = 9999
	Const ERM_P_PARENTUUID as Integer = 10644

    ''' <summary>
    ''' Computed once, when the class is first used, with an empty argument rather than any
    ''' nmdbsrvname, and then shared by every later call. getSQL pastes it unchanged into "stateref
    ''' in (...)" when the selected columns include ErmSCCube.numberClosed, so it has to be a list
    ''' that SQL accepts inside that IN clause.
    ''' </summary>
    Shared thisClosedStates As String = SCUtils.getClosedRelevantStates("")

	''' <summary>Returns the Filtertype to the filter idref</summary>
    ''' <param name="ref">ID of the filter (ErmDimensionRatio)</param>
    ''' <param name="nmdbsrvname">Name of the Server</param>
    Shared Function getColFilter(ByVal ref As Long, Optional ByVal nmdbsrvname As String = "") As String
		'Source:  ErmDimensionRatio
        Try
            ' Reads the ErmDimensionRatio record whose id equals ref. A GetFilterClass chooses the
            ' record type and a CndFilterClass holds the condition; every by-id lookup below
            ' follows this same shape.
            Dim tNMDBSrv As NMRCBase.NMDBSrv = New NMRCBase.NMDBSrv(nmdbsrvname)
            Dim getFilter As New tgnmdblib.GetFilterClass
            getFilter.ObjectType = O_ERMDIMENSIONRATIO
            Dim filter As tgnmdblib.CndFilter
            filter = New tgnmdblib.CndFilterClass
            ' CInt narrows the Long id; an id outside the Integer range throws OverflowException
            ' here, which the handler turns into "".
            filter.Item(P_ID).eq(CInt(ref))
            Dim returnVector As tgnmdblib.Vector
            returnVector = tNMDBSrv.srv.get(getFilter, filter)

            Dim retVar As String = ""
            ' No record and a DBNull column both leave "". SQLFilters puts a non-empty result in
            ' front of " in (...)", so this value is the SQL expression a filter is tested
            ' against.
            If returnVector.size > 0 Then
                If Not IsDBNull(returnVector(0)(ERM_P_COLFILTER)) Then
                    retVar = returnVector(0)(ERM_P_COLFILTER)
                End If

            End If
            Return retVar

        Catch ex As Exception
            Dim logger As New NMRCBase.LogFile
            ' The message carries the full exception text and the id. Callers cannot tell a
            ' failure from a missing record, since both give "".
            logger.errorLog(ex.ToString & "Error while reading colfilter ! ErmDimensionratio.id: """ & ref.ToString & """ ", LOG_CAT, "MatrixTable", 0)
            Return ""
        End Try


    End Function
    ''' <summary>Returns Filtername or Filterparam of the Filter with the idref</summary>
    ''' <param name="ref">ID of the filter (ErmDimensionRatio)</param>
    ''' <param name="nmdbsrvname">Name of the Server</param>
    Shared Function getFilterName(ByVal ref As Long, Optional ByVal nmdbsrvname As String = "") As Filters
        'Source:  ErmDimensionRatio
        Dim result As New Filters
        ' result is created outside the Try so that the handler can still return it; after an
        ' error callers get a Filters in its initial state.
        Try

            Dim tNMDBSrv As NMRCBase.NMDBSrv = New NMRCBase.NMDBSrv(nmdbsrvname)
            Dim getFilter As New tgnmdblib.GetFilterClass
            getFilter.ObjectType = O_ERMDIMENSIONRATIO
            Dim filter As tgnmdblib.CndFilter
            filter = New tgnmdblib.CndFilterClass
            filter.Item(P_ID).eq(CInt(ref))
            Dim returnVector As tgnmdblib.Vector
            returnVector = tNMDBSrv.srv.get(getFilter, filter)

            If returnVector.size > 0 Then
                ' Chooses where the filter gets its value. With no FILTERNAME the record names a
                ' report parameter in PARNAME and the type is 1; otherwise FILTERNAME is used with
                ' type 0. Example: FILTERNAME null and PARNAME "prio" give filtername "prio" and
                ' filtertype 1. getFilterValue then reads the run parameter of that name, and
                ' convertFilterValue picks its branch on the type.
                If IsDBNull(returnVector(0)(ERM_P_FILTERNAME)) Then
                    If Not IsDBNull(returnVector(0)(ERM_P_PARNAME)) Then
                        result.filtername = returnVector(0)(ERM_P_PARNAME)
                    End If
                    ' Type 1 is set even when PARNAME is null as well, leaving filtername as
                    ' Filters initialised it.
                    result.filtertype = 1

                Else
                    result.filtername = returnVector(0)(ERM_P_FILTERNAME)
                    result.filtertype = 0
                End If

            End If


            ' When no record matches, filtername and filtertype keep the values Filters started
            ' with.
            Return result

        Catch ex As Exception
            Dim logger As New NMRCBase.LogFile
            logger.errorLog(ex.ToString & "Error while reading filtername ! ErmDimensionratio.id: """ & ref.ToString & """ ", LOG_CAT, "MatrixTable", 0)
            Return result
        End Try

    End Function
    ''' <summary>Formats the filtervalue of a filter transfered via reports</summary>
    ''' <param name="filter">The filter to be converted</param>
    ''' <returns>A SQL ready String</returns>
    Shared Function convertFilterValue(ByVal filter As Filters) As String
        ' Builds the text that SQLFilters places inside "in (...)". Type 0 values are split on ","
        ' and stay unquoted when every part is numeric; type 1 values are split on ", " and every
        ' part is quoted.
        Dim idx As Long

        Dim allNumeric As Boolean = True
        Dim filtervalue As String
        Dim parts As Array
        If filter.filtertype = 0 Then
            ' Example: "1,2,3" has only numeric parts and is passed through unchanged below. VB
            ' IsNumeric also accepts surrounding spaces, so in "1, 2" the part " 2" counts as
            ' numeric and the value stays "1, 2".
            parts = Split(filter.filtervalue, ",")
            For idx = 0 To UBound(parts)
                If Not IsNumeric(parts(idx)) Then
                    allNumeric = False
                End If
            Next
            ' A single non-numeric entry makes the whole list text. Every non-empty part is then
            ' quoted with single quotes doubled, and empty parts are dropped. Example: "a,,b'c"
            ' gives "'a', 'b''c'". An empty value is not numeric, so it ends here as an empty
            ' result, except for the dispDeletedNodes flag.
            If allNumeric = False And filter.filtername <> "dispDeletedNodes" Then
                For idx = 0 To UBound(parts)
                    If filtervalue = "" Then
                        If parts(idx) <> "" Then
                            filtervalue = "'" & Replace(parts(idx), "'", "''") & "'"
                        End If

                    Else
                        If parts(idx) <> "" Then
                            filtervalue = filtervalue & ", '" & Replace(parts(idx), "'", "''") & "'"
                        End If

                    End If
                Next
            Else
                ' dispDeletedNodes is a flag. "1" widens the list to 0,1 and any other value gives
                ' 0, so the condition built in SQLFilters is never empty for it.
                If filter.filtername = "dispDeletedNodes" Then
                    If filter.filtervalue = "1" Then
                        filtervalue = "0,1"
                    Else
                        filtervalue = "0"
                    End If
                Else
                    ' The original value is copied rather than rebuilt from the parts, so its
                    ' spacing is kept as given.
                    filtervalue = filter.filtervalue
                End If
            End If
        Else
            ' Type 1 values are split on a comma followed by a space, so "a, b" gives "'a', 'b'"
            ' while "a,b" stays one part and gives "'a,b'". Unlike type 0, empty parts are kept
            ' and quoted: an empty value gives "''".
            parts = Split(filter.filtervalue, ", ")
            For idx = 0 To UBound(parts)
                If filtervalue = "" Then
                    filtervalue = "'" & Replace(parts(idx), "'", "''") & "'"
                Else
                    filtervalue = filtervalue & ", '" & Replace(parts(idx), "'", "''") & "'"
                End If
            Next

        End If

        ' If no part was kept the variable is still Nothing, which VB string comparison treats as
        ' equal to "".
        convertFilterValue = filtervalue
    End Function
    ''' <summary>Returns the Filtervalue as Object. If the filter gets it's value from a Parameter, the value will be read from reportrubpar</summary>
    ''' <param name="filter">The filter to be read</param>
    ''' <param name="reportRunRef">Reportrun, used for parameterfilters</param>
    ''' <param name="nmdbsrvname">Servername</param>
    Shared Function getFilterValue(ByRef filter As Filters, ByVal reportRunRef As Long, Optional ByVal nmdbsrvname As String = "") As Filters
        ' The filter name doubles as the run parameter name: for type 0 it is the record's
        ' FILTERNAME, for type 1 its PARNAME. The Filters passed in is changed in place and also
        ' returned.
        filter.filtervalue = ReportRunPar.load(filter.filtername, reportRunRef, nmdbsrvname, "")
        getFilterValue = filter

    End Function
    ''' <summary>Returns the Columnname of the column with the idref</summary>
    ''' <param name="ref">Id of the column</param>
    ''' <param name="nmdbsrvname">Name of the Server</param>
    Shared Function getColName(ByVal ref As Long, Optional ByVal nmdbsrvname As String = "") As String
        'Source:  ErmDimensionRatio
        Try
            ' Same by-id read as getColFilter. The COLUMN value is the SQL expression that
            ' SQLColums and SQLGroups place in the query, so it has to be valid against the table
            ' getCubeName chooses.
            Dim tNMDBSrv As NMRCBase.NMDBSrv = New NMRCBase.NMDBSrv(nmdbsrvname)
            Dim getFilter As New tgnmdblib.GetFilterClass
            getFilter.ObjectType = O_ERMDIMENSIONRATIO
            Dim filter As tgnmdblib.CndFilter
            filter = New tgnmdblib.CndFilterClass
            filter.Item(P_ID).eq(CInt(ref))
            Dim returnVector As tgnmdblib.Vector
            returnVector = tNMDBSrv.srv.get(getFilter, filter)

            Dim retVar As String = ""
            If returnVector.size > 0 Then
                ' There is no DBNull test here: a null COLUMN cannot be converted to String,
                ' throws, and ends in the handler's "".
                retVar = returnVector(0)(ERM_P_COLUMN)
            Else
                retVar = ""
            End If

            Return retVar

        Catch ex As Exception
            Dim logger As New NMRCBase.LogFile
            logger.errorLog(ex.ToString & "Error while reading colname ! ErmDimensionratio.id: """ & ref.ToString & """ ", LOG_CAT, "MatrixTable", 0)
            Return ""
        End Try

    End Function

    ''' <summary>Returns the Displayname of the column with the idref</summary>
    ''' <param name="ref">Id of the column</param>
    ''' <param name="nmdbsrvname">Name of the Server</param>
    Shared Function getDispName(ByVal ref As Long, Optional ByVal nmdbsrvname As String = "") As String
        'Source:  ErmDimensionRatio
        Try
            Dim tNMDBSrv As NMRCBase.NMDBSrv = New NMRCBase.NMDBSrv(nmdbsrvname)
            Dim getFilter As New tgnmdblib.GetFilterClass
            getFilter.ObjectType = O_ERMDIMENSIONRATIO
            Dim filter As tgnmdblib.CndFilter
            filter = New tgnmdblib.CndFilterClass
            filter.Item(P_ID).eq(CInt(ref))
            Dim returnVector As tgnmdblib.Vector
            returnVector = tNMDBSrv.srv.get(getFilter, filter)

            Dim retVar As String = ""
            If returnVector.size > 0 Then
                ' Reads DISPLAYNAME for getColHeader; a null value fails the conversion to String
                ' and returns "" through the handler, as in getColName.
                retVar = returnVector(0)(ERM_P_DISPLAYNAME)
            Else
                retVar = ""
            End If

            Return retVar

        Catch ex As Exception
            Dim logger As New NMRCBase.LogFile
            logger.errorLog(ex.ToString & "Error while reading colname ! ErmDimensionratio.id: """ & ref.ToString & """ ", LOG_CAT, "MatrixTable", 0)
            Return ""
        End Try

    End Function

    ''' <summary>Returns the Aggregatetype of the column with the idref</summary>
    ''' <param name="ref">Id of the column</param>
    ''' <param name="nmdbsrvname">Name of the Server</param>
    Shared Function getAggType(ByVal ref As Long, Optional ByVal nmdbsrvname As String = "") As String
        'Source:  ErmDimensionRatio
        Try
            Dim tNMDBSrv As NMRCBase.NMDBSrv = New NMRCBase.NMDBSrv(nmdbsrvname)
            Dim getFilter As New tgnmdblib.GetFilterClass
            getFilter.ObjectType = O_ERMDIMENSIONRATIO
            Dim filter As tgnmdblib.CndFilter
            filter = New tgnmdblib.CndFilterClass
            filter.Item(P_ID).eq(CInt(ref))
            Dim returnVector As tgnmdblib.Vector
            returnVector = tNMDBSrv.srv.get(getFilter, filter)

            Dim retVar As String = ""
            If returnVector.size > 0 Then
                ' The aggregate type is returned as text; getColAggtype turns it into a number
                ' with Val.
                retVar = returnVector(0)(ERM_P_AGGTYPE)
            Else
                retVar = ""
            End If

            Return retVar

        Catch ex As Exception
            Dim logger As New NMRCBase.LogFile
            logger.errorLog(ex.ToString & "Error while reading aggtype ! ErmDimensionratio.id: """ & ref.ToString & """ ", LOG_CAT, "MatrixTable", 0)
            Return ""
        End Try

    End Function

    ''' <summary>Gets the Columnheader of a column transfered via reports</summary>
    ''' <param name="reportrunref">Id of the reportrun which contains theColumn information</param>
    ''' <param name="colNo">No of the Column</param>
    ''' <param name="type">Type, which gives the Information which column should be looked for. 1:Rows 3:Filtercolumns</param>
    ''' <param name="nmdbsrvname">Servername</param>
    Shared Function getColHeader(ByVal reportrunref As Long, ByVal colNo As Long, ByVal type As Long, Optional ByVal nmdbsrvname As String = "") As String
        'Type: 1: Rows 3: FilterColumn others: Columns
        Dim columns As String = ReportRunPar.load("matrixtablecolumns", reportrunref, nmdbsrvname, "")
        ' All three lists are loaded whatever type is asked for; only one of them is used below.
        Dim filterIds As String
        Dim rows As String = ReportRunPar.load("matrixtablerows", reportrunref, nmdbsrvname, "")
        Dim columnPart() As String
        filterIds = ReportRunPar.load("matrixtablefilters", reportrunref, nmdbsrvname, "")
        ' type 1 reads rows, 3 reads filters and any other value reads columns.
        If type = 1 Then
            columnPart = Split(rows, ",")
        ElseIf type = 3 Then
            columnPart = Split(filterIds, ",")
        Else
            columnPart = Split(columns, ",")
        End If
        ' colNo is 1-based. Example: rows "12,15,20", type 1 and colNo 2 give part "15"; colNo 4
        ' fails the bound test and gives "". colNo must be at least 1: with 0 the index is -1,
        ' which passes the test but throws on the array access. An empty parameter still splits
        ' into one empty part.
        If UBound(columnPart) >= colNo - 1 Then
            ' The part is text and is converted implicitly to getDispName's Long parameter; a
            ' non-numeric part throws here, and this function has no handler.
            getColHeader = getDispName(columnPart(colNo - 1), nmdbsrvname)
        Else
            getColHeader = ""
        End If
    End Function
    ''' <summary>Returns the column aggregatetype of a specific column from the reportpar matrixtablecolumns</summary>
    ''' <param name="reportrunref">the reportrunref</param>
    ''' <param name="colNo">number of the column</param>
    Shared Function getColAggtype(ByVal reportrunref As Long, ByVal colNo As Long, Optional ByVal nmdbsrvname As String = "") As Long
        Dim columns As String = ReportRunPar.load("matrixtablecolumns", reportrunref, nmdbsrvname, "")
        Dim columnPart As Object
        ' Only matrixtablecolumns is consulted, so row and filter ids never reach this function.
        columnPart = Split(columns, ",")
        ' colNo is 1-based. The aggregate type string is converted to Long on return, an empty one
        ' and a colNo past the end give 0.
        If UBound(columnPart) >= colNo - 1 Then
            getColAggtype = Val(getAggType(columnPart(colNo - 1), nmdbsrvname))
        Else
            getColAggtype = 0
        End If

    End Function
    ''' <summary>Gets the Unit of a Column and return the Abbreviation</summary>
    ''' <param name="reportrunref">Id of the linked Reportrun</param>
    ''' <param name="column">Number of the column</param>
    ''' <param name="unitchange">Flag, which says, if Units should be converted. 1: No Conversion; 2: Kilo; 3: Mega; 4: Giga; 5: Tera</param>
    ''' <param name="nmdbsrvname">Servername</param>
    ''' <returns>Unitname as string</returns>
    Shared Function getUnit(ByVal reportrunref As Long, ByVal column As Long, Optional ByVal unitchange As Long = 1, Optional ByVal nmdbsrvname As String = "") As String
        Try
            Dim unitidx As Long
            Dim columns As String = ""
            Dim columnPart As Object
            Dim retVar As String = ""
            ' column arrives 1-based and is shifted to an array index; 0 or a negative value falls
            ' back to the first column. A column past the end throws on columnPart(column) and is
            ' caught, giving "".
            column = column - 1
            If column < 0 Then
                column = 0
            End If
            columns = ReportRunPar.load("matrixtablecolumns", reportrunref, nmdbsrvname, "")
            columnPart = Split(columns, ",")


            ' The column's own record is read first to find its UNIT id.
            Dim tNMDBSrv As NMRCBase.NMDBSrv = New NMRCBase.NMDBSrv(nmdbsrvname)
            Dim getFilter As New tgnmdblib.GetFilterClass
            getFilter.ObjectType = O_ERMDIMENSIONRATIO
            Dim filter As tgnmdblib.CndFilter
            filter = New tgnmdblib.CndFilterClass
            ' The id text is converted with CInt; a non-numeric part throws and also ends in "".
            filter.Item(P_ID).eq(CInt(columnPart(column)))
            Dim returnVector As tgnmdblib.Vector
            returnVector = tNMDBSrv.srv.get(getFilter, filter)
            If returnVector.size > 0 Then
                If Not IsDBNull(returnVector(0)(ERM_P_UNIT)) Then
                    ' unitchange 0 skips the unit lookup and returns "", even when the column has
                    ' a unit.
                    If unitchange <> 0 Then
                        Dim getFilter2 As New tgnmdblib.GetFilterClass
                        getFilter2.ObjectType = O_ERMUNIT
                        Dim filter2 As tgnmdblib.CndFilter
                        filter2 = New tgnmdblib.CndFilterClass
                        unitidx = returnVector(0)(ERM_P_UNIT)
                        ' The unit read is the column's UNIT id plus unitchange, for any
                        ' unitchange below 6. Example: UNIT 40 with unitchange 1 reads ErmUnit 41,
                        ' and with 3 reads 43; with 6 or more the id 40 itself is read. Negative
                        ' values are added as well.
                        If unitchange < 6 Then
                            unitidx = unitidx + unitchange
                        End If
                        filter2.Item(P_ID).eq(CInt(unitidx))
                        ' From here returnVector holds the ErmUnit result, not the column record.
                        returnVector = tNMDBSrv.srv.get(getFilter2, filter2)
                        If returnVector.size > 0 Then
                            ' The unit's SI text is wrapped in brackets, so "x" becomes "[x]"; a
                            ' missing unit record leaves "".
                            retVar = "[" & returnVector(0)(ERM_P_SI) & "]"
                        End If
                    End If
                End If
            End If
            Return retVar
        Catch ex As Exception
            Dim logger As New NMRCBase.LogFile
            logger.errorLog(ex.ToString & "Error while Getting UNit ! reportrunref: """ & reportrunref & """ ", LOG_CAT, "MatrixTable", 0)
            Return ""
        End Try
    End Function

    ''' <summary>Gets the parentreportuuid of a reportrun</summary>
    ''' <param name="reportrunref">the reportrunref</param>
    ''' <param name="nmdbsrvname">thje servername</param>
    Private Shared Function getParentreportuuid(ByVal reportrunref as Long, Optional ByVal nmdbsrvname As String = "") As String
		' Loads the run and returns its parentreportuuid as text. getSQL compares this text with
		' fixed UUIDs through UUID.equal and calls this function once per comparison, so the run
		' is loaded again each time.
		Dim run As ReportRun
		Try
			run = new ReportRun(reportrunref,nmdbsrvname)
			Return run.parentreportuuid.toString
		Catch ex As Exception
			' On error the empty string is returned, and that is what the callers compare.
			Dim logger As New LogFile
			logger.errorLog(ex.ToString,"tNMCReport","MatrixTable.getParentreportuuid()", 0)
			Return ""
		End Try
	End Function


	''' <summary>
	''' Builds a divisor suffix for a column from its own unit, independent of getUnit's unitchange.
	''' Without a declared return type the function returns Object, which callers concatenate as
	''' text.
	''' </summary>
	Private Shared Function calcColumn (ByVal column As Long, Optional ByVal sidiff As Long = 1, Optional ByVal nmdbsrvname As String = "")
		'Source:  ErmDimensionRatio
		Try
			Dim divideby As String = ""

			Dim tNMDBSrv As NMRCBase.NMDBSrv = New NMRCBase.NMDBSrv(nmdbsrvname)
			Dim getFilter As New tgnmdblib.GetFilterClass
			getFilter.ObjectType = O_ERMDIMENSIONRATIO
			Dim filter As tgnmdblib.CndFilter
			filter = New tgnmdblib.CndFilterClass
			filter.Item(P_ID).eq(CInt(column))
			Dim returnVector As tgnmdblib.Vector
			returnVector = tNMDBSrv.srv.get(getFilter, filter)
			If returnVector.size > 0 Then
	            If Not IsDBNull(returnVector(0)(ERM_P_UNIT)) Then
					Dim getFilter2 As New tgnmdblib.GetFilterClass
					getFilter2.ObjectType = O_ERMUNIT
					Dim filter2 As tgnmdblib.CndFilter
					filter2 = New tgnmdblib.CndFilterClass
					filter2.Item(P_ID).eq(CInt(returnVector(0)(ERM_P_UNIT)))
					returnVector = tNMDBSrv.srv.get(getFilter2, filter2)
					If returnVector.size > 0 Then
						' Example: SIDIFF 1000 gives "/1000.0", and SQLColums appends it right
						' after the column expression, as in "colA/1000.0 as field1". The ".0"
						' writes the divisor as a decimal literal, which avoids integer division
						' in databases that truncate it. No unit or no unit record gives "", and
						' the column is used as it is.
						divideby = "/" & returnVector(0)(ERM_P_SIDIFF) & ".0"
					End If
				End If
			End If
			Return divideby
		Catch ex As Exception
			Dim logger As New NMRCBase.LogFile
			logger.errorLog(ex.ToString & "Error inCalcColumn ! column id: """& column & """ ", LOG_CAT, "MatrixTable", 0)
			Return ""
		End Try

	End Function

    ''' <summary>Gets the columns for the Select part of the SQL String</summary>
    ''' <param name="columns">Id's of the columns as String</param>
    ''' <returns>Columns as String</returns>
    Private Shared Function SQLColums(ByVal columns As String, Optional ByVal columnType As Long = 0, Optional ByVal nmdbsrvname As String = "") As String
        ' Alias prefixes: type 0 names the expressions dimension1..n and type 1 names them
        ' field1..n; any other type is treated as 0.
        Dim columnTypes(1) As String
        columnTypes(0) = "dimension"
        columnTypes(1) = "field"
        If columnType > 1 Or columnType < 0 Then
            columnType = 0
        End If
        Dim columnPart() As String
        Dim SQLColumsx As String

        Dim x As Long
        If Not columns = "" Then
            ' Example: ids "12,15" with type 0 give "expr12 as dimension1, expr15 as dimension2",
            ' where each expr is the column text plus its divisor. Alias numbers follow list
            ' position, starting at 1. Each id costs one getColName query and one or two
            ' calcColumn queries.
            columnPart = Split(columns, ",")
            For x = 0 To UBound(columnPart)
                If SQLColumsx = "" Then
                    SQLColumsx = getColName(columnPart(x), nmdbsrvname) & calcColumn(columnPart(x), 1, nmdbsrvname) & " as " & columnTypes(columnType) & (x + 1)
                Else
                    SQLColumsx = SQLColumsx & ", " & getColName(columnPart(x), nmdbsrvname) & calcColumn(columnPart(x), 1, nmdbsrvname) & " as " & columnTypes(columnType) & (x + 1)
                End If
            Next
        Else
            ' An empty list gives "", which getSQL relies on when no rows are set.
            SQLColumsx = ""
        End If
        Return SQLColumsx
    End Function

    ''' <summary>Generates the Group_By part of the SQL String</summary>
    ''' <param name="columns"> ID's of the columns as string</param>
    ''' <returns>Columns in a SQL Compatible String</returns>
    Private Shared Function SQLGroups(ByVal columns As String, Optional ByVal nmdbsrvname As String = "") As String
        ' Joins the bare COLUMN expressions of the ids with "," and no divisor or alias, for
        ' example "colA,colB". An empty list still splits into one empty part, and that part is
        ' looked up.
        Dim columnPart() As String

        Dim SQLGroupsx As String

        Dim x As Long
        columnPart = Split(columns, ",")
        For x = 0 To UBound(columnPart)
            If SQLGroupsx = "" Then
                SQLGroupsx = getColName(columnPart(x), nmdbsrvname)
            Else
                SQLGroupsx = SQLGroupsx & "," & getColName(columnPart(x), nmdbsrvname)
            End If
        Next
        Return SQLGroupsx
    End Function
    ''' <summary>Generates filter in SQL compatible form</summary>
    ''' <param name="filterIds">Id's of the filters in a String</param>
    ''' <returns>Filters in SQL compatible form</returns>
    Private Shared Function SQLFilters(ByVal filterIds As String, ByVal reportRunRef As Long, Optional ByVal nmdbsrvname As String = "") As String
        ' Returns the conditions joined by " AND " with no leading keyword; getSQL decides whether
        ' WHERE or AND goes in front of it.
        Dim idx As Long
        Dim filterparts As Object
        Dim filtervalue As String
        Dim filter As Filters
        Dim SQLFiltersx As String

        Try
            filterparts = Split(filterIds, ",")
            For idx = 0 To UBound(filterparts)
                If SQLFiltersx = "" Then
                    ' Each filter id is resolved in three steps. getFilterName reads its record,
                    ' getFilterValue fills in the run parameter of that name, and
                    ' convertFilterValue makes the list text. getFilterName is called again on the
                    ' next line only to read the name.
                    filter = getFilterValue(getFilterName(filterparts(idx), nmdbsrvname), reportRunRef, nmdbsrvname)
                    filtervalue = convertFilterValue(filter)
                    ' dispDeletedNodes is recognised by the record's name. Its converted value is
                    ' "0" or "0,1", never empty.
                    If getFilterName(filterparts(idx), nmdbsrvname).filtername = "dispDeletedNodes" Then
                        SQLFiltersx = getColFilter(filterparts(idx), nmdbsrvname) & " in (" & filtervalue & ")"
                    Else
                        ' For ordinary filters, "*", "0" and an empty value, as the run parameter
                        ' holds them, mean no restriction and add no condition, but dispDeletedNodes
                        ' always adds one. Because the test is on SQLFiltersx rather than idx, a
                        ' skipped filter lets the next one start the list without a leading AND.
                        If filter.filtervalue <> "*" And filter.filtervalue <> "0" And filter.filtervalue <> "" Then
                            SQLFiltersx = getColFilter(filterparts(idx), nmdbsrvname) & " in (" & filtervalue & ")"
                        End If
                    End If
                Else
                    ' Same steps as the first branch, with " AND " before the new condition.
                    ' Example: ids "5,7" where filter 5 holds "*" and filter 7 holds "2,3" give
                    ' "c7 in (2,3)", with c7 being filter 7's COLFILTER.
                    filter = getFilterValue(getFilterName(filterparts(idx), nmdbsrvname), reportRunRef, nmdbsrvname)
                    filtervalue = convertFilterValue(filter)
                    If getFilterName(filterparts(idx), nmdbsrvname).filtername = "dispDeletedNodes" Then
                        SQLFiltersx = SQLFiltersx & " AND " & getColFilter(filterparts(idx), nmdbsrvname) & " in (" & filtervalue & ")"
                    Else
                        ' The skip test looks at the raw run value before conversion, so values
                        ' such as "0,0" or " * " still produce a condition.
                        If filter.filtervalue <> "*" And filter.filtervalue <> "0" And filter.filtervalue <> "" Then
                            SQLFiltersx = SQLFiltersx & " AND " & getColFilter(filterparts(idx), nmdbsrvname) & " in (" & filtervalue & ")"
                        End If
                    End If
                End If
            Next
            Return SQLFiltersx
        Catch ex As Exception
            ' Any exception drops every condition, and nothing is logged here.
            Return ""
        End Try
    End Function
    ''' <summary>Reads all Dimensions linked to the rows, columns and filters from the reportrunpar SQL Compatible</summary>
    ''' <param name="rows">Rows</param>
    ''' <param name="columns">Columns</param>
    ''' <param name="filters">Filters</param>
    ''' <returns>LEFT JOINS for the SQL String</returns>
    Shared Function getLeftJoins(ByVal rows As String, ByVal columns As String, ByVal filters As String, Optional ByVal nmdbsrvname As String = "") As String
        Try

            ' Collects the LEFTJOIN text from the records of all row, column and filter ids in one
            ' query and returns it space-separated, for getSQL to place after the FROM table.
            Dim leftJoins As String = ""
            Dim tNMDBSrv As NMRCBase.NMDBSrv = New NMRCBase.NMDBSrv(nmdbsrvname)
            Dim getFilter As New tgnmdblib.GetFilterClass
            getFilter.ObjectType = O_ERMDIMENSIONRATIO
            Dim filter As tgnmdblib.CndFilter
            filter = New tgnmdblib.CndFilterClass
            Dim returnVector As tgnmdblib.Vector
            Dim records As Object
            Dim alldims As Object
            ' The non-empty lists are merged with commas. Example: rows "1,2", columns "" and
            ' filters "9" give "1,2,9".
            If rows <> "" Then
                alldims = rows
            End If
            If columns <> "" Then
                If rows <> "" Then
                    alldims = alldims & "," & columns
                Else
                    alldims = columns
                End If
            End If
            If filters <> "" Then
                If alldims <> "" Then
                    alldims = alldims & "," & filters
                Else
                    alldims = filters
                End If
            End If
            ' alldims stays Nothing when all three lists are empty, and then no query is made.
            If alldims <> Nothing And alldims <> "" Then

                Dim parts As Object
                parts = Split(alldims, ",")
                ' The ids are copied into an Object array so that one eq condition matches any of
                ' them, and all records come back from a single get call.
                Dim result(UBound(parts)) As Object
                Dim intCounter As Object
                For intCounter = LBound(parts) To UBound(parts)
                    result(intCounter) = (parts(intCounter))
                Next intCounter
                filter.Item(P_ID).eq(result)
                returnVector = tNMDBSrv.srv.get(getFilter, filter)
                ' Each record with a non-null LEFTJOIN adds " " plus its text, in the order the
                ' vector returns them; records without one add nothing.
                For Each records In returnVector
                    If Not IsDBNull(records(ERM_P_LEFTJOIN)) Then
                        leftJoins = leftJoins & " " & records(ERM_P_LEFTJOIN)
                    End If
                Next
            End If
            Return leftJoins

        Catch ex As Exception
            Dim logger As New NMRCBase.LogFile
            ' On error all three lists are logged and no joins are added.
            logger.errorLog(ex.ToString & "Error in getLeftJoins ! rows:" & rows & " columns:" & columns & " filters:" & filters, LOG_CAT, "MatrixTable", 0)
            Return ""
        End Try

    End Function

    ''' <summary>Gets the Table to use depending on the content of the columns parameter. Returns different tables, depending on the type of cube (problem, node or changecube) which should be displayed. By default a overall cube is used, as only this table provide all possible dimensions.</summary>
    ''' <param name="columns">Columns which gives the Information which kind of Dimensions will be used.</param>
    ''' <param name="nmdbsrvname">Name of the Servername</param>
    Private Shared Function getCubeName(ByVal columns As String, Optional ByVal nmdbsrvname As String = "") As String
		Try

			Dim retVar As String = ""
			Dim tNMDBSrv As NMRCBase.NMDBSrv = New NMRCBase.NMDBSrv(nmdbsrvname)
			Dim getFilter As New tgnmdblib.GetFilterClass
			getFilter.ObjectType = O_ERMDIMENSIONRATIOREPORT
			Dim filter As tgnmdblib.CndFilter
			filter = New tgnmdblib.CndFilterClass
			Dim returnVector As tgnmdblib.Vector
			Dim i As Object
			Dim newcolumns As Object

			' Empty columns give "" without a query.
			If columns <> "" Then
				newcolumns = Split(columns, ",")
				' Every id is converted with CInt; a non-numeric part throws, and the handler
				' returns "".
				Dim result(UBound(newcolumns)) As Object
				For i = LBound(newcolumns) To UBound(newcolumns)
					result(i) = CInt(newcolumns (i))
				Next i
				'Filter Dimensionratios which no longer exist/are not assigned to a reportdefinition
				filter.item(ERM_P_DIMENSIONRATIOREF).eq(result)

				' Reads the ErmDimensionRatioReport records whose DIMENSIONRATIOREF is any of the
				' column ids.
				returnVector = tNMDBSrv.srv.get(getFilter, filter)
				if returnVector.size > 0 then
					' Only the first returned record decides. Its PARENTUUID is tested against the
					' fixed UUIDs in turn: the first match returns at once, and no match falls
					' through to ErmSCCube.
					If UUID.equal(returnVector(0)(ERM_P_PARENTUUID).as_string, "89B6CB9A-16C3-4970-B77B-F11617E126CF") Then
						getCubeName = "ErmSCProblemCube"
						Exit Function
					End If
					If UUID.equal(returnVector(0)(ERM_P_PARENTUUID).as_string, "dc4307ef-adb6-46fb-ba67-838932a3d1bb") Then
						getCubeName = "ErmScNode"
						Exit Function
					End If
					If UUID.equal(returnVector(0)(ERM_P_PARENTUUID).as_string, "29519a12-c1e9-4b77-a392-24ed11d08877") Then
						getCubeName = "ErmSCCubeDetail"
						Exit Function
					End If
					getCubeName = "ErmSCCube"
					Exit Function
				Else
					' A missing linked record is logged and returns "", which getSQL then writes
					' after FROM.
					Dim logger As New LogFile
					logger.errorLog("No parentreportuuid found for columns","tNMCReport","MatrixTable.getCubeName", 0)
					Return ""
				End If
				'parentreportuuid equals 89B6CB9A-16C3-4970-B77B-F11617E126CF
				' -> Problemcube
				'parentreportuuid equals dc4307ef-adb6-46fb-ba67-838932a3d1bb
				' -> Nodecube
				'parentreportuuid equals 29519a12-c1e9-4b77-a392-24ed11d08877
				' -> ErmSCCubeDetail
				'fallback -> ErmSCCube
			Else
				Return ""
			End If

		Catch ex as Exception
            Dim logger As New NMRCBase.LogFile
			logger.errorLog(ex.ToString,"tNMCReport","MatrixTable.getCubeName", 0)
			Return ""
		End Try
    End Function

    ''' <summary>Generates a SQL String for a saved matrixtable report </summary>
    ''' <param name="reportrunref">ID of the reportrun</param>
    ''' <returns>SQL String</returns>
    Shared Function getSQL(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String
        Try
            Dim logger As New NMRCBase.LogFile
            Dim run As New ReportRun(reportrunref, nmdbsrvname)
            Dim columns As String
            Dim rows As String
            Dim filterIds As String
            Dim group_by As String
            Dim cubeName As String
            Dim sqlx As String
            Dim x As Long

            ' The three lists are read once here; SQLColums, getLeftJoins and SQLFilters receive
            ' them as text.
            columns = ReportRunPar.load("matrixtablecolumns", reportrunref, nmdbsrvname, "")
            rows = ReportRunPar.load("matrixtablerows", reportrunref, nmdbsrvname, "")
            filterIds = ReportRunPar.load("matrixtablefilters", reportrunref, nmdbsrvname, "")

            ' Only the column ids decide the table; row and filter ids are not considered.
            cubeName = getCubeName(columns, nmdbsrvname)

            ' Rows become dimension1..n and columns field1..n, in that order, and the positional
            ' ORDER BY below depends on rows staying first. The comma after the row list is written
            ' only when there are rows.
            sqlx = "SELECT " & SQLColums(rows, 0, nmdbsrvname)
            If rows <> "" Then sqlx = sqlx & ","

            ' Columns follow rows in the SELECT list, each list built by SQLColums with its own
            ' alias prefix.
            sqlx = sqlx & SQLColums(columns, 1, nmdbsrvname) & " "

			' When the run's parent UUID is the one getCubeName maps to ErmScNode, ermscnode.nmid
			' is appended after the last field. The positions of the dimension columns used by
			' ORDER BY therefore stay the same.
			If UUID.equal("dc4307ef-adb6-46fb-ba67-838932a3d1bb",getParentreportuuid(reportrunref, nmdbsrvname)) Then
				sqlx = sqlx & " , ermscnode.nmid "
			End If

            sqlx = sqlx & " FROM " & cubeName & " "

            ' For this parent UUID, ErmSCChangecube is inner-joined on taskref. The ON clause
            ' names ErmSCCube directly rather than cubeName.
            If UUID.equal("2402CBAA-51E9-4CCC-99EF-2578D65F2454",getParentreportuuid(reportrunref, nmdbsrvname)) Then
                sqlx = sqlx & " inner join ErmSCChangecube on ErmSCChangecube.taskref=ErmSCCube.taskref "
            End If

            ' Joins from getLeftJoins come after the FROM table and any inner join, and before any
            ' WHERE.
            sqlx = sqlx & getLeftJoins(rows, columns, filterIds, nmdbsrvname) & " "


			' The time window is skipped for the ErmScNode parent UUID and for runs whose interval
			' parameter is "snapshot"; every other run gets a WHERE here.
			If Not UUID.equal("dc4307ef-adb6-46fb-ba67-838932a3d1bb",getParentreportuuid(reportrunref, nmdbsrvname)) Then
				If ReportRunPar.load("interval", reportrunref, nmdbsrvname, "") <> "snapshot" Then
					' The test searches the built column text, so SQLColums runs again with all
					' its lookups. When ErmSCCube.numberClosed is among the fields, rows are
					' selected by endtime within the window and by a closed state; otherwise they
					' are selected by starttime. Both bounds are inclusive, and single quotes in
					' them are doubled. Example: for ErmSCCube, starttime S and endtime E give
					' "WHERE (ErmSCCube.starttime >= 'S' AND ErmSCCube.starttime <= 'E' ) ".
					If InStr(SQLColums(columns, 1, nmdbsrvname), "ErmSCCube.numberClosed") > 0 Then
						sqlx = sqlx & "WHERE (" & cubeName & ".endtime >= '" & Replace(ReportRunPar.load("starttime", reportrunref, nmdbsrvname, ""), "'", "''") & "' AND " & cubeName & ".endtime <= '" & Replace(ReportRunPar.load("endtime", reportrunref, nmdbsrvname, ""), "'", "''") & "' AND " & cubeName & ".stateref in (" & thisClosedStates & ") )"

					Else
						sqlx = sqlx & "WHERE (" & cubeName & ".starttime >= '" & Replace(ReportRunPar.load("starttime", reportrunref, nmdbsrvname, ""), "'", "''") & "' AND " & cubeName & ".starttime <= '" & Replace(ReportRunPar.load("endtime", reportrunref, nmdbsrvname, ""), "'", "''") & "' ) "
					End If
				End If
			End If

            'Replace Commas in Filtervalues
            'Replace Filters with Parameters
            Dim filterpart As String = SQLFilters(filterIds, reportrunref, nmdbsrvname)

            ' How the filters attach depends on what is already written. The ErmScNode case had no
            ' time window, so it opens a WHERE that also excludes the nmclassref values listed.
            ' Without filters, that query gets no nmclassref condition at all. Non-snapshot runs
            ' already have a WHERE from above and add AND; snapshot runs open the WHERE here. The
            ' interval test must stay the same as the one above so that the AND always follows a
            ' WHERE.
            If filterpart <> "" Then
				If UUID.equal("dc4307ef-adb6-46fb-ba67-838932a3d1bb",getParentreportuuid(reportrunref, nmdbsrvname)) Then
					sqlx = sqlx & " WHERE ermscnode.nmclassref not in (3, 4) AND " & filterpart
				Else
					If ReportRunPar.load("interval", reportrunref, nmdbsrvname, "") <> "snapshot" Then
						sqlx = sqlx & " AND " & filterpart
					Else
						sqlx = sqlx & " WHERE " & filterpart
					End If
				End If
            End If

            ' Orders by the row positions 1..n. Example: a splitCount of 3 appends " ORDER BY
            ' 1,2,3", which are dimension1 to dimension3 because rows come first. With no rows
            ' there is no ORDER BY.
            If Utilities.splitCount(rows, ",") > 0 Then
                group_by = ""
                For x = 1 To Utilities.splitCount(rows, ",")
                    If group_by = "" Then
                        group_by = x.ToString
                    Else
                        group_by = group_by & "," & x.ToString
                    End If
                Next
                sqlx = sqlx & " ORDER BY " & group_by
            End If

            ' The finished text is written to the debug log under MATRIXTABLE before it is
            ' returned.
            logger.debugLog(sqlx, 0, "MATRIXTABLE", "MatrixTable.getSQL(" & reportrunref & ")", 0)

            Return sqlx

        Catch ex As Exception
            ' Any exception gives "", after logging with the run id.
            Dim logger As New NMRCBase.LogFile
            logger.errorLog(ex.ToString, "tNMCReport", "MatrixTable.getSQL(" & reportrunref & ")", 0)
            Return ""
        End Try
    End Function
    ''' <summary>Rebuilds a comma separated list of ids from its numeric entries</summary>
    ''' <param name="value">Comma separated ids</param>
    Private Shared Function idList(ByVal value As String) As String
        ' Keeps only the parts that parse as whole numbers after trimming and writes them back in
        ' standard form. Example: " 4, x,007," gives "4,7"; a value with no numeric part gives "".
        ' A single "0" stays "0", which getReportFilter reads as all.
        Dim ids As New System.Collections.Generic.List(Of String)
        Dim id As Long
        For Each part As String In Split(value, ",")
            If Long.TryParse(Trim(part), id) Then
                ids.Add(id.ToString)
            End If
        Next
        Return String.Join(",", ids.ToArray())
    End Function
    ''' <summary>Creates a String which contains all overall filters to be used in report definition</summary>
    ''' <param name="reportrunref">ReportrunId</param>
    ''' <param name="nmdbsrvname">Server Name</param>
    Shared Function getReportFilter(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String

        ' Builds a query of (filter, name) rows, one block per report parameter. Unlike the
        ' lookups above it has no handler, so any exception reaches the caller.
        Dim tLogFile As New LogFile
        Dim retVal As String = ""
        Dim tgroup, tproject, tcompany, tcostcenter, tlocation, tcategory, tpriority, treference, tdepartment, tcompanygroup, tworkflowtype, ttasktype, tstate, tsupporteruser, thighestsupportlevel, tsolutioncategory, tuser, tinitiator, tfunctiongroup, tcustomgroup, tdeleted As String
        ' Id lists pass through idList, so only parsed numbers are pasted into the "id in (...)"
        ' clauses below.
        tgroup = idList(ReportRunPar.load("ermgroupref", reportrunref, nmdbsrvname, ""))
        tproject = idList(ReportRunPar.load("projectref", reportrunref, nmdbsrvname, ""))
        tcompany = idList(ReportRunPar.load("companyref", reportrunref, nmdbsrvname, ""))
        tcostcenter = idList(ReportRunPar.load("costcenterref", reportrunref, nmdbsrvname, ""))
        tlocation = idList(ReportRunPar.load("locationref", reportrunref, nmdbsrvname, ""))
        tcategory = idList(ReportRunPar.load("categoryref", reportrunref, nmdbsrvname, ""))
        tpriority = idList(ReportRunPar.load("priorityref", reportrunref, nmdbsrvname, ""))
        ' reference is free text and does not go through idList; it is quoted whole below.
        treference = ReportRunPar.load("reference", reportrunref, nmdbsrvname, "")
        tdepartment = idList(ReportRunPar.load("departmentref", reportrunref, nmdbsrvname, ""))
        tcompanygroup = idList(ReportRunPar.load("customergroupref", reportrunref, nmdbsrvname, ""))
        tworkflowtype = idList(ReportRunPar.load("workflowtyperef", reportrunref, nmdbsrvname, ""))
        ttasktype = idList(ReportRunPar.load("tasktyperef", reportrunref, nmdbsrvname, ""))
        tstate = idList(ReportRunPar.load("sc_stateref", reportrunref, nmdbsrvname, ""))
        tsupporteruser = idList(ReportRunPar.load("sc_supporteruserdataref", reportrunref, nmdbsrvname, ""))
        thighestsupportlevel = idList(ReportRunPar.load("sc_maxsupportlevel", reportrunref, nmdbsrvname, ""))
        tsolutioncategory = idList(ReportRunPar.load("sc_solutioncategoryref", reportrunref, nmdbsrvname, ""))
        tuser = idList(ReportRunPar.load("sc_userdataref", reportrunref, nmdbsrvname, ""))
        tinitiator = idList(ReportRunPar.load("sc_initiatoruserdataref", reportrunref, nmdbsrvname, ""))
        tfunctiongroup = idList(ReportRunPar.load("functiongroupref", reportrunref, nmdbsrvname, ""))
        tcustomgroup = idList(ReportRunPar.load("customgroupref", reportrunref, nmdbsrvname, ""))
        ' dispDeletedNodes is read raw; only "1" or "0" add a row below.
        tdeleted = ReportRunPar.load("dispDeletedNodes", reportrunref, nmdbsrvname, "")
        ' ***

        If retVal = "" Then
            If tgroup = "0" Then
                retVal = retVal & "SELECT 'Supporter Group: ' as filter, '*' as name "
            Else
                If tgroup <> "" Then
                    retVal = retVal & "SELECT 'Supporter Group: ' as filter, name FROM ErmSCGroup where id in (" & tgroup & ") "
                End If
            End If
        Else
            If tgroup = "0" Then
                retVal = retVal & " union SELECT 'Supporter Group: ' as filter, '*' as name "
            Else
                If tgroup <> "" Then
                    retVal = retVal & " union SELECT 'Supporter Group: ' as filter, name FROM ErmSCGroup where id in (" & tgroup & ") "
                End If
            End If
        End If
        ' ***
        If retVal = "" Then
            If tproject = "0" Then
                retVal = retVal & " SELECT 'Project: ' as filter, '*' as name "
            Else
                If tproject <> "" Then
                    retVal = retVal & " SELECT 'Project: ' as filter, name from ermscproject where id in (" & tproject & ") "
                End If
            End If
        Else
            If tproject = "0" Then
                retVal = retVal & " union SELECT 'Project: ' as filter, '*' as name "
            Else
                If tproject <> "" Then
                    retVal = retVal & " union SELECT 'Project: ' as filter, name from ermscproject where id in (" & tproject & ") "
                End If
            End If
        End If
        ' ***
        If retVal = "" Then
            If tcompany = "0" Then
                retVal = retVal & " SELECT 'Company: ' as filter, '*' as name "
            Else
                If tcompany <> "" Then
                    retVal = retVal & " SELECT 'Company: ' as filter, name from ermsccompany where id in (" & tcompany & ") "
                End If
            End If
        Else
            If tcompany = "0" Then
                retVal = retVal & " union SELECT 'Company: ' as filter, '*' as name "
            Else
                If tcompany <> "" Then
                    retVal = retVal & " union SELECT 'Company: ' as filter, name from ermsccompany where id in (" & tcompany & ") "
                End If
            End If
        End If
        ' ***
        If retVal = "" Then
            If tcostcenter = "0" Then
                retVal = retVal & " SELECT 'Costcenter: ' as filter, '*' as name "
            Else
                If tcostcenter <> "" Then
                    retVal = retVal & " SELECT 'Costcenter: ' as filter, name from ermsccostcenter where id in (" & tcostcenter & ") "
                End If
            End If
        Else
            If tcostcenter = "0" Then
                retVal = retVal & " union SELECT 'Costcenter: ' as filter, '*' as name "
            Else
                If tcostcenter <> "" Then
                    retVal = retVal & " union SELECT 'Costcenter: ' as filter, name from ermsccostcenter where id in (" & tcostcenter & ") "
                End If
            End If
        End If
        ' ***
        If retVal = "" Then
            If tlocation = "0" Then
                retVal = retVal & " SELECT 'Location: ' as filter, '*' as name "
            Else
                If tlocation <> "" Then
                    retVal = retVal & " SELECT 'Location: ' as filter, name from ermsclocation where id in (" & tlocation & ") "
                End If
            End If
        Else
            If tlocation = "0" Then
                retVal = retVal & " union SELECT 'Location: ' as filter, '*' as name "
            Else
                If tlocation <> "" Then
                    retVal = retVal & " union SELECT 'Location: ' as filter, name from ermsclocation where id in (" & tlocation & ") "
                End If
            End If
        End If
        ' ***
        If retVal = "" Then
            If tcategory = "0" Then
                retVal = retVal & " SELECT 'Category: ' as filter, '*' as name "
            Else
                If tcategory <> "" Then
                    retVal = retVal & " SELECT 'Category: ' as filter, name from ermsccategory where id in (" & tcategory & ") "
                End If
            End If
        Else
            If tcategory = "0" Then
                retVal = retVal & " union SELECT 'Category: ' as filter, '*' as name "
            Else
                If tcategory <> "" Then
                    retVal = retVal & " union SELECT 'Category: ' as filter, name from ermsccategory where id in (" & tcategory & ") "
                End If
            End If
        End If
        ' ***
        If retVal = "" Then
            If tpriority = "0" Then
                retVal = retVal & " SELECT 'Priority: ' as filter, '*' as name "
            Else
                If tpriority <> "" Then
                    retVal = retVal & " SELECT 'Priority: ' as filter, name from ermscpriority where id in (" & tpriority & ") "
                End If
            End If
        Else
            If tpriority = "0" Then
                retVal = retVal & " union SELECT 'Priority: ' as filter, '*' as name "
            Else
                If tpriority <> "" Then
                    retVal = retVal & " union SELECT 'Priority: ' as filter, name from ermscpriority where id in (" & tpriority & ") "
                End If
            End If
        End If
        ' ***
        If retVal = "" Then
            If treference = "0" Then
                retVal = retVal & " SELECT 'Reference: ' as filter, '*' as name "
            Else
                If treference <> "" Then
                    ' The whole reference becomes one quoted string with its quotes doubled, so
                    ' "a,b" matches only a reference equal to "a,b". It is looked up in ermsccube
                    ' itself rather than in a name table.
                    retVal = retVal & " SELECT 'Reference: ' as filter, reference as name from ermsccube where reference in ('" & Replace(treference, "'", "''") & "') "
                End If
            End If
        Else
            If treference = "0" Then
                retVal = retVal & " union SELECT 'Reference: ' as filter, '*' as name "
            Else
                If treference <> "" Then
                    retVal = retVal & " union SELECT 'Reference: ' as filter, reference as name from ermsccube where reference in ('" & Replace(treference, "'", "''") & "') "
                End If
            End If
        End If
        ' ***
        If retVal = "" Then
            If tdepartment = "0" Then
                retVal = retVal & " SELECT 'Department: ' as filter, '*' as name "
            Else
                If tdepartment <> "" Then
                    retVal = retVal & " SELECT 'Department: ' as filter, name from ermscdepartment where id in (" & tdepartment & ") "
                End If
            End If
        Else
            If tdepartment = "0" Then
                retVal = retVal & " union SELECT 'Department: ' as filter, '*' as name "
            Else
                If tdepartment <> "" Then
                    retVal = retVal & " union SELECT 'Department: ' as filter, name from ermscdepartment where id in (" & tdepartment & ") "
                End If
            End If
        End If
        ' ***
        If retVal = "" Then
            If tcompanygroup = "0" Then
                retVal = retVal & " SELECT 'Company Group: ' as filter, '*' as name "
            Else
                If tcompanygroup <> "" Then
                    retVal = retVal & " SELECT 'Company Group: ' as filter, name from ermsccustomergroup where id in (" & tcompanygroup & ") "
                End If
            End If
        Else
            If tcompanygroup = "0" Then
                retVal = retVal & " union SELECT 'Company Group: ' as filter, '*' as name "
            Else
                If tcompanygroup <> "" Then
                    retVal = retVal & " union SELECT 'Company Group: ' as filter, name from ermsccustomergroup where id in (" & tcompanygroup & ") "
                End If
            End If
        End If
        ' ***
        If retVal = "" Then
            If tworkflowtype = "0" Then
                retVal = retVal & " SELECT 'Workflowtype: ' as filter, '*' as name "
            Else
                If tworkflowtype <> "" Then
                    retVal = retVal & " SELECT 'Workflowtype: ' as filter, name from ermscworkflowtype where id in (" & tworkflowtype & ") "
                End If
            End If
        Else
            If tworkflowtype = "0" Then
                retVal = retVal & " union SELECT 'Workflowtype: ' as filter, '*' as name "
            Else
                If tworkflowtype <> "" Then
                    retVal = retVal & " union SELECT 'Workflowtype: ' as filter, name from ermscworkflowtype where id in (" & tworkflowtype & ") "
                End If
            End If
        End If
        ' ***
        If retVal = "" Then
            If ttasktype = "0" Then
                retVal = retVal & " SELECT 'Workflow: ' as filter, '*' as name "
            Else
                If ttasktype <> "" Then
                    retVal = retVal & " SELECT 'Workflow: ' as filter, name from ermsctasktype where id in (" & ttasktype & ") "
                End If
            End If
        Else
            If ttasktype = "0" Then
                retVal = retVal & " union SELECT 'Workflow: ' as filter, '*' as name "
            Else
                If ttasktype <> "" Then
                    retVal = retVal & " union SELECT 'Workflow: ' as filter, name from ermsctasktype where id in (" & ttasktype & ") "
                End If
            End If
        End If
        ' ***
        If retVal = "" Then
            If tstate = "0" Then
                retVal = retVal & " SELECT 'State: ' as filter, '*' as name "
            Else
                If tstate <> "" Then
                    ' States are shown by their defaultname column rather than by name.
                    retVal = retVal & " SELECT 'State: ' as filter, defaultname as name from ermscstate where id in (" & tstate & ") "
                End If
            End If
        Else
            If tstate = "0" Then
                ' These two branches write "union" with no leading space; the text before them
                ' always ends in a space.
                retVal = retVal & "union SELECT 'State: ' as filter, '*' as name "
            Else
                If tstate <> "" Then
                    retVal = retVal & "union SELECT 'State: ' as filter, defaultname as name from ermscstate where id in (" & tstate & ") "
                End If
            End If
        End If
        ' ***
        If retVal = "" Then
            If tsupporteruser = "0" Then
                retVal = retVal & " SELECT 'Supporter: ' as filter, '*' as name "
            Else
                If tsupporteruser <> "" Then
                    ' Supporters are shown by fullname from ermscsupporteruserdata.
                    retVal = retVal & " SELECT 'Supporter: ' as filter, fullname as name from ermscsupporteruserdata where id in (" & tsupporteruser & ") "
                End If
            End If
        Else
            If tsupporteruser = "0" Then
                retVal = retVal & " union SELECT 'Supporter: ' as filter, '*' as name "
            Else
                If tsupporteruser <> "" Then
                    retVal = retVal & " union SELECT 'Supporter: ' as filter, fullname as name from ermscsupporteruserdata where id in (" & tsupporteruser & ") "
                End If
            End If
        End If
        ' ***
        If retVal = "" Then
            If thighestsupportlevel = "0" Then
                retVal = retVal & " SELECT 'Highest Support Level: ' as filter, '*' as name "
            Else
                If thighestsupportlevel <> "" Then
                    retVal = retVal & " SELECT 'Highest Support Level: ' as filter, name from ErmSCSupportlevel where id in (" & thighestsupportlevel & ") "
                End If
            End If
        Else
            If thighestsupportlevel = "0" Then
                retVal = retVal & " union SELECT 'Highest Support Level: ' as filter, '*' as name "
            Else
                If thighestsupportlevel <> "" Then
                    retVal = retVal & " union SELECT 'Highest Support Level: ' as filter, name from ErmSCSupportlevel where id in (" & thighestsupportlevel & ") "
                End If
            End If
        End If
        ' ***
        If retVal = "" Then
            If tsolutioncategory = "0" Then
                retVal = retVal & " SELECT 'Solution Category: ' as filter, '*' as name "
            Else
                If tsolutioncategory <> "" Then
                    ' Solution categories are read from ErmSCCategory, the same table as the
                    ' Category block, so both blocks can list the same names under different
                    ' labels.
                    retVal = retVal & " SELECT 'Solution Category: ' as filter, name from ErmSCCategory where id in (" & tsolutioncategory & ") "
                End If
            End If
        Else
            If tsolutioncategory = "0" Then
                retVal = retVal & " union SELECT 'Solution Category: ' as filter, '*' as name "
            Else
                If tsolutioncategory <> "" Then
                    retVal = retVal & " union SELECT 'Solution Category: ' as filter, name from ErmSCCategory where id in (" & tsolutioncategory & ") "
                End If
            End If
        End If
        ' ***
        If retVal = "" Then
            If tuser = "0" Then
                retVal = retVal & " SELECT 'User: ' as filter, '*' as name "
            Else
                If tuser <> "" Then
                    ' User and Initiator both read fullname from ErmSCuserdata, under different
                    ' labels.
                    retVal = retVal & " SELECT 'User: ' as filter, fullname as name from ErmSCuserdata where id in (" & tuser & ") "
                End If
            End If
        Else
            If tuser = "0" Then
                retVal = retVal & " union SELECT 'User: ' as filter, '*' as name "
            Else
                If tuser <> "" Then
                    retVal = retVal & " union SELECT 'User: ' as filter, fullname as name from ErmSCuserdata where id in (" & tuser & ") "
                End If
            End If
        End If
        ' ***
        If retVal = "" Then
            If tinitiator = "0" Then
                retVal = retVal & " SELECT 'Initiator: ' as filter, '*' as name "
            Else
                If tinitiator <> "" Then
                    retVal = retVal & " SELECT 'Initiator: ' as filter, fullname as name from ErmSCuserdata where id in (" & tinitiator & ") "
                End If
            End If
        Else
            If tinitiator = "0" Then
                retVal = retVal & " union SELECT 'Initiator: ' as filter, '*' as name "
            Else
                If tinitiator <> "" Then
                    retVal = retVal & " union SELECT 'Initiator: ' as filter, fullname as name from ErmSCuserdata where id in (" & tinitiator & ") "
                End If
            End If
        End If
        ' ***
        If retVal = "" Then
            If tfunctiongroup = "0" Then
                retVal = retVal & " SELECT 'Function Group: ' as filter, '*' as name "
            Else
                If tfunctiongroup <> "" Then
                    retVal = retVal & " SELECT 'Function Group: ' as filter, name from ErmSCFunctiongroup where id in (" & tfunctiongroup & ") "
                End If
            End If
        Else
            If tfunctiongroup = "0" Then
                retVal = retVal & " union SELECT 'Function Group: ' as filter, '*' as name "
            Else
                If tfunctiongroup <> "" Then
                    retVal = retVal & " union SELECT 'Function Group: ' as filter, name from ErmSCFunctionGroup where id in (" & tfunctiongroup & ") "
                End If
            End If
        End If
        ' ***
        If retVal = "" Then
            If tcustomgroup = "0" Then
                retVal = retVal & " SELECT 'Custom Group: ' as filter, '*' as name "
            Else
                If tcustomgroup <> "" Then
                    retVal = retVal & " SELECT 'Custom Group: ' as filter, name from ErmSCCustomgroup where id in (" & tcustomgroup & ") "
                End If
            End If
        Else
            If tcustomgroup = "0" Then
                retVal = retVal & " union SELECT 'Custom Group: ' as filter, '*' as name "
            Else
                If tcustomgroup <> "" Then
                    retVal = retVal & " union SELECT 'Custom Group: ' as filter, name from ErmSCCustomGroup where id in (" & tcustomgroup & ") "
                End If
            End If
        End If
        ' ***
        If retVal = "" Then
            ' Only "1" and "0" add a row, as Yes or No; any other value, including "", adds none.
            If tdeleted = "1" Then
                retVal = retVal & " SELECT 'Display Deleted Nodes: ' as filter, 'Yes' as name "
            Else
                If tdeleted = "0" Then
                    ' This row has no trailing space; it is the last block, so nothing is appended
                    ' after it.
                    retVal = retVal & " SELECT 'Display Deleted Nodes: ' as filter, 'No' as name"
                End If
            End If
        Else
            If tdeleted = "1" Then
                retVal = retVal & " union SELECT 'Display Deleted Nodes: ' as filter, 'Yes' as name "
            Else
                If tdeleted = "0" Then
                    retVal = retVal & " union SELECT 'Display Deleted Nodes: ' as filter, 'No' as name"
                End If
            End If
        End If
        If retVal = "" Then
            ' With no parameter set, a single empty row is returned so that the query text is
            ' never empty.
            retVal = "SELECT '' as filter, '' as name"
        End If
        ' The query is written to the debug log with the run id.
        tLogFile.debugLog(retVal, 0, "MATRIXTABLE", "MatrixTable.getReportFilter(" & reportrunref & ")", 0)

        Return retVal


    End Function
    ''' <summary>Returns the common UUID of all Columns with the spec. Type</summary>
    ''' <param name="reportrunref">Reportrun where the columns are stored for this report</param>
    ''' <param name="colNo">The Number of the column starting with 1 on the leftmost column</param>
    ''' <param name="type">The Column Type</param>
    ''' <param name="nmdbsrvname">Servername</param>
    Public Shared Function getDimensionratioUUID(ByVal reportrunref As Long, ByVal colNo As Long, ByVal type As Long, Optional ByVal nmdbsrvname As String = "") As String
        'Type: 1: Rows 3: FilterColumn others: Columns
		Dim columns As String = ReportRunPar.load("matrixtablecolumns", reportrunref, nmdbsrvname, "")
		' Uses the same list selection as getColHeader: type 1 reads rows, 3 reads filters and any
		' other value reads columns, with colNo 1-based.
		Dim filterIds As String
		Dim rows As String = ReportRunPar.load("matrixtablerows", reportrunref, nmdbsrvname, "")
		Dim columnPart() As String
		filterIds = ReportRunPar.load("matrixtablefilters", reportrunref, nmdbsrvname, "")
		If type = 1 Then
			columnPart = Split(rows, ",")
		ElseIf type = 3 Then
			columnPart = Split(filterIds, ",")
		Else
			columnPart = Split(columns, ",")
		End If
		' Example: columns "12,15" and colNo 2 give the UUID of record 15, and colNo 3 gives "".
		' colNo 0 indexes -1 and throws, and there is no handler here.
		If UBound(columnPart) >= colNo - 1 Then
			getDimensionratioUUID = getUUID(columnPart(colNo - 1), nmdbsrvname)
		Else
			getDimensionratioUUID = ""
		End If
	End Function

	''' <summary>Gets the so called commanuuid from a Columntype</summary>
	''' <param name="ref">The ID of the dimensionratio</param>
	''' <param name="nmdbsrvname">the Servername of the NMDB Server</param>
	''' <returns>commonuuid as string</returns>
	Shared Function getUUID(Byval ref as Long, Optional ByVal nmdbsrvname As String = "") As String
        'Source:  ErmDimensionRatio
        Try

            Dim tNMDBSrv As NMRCBase.NMDBSrv = New NMRCBase.NMDBSrv(nmdbsrvname)
            Dim getFilter As new tgnmdblib.GetFilterClass
			getFilter.ObjectType = O_ERMDIMENSIONRATIO
            Dim filter As tgnmdblib.CndFilter
            filter = new tgnmdblib.CndFilterClass
            ' ref is narrowed with CInt; an out-of-range id throws and returns "" from the
            ' handler.
            filter.Item(P_ID).eq(CInt(ref))
            Dim returnVector As tgnmdblib.Vector
            returnVector = tNMDBSrv.srv.get(getFilter, filter)

            Dim retVar As String = ""
            If returnVector.size > 0 Then
                ' The UUID is read with as_string; when no record matches, the result is "".
                retVar = returnVector(0)(ERM_P_UUID).as_string
            Else
                retVar = ""
            End If

            Return retVar

        Catch ex As Exception
            Dim logger As New NMRCBase.LogFile
			logger.errorLog(ex.ToString() & "Error while reading colname ! ErmDimensionratio.UUID: """& ref.ToString() & """ ", LOG_CAT, "MatrixTable", 0)
            Return ""
        End Try

    End Function
End Class
