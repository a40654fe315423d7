' Turns a report run's filter parameter into readable text for display: '0' becomes '*', and any
' other value is treated as an id list and resolved to object values through the object database.
' The table name selects both the object type to query and the property to show, and displayVector
' fetches, sorts and joins those values.
Imports NMRCBase
Public Class SCServiceRequestsCriteria

    'Object ids 
    Private Const O_ERMCOMPANY As Integer = 9485
    Private Const O_ERMCATEGORY As Integer = 9521
    Private Const O_ERMCUSTOMERGROUP As Integer = 9491
    Private Const O_GROUP As Integer = 8224
    Private Const O_ERMGROUP As Integer = 9476
    Private Const O_ERMPRIORITY As Integer = 9573
    Private Const O_ERMTASK As Integer = 9641
    Private Const O_ERMTASKTYPE As Integer = 9574

    'Property ids
    Private Const P_ID As Integer = 1
    Private Const P_NAME As Integer = 16
    Private Const P_PARENT As Integer = 1589
    Private Const P_FULLNAME As Integer = 10502

    ''' <summary>
    ''' Queries objects of type objID whose id equals any entry of idlist, sorts them by the display
    ''' property and concatenates each value followed by a comma, so two matches give 'A,B,' with a
    ''' trailing comma; '*' is returned when nothing matches.
    ''' </summary>
    Private Shared Function displayVector(ByVal objID, ByVal idlist, ByVal displayPropID, Optional ByVal nmdbsrvname = "") As String
        Dim aSplit
        Dim oFilter
        Dim oCnd, x, oBrowse, oEnum
        Dim idVector()
        Dim returnstr
        Dim nmdbsrv As nmdbsrv = New nmdbsrv(nmdbsrvname)

        oFilter = CreateObject("tGNMDB.GetFilter")
        oFilter.objecttype = CInt(objID)

        oCnd = CreateObject("tGNMDB.CndFilter")

        aSplit = Split(idlist, ",")
        ' The split parts are copied into a plain array for the equality condition; ids stay
        ' strings, including any spaces around them.
        ReDim idVector(UBound(aSplit))

        For x = LBound(aSplit) To UBound(aSplit)
            idVector(x) = aSplit(x)
        Next
        oCnd(P_ID).eq(idVector)

        oBrowse = nmdbsrv.srv.get(oFilter, oCnd)
        oBrowse.sort_objects(CInt(displayPropID), False)

        If oBrowse.size > 0 Then
            returnstr = ""
            For Each oEnum In oBrowse
                returnstr = returnstr & oEnum(displayPropID) & ","
            Next
        Else
            returnstr = "*"
        End If

        displayVector = returnstr

    End Function

    ''' <summary>
    ''' Categories are shown by their full name; every other table uses the plain name property.
    ''' </summary>
    Private Shared Function tableName2DispPropId(ByVal tablename As String) As Long
        Select Case tablename.ToLower
            Case "ermsccategory"
                tableName2DispPropId = P_FULLNAME
            Case Else
                tableName2DispPropId = P_NAME
        End Select
    End Function

    ''' <summary>
    ''' Cost center, department and location all map to the same group object type; an unknown table
    ''' returns -1, which is passed on to displayVector unchanged as the object type.
    ''' </summary>
    Private Shared Function tableName2ObjectId(ByVal tablename As String) As Long
        Select Case tablename.ToLower
            Case "ermsccategory"
                tableName2ObjectId = O_ERMCATEGORY
            Case "ermsccompany"
                tableName2ObjectId = O_ERMCOMPANY
            Case "ermsccostcenter"
                tableName2ObjectId = O_GROUP
            Case "ermsccustomergroup"
                tableName2ObjectId = O_ERMCUSTOMERGROUP
            Case "ermscdepartment"
                tableName2ObjectId = O_GROUP
            Case "ermscgroup"
                tableName2ObjectId = O_ERMGROUP
            Case "ermsclocation"
                tableName2ObjectId = O_GROUP
            Case "ermscpriority"
                tableName2ObjectId = O_ERMPRIORITY
            Case "ermscproject"
                tableName2ObjectId = O_ERMTASK
            Case "ermsctasktype"
                tableName2ObjectId = O_ERMTASKTYPE
            Case Else
                tableName2ObjectId = -1
        End Select
    End Function

    Public Shared Function getCriteria(ByVal parname As String, ByVal tablename As String, ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String
        Dim LogFile As LogFile = New LogFile()
        Dim variable_string As String
        Dim str As String = ""

        variable_string = ReportRunPar.load(parname, reportrunref, nmdbsrvname, "")
        ' Only exactly '0' means all; an empty value still goes to the lookup.
        If variable_string = "0" Then
            str = "*"
        Else
            Return displayVector(tableName2ObjectId(tablename), variable_string, tableName2DispPropId(tablename), nmdbsrvname)
        End If
        getCriteria = str
    End Function
End Class
