' Stand-in for tgnmdblib, the client of the system's object database server, which can't be had
' here: an in-memory object database, one per process, with only the members NMRCReport calls.
' Condition and sort kinds are CINEMA's CND_TYPE and SORT codes.
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports CINEMA

Namespace tgnmdblib

    ''' <summary>A record: an object type and properties keyed by integer ids; property 1 is its id.</summary>
    Public Class [Object]
        Friend m_props As New Dictionary(Of Integer, Object)
        Public Property ObjectType As Integer

        ''' <summary>A property never set reads as DBNull.Value.</summary>
        Default Public Property Item(ByVal prop As Integer) As Object
            Get
                Dim value As Object = Nothing
                If m_props.TryGetValue(prop, value) Then Return value
                Return DBNull.Value
            End Get
            Set(ByVal value As Object)
                m_props(prop) = value
            End Set
        End Property

        Friend Function Clone() As [Object]
            Dim copy As New [Object]
            copy.ObjectType = ObjectType
            For Each pair In m_props
                copy.m_props(pair.Key) = pair.Value
            Next
            Return copy
        End Function
    End Class

    Public Class ObjectClass
        Inherits [Object]
    End Class

    Public Class Uuid
        Private m_text As String

        Public Sub New()
            m_text = Guid.Empty.ToString().ToUpperInvariant()
        End Sub

        Public Sub New(ByVal text As String)
            m_text = New Guid(text).ToString().ToUpperInvariant()
        End Sub

        ''' <summary>A new random uuid value to store.</summary>
        Public Function generate() As Uuid
            Return New Uuid(Guid.NewGuid().ToString())
        End Function

        Public Function as_string() As String
            Return m_text
        End Function

        Public Overrides Function ToString() As String
            Return m_text
        End Function
    End Class

    ''' <summary>One condition on one property, as a CND_TYPE code and its values.</summary>
    Public Class Condition
        Friend Kind As Integer = CND_TYPE.CND_NONE
        Friend Value As Object
        Friend Value2 As Object

        Private Sub Define(ByVal kind As Integer, ByVal value As Object, Optional ByVal value2 As Object = Nothing)
            Me.Kind = kind
            Me.Value = value
            Me.Value2 = value2
        End Sub

        ''' <summary>An array means any of its values.</summary>
        Public Sub eq(ByVal value As Object)
            Define(CND_TYPE.CND_EQ, value)
        End Sub

        Public Sub ls(ByVal value As Object)
            Define(CND_TYPE.CND_LS, value)
        End Sub

        ''' <summary>Both ends are included.</summary>
        Public Sub range(ByVal low As Object, ByVal high As Object)
            Define(CND_TYPE.CND_RG, low, high)
        End Sub

        ''' <summary>* and ? are wildcards; case is ignored.</summary>
        Public Sub match(ByVal pattern As String)
            Define(CND_TYPE.CND_MTCH, pattern)
        End Sub

        Public Sub is_not_null()
            Define(CND_TYPE.CND_NEQ, DBNull.Value)
        End Sub

        Friend Function Holds(ByVal actual As Object) As Boolean
            Select Case Kind
                Case CND_TYPE.CND_EQ
                    If TypeOf Value Is Array Then
                        For Each one As Object In DirectCast(Value, Array)
                            If Compare(actual, one) = 0 Then Return True
                        Next
                        Return False
                    End If
                    Return Compare(actual, Value) = 0
                Case CND_TYPE.CND_NEQ
                    Return Compare(actual, Value) <> 0
                Case CND_TYPE.CND_LS
                    Return Not IsDBNull(actual) AndAlso Compare(actual, Value) < 0
                Case CND_TYPE.CND_RG
                    Return Not IsDBNull(actual) AndAlso Compare(actual, Value) >= 0 AndAlso Compare(actual, Value2) <= 0
                Case CND_TYPE.CND_MTCH
                    If IsDBNull(actual) Then Return False
                    Dim pattern As String = "^" & Regex.Escape(CStr(Value)).Replace("\*", ".*").Replace("\?", ".") & "$"
                    Return Regex.IsMatch(Text(actual), pattern, RegexOptions.IgnoreCase)
            End Select
            Return True
        End Function

        Private Shared Function Text(ByVal value As Object) As String
            If TypeOf value Is Date Then Return CDate(value).ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
            Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
        End Function

        Private Shared Function UuidText(ByVal value As Object) As String
            Return value.ToString().Trim("{"c, "}"c, " "c).ToUpperInvariant()
        End Function

        Private Shared Function IsNumber(ByVal value As Object) As Boolean
            If TypeOf value Is Boolean OrElse TypeOf value Is Date Then Return False
            If TypeOf value Is String Then
                Dim d As Double
                Return Double.TryParse(CStr(value), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d)
            End If
            Return TypeOf value Is IConvertible
        End Function

        ''' <summary>
        ''' Orders two values the way the code expects them to meet: null before everything, numbers
        ''' against numeric text, dates against dates, a Uuid by its text without regard to case,
        ''' and everything else as text.
        ''' </summary>
        Friend Shared Function Compare(ByVal a As Object, ByVal b As Object) As Integer
            If a Is Nothing Then a = DBNull.Value
            If b Is Nothing Then b = DBNull.Value
            If IsDBNull(a) OrElse IsDBNull(b) Then Return If(IsDBNull(a), 0, 1) - If(IsDBNull(b), 0, 1)
            If TypeOf a Is Uuid OrElse TypeOf b Is Uuid OrElse TypeOf a Is Guid OrElse TypeOf b Is Guid Then
                Return String.Compare(UuidText(a), UuidText(b), StringComparison.Ordinal)
            End If
            If TypeOf a Is Date OrElse TypeOf b Is Date Then
                Return Date.Compare(CDate(a), CDate(b))
            End If
            If IsNumber(a) AndAlso IsNumber(b) Then
                Return Convert.ToDouble(a, Globalization.CultureInfo.InvariantCulture).CompareTo(Convert.ToDouble(b, Globalization.CultureInfo.InvariantCulture))
            End If
            Return String.Compare(Text(a), Text(b), StringComparison.Ordinal)
        End Function
    End Class

    ''' <summary>Conditions on properties, one per property; all must hold.</summary>
    <Runtime.InteropServices.ProgId("tGNMDB.CndFilter")> Public Class CndFilter
        Private m_conditions As New Dictionary(Of Integer, Condition)

        Default Public ReadOnly Property Item(ByVal prop As Integer) As Condition
            Get
                If Not m_conditions.ContainsKey(prop) Then m_conditions(prop) = New Condition
                Return m_conditions(prop)
            End Get
        End Property

        Public Function field(ByVal prop As Integer) As Condition
            Return Item(prop)
        End Function

        Friend Function Holds(ByVal obj As [Object]) As Boolean
            For Each pair In m_conditions
                If Not pair.Value.Holds(obj(pair.Key)) Then Return False
            Next
            Return True
        End Function
    End Class

    Public Class CndFilterClass
        Inherits CndFilter
    End Class

    <Runtime.InteropServices.ProgId("tGNMDB.GetFilter")> Public Class GetFilter
        Friend Class JoinSpec
            Friend TargetProp, LinkProp, JoinedType, JoinedKeyProp As Integer
            Friend JoinedCnd As CndFilter
        End Class

        Public Property ObjectType As Integer
        Friend MaxNumberOfObjects As Integer = 0
        Friend SortList As New List(Of KeyValuePair(Of Integer, Integer))
        Friend Joins As New List(Of JoinSpec)

        Public Sub [set](ByVal name As String, ByVal value As Object)
            Select Case name.ToLowerInvariant()
                Case "objecttype"
                    ObjectType = CInt(value)
                Case "maxnumberofobjects"
                    MaxNumberOfObjects = CInt(value)
                Case Else
                    Throw New ArgumentException("Unknown GetFilter setting: " & name)
            End Select
        End Sub

        ''' <summary>order is a SORT code: ASC or DESC.</summary>
        Public Sub add_to_sortlist(ByVal prop As Integer, ByVal order As Integer)
            SortList.Add(New KeyValuePair(Of Integer, Integer)(prop, order))
        End Sub

        ''' <summary>
        ''' Each result row gets, under targetProp, a Vector of the joinedType objects whose
        ''' joinedKeyProp equals the row's linkProp and that meet joinedCnd; rows stay when nothing joins.
        ''' </summary>
        Public Sub join(ByVal targetProp As Integer, ByVal linkProp As Integer, ByVal joinedType As Integer, ByVal joinedKeyProp As Integer, ByVal joinedCnd As CndFilter, ByVal flag As Integer)
            Joins.Add(New JoinSpec With {.TargetProp = targetProp, .LinkProp = linkProp, .JoinedType = joinedType, .JoinedKeyProp = joinedKeyProp, .JoinedCnd = joinedCnd})
        End Sub
    End Class

    Public Class GetFilterClass
        Inherits GetFilter
    End Class

    Public Class Vector
        Implements IEnumerable

        Friend m_items As New List(Of [Object])

        Public ReadOnly Property size() As Integer
            Get
                Return m_items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As [Object]
            Get
                Return m_items(index)
            End Get
        End Property

        ''' <summary>Holds obj itself, as a collection does: a later change to obj shows in the vector.</summary>
        Public Sub push_back(ByVal obj As [Object])
            m_items.Add(obj)
        End Sub

        Public Sub sort_objects(ByVal prop As Integer, ByVal descending As Boolean)
            Dim sorted = m_items.OrderBy(Function(o) o(prop), Comparer(Of Object).Create(AddressOf Condition.Compare)).ToList()
            If descending Then sorted.Reverse()
            m_items = sorted
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_items.GetEnumerator()
        End Function
    End Class

    ''' <summary>The database server: all objects of the process, by object type.</summary>
    Public Class Server
        Private ReadOnly m_objects As New List(Of [Object])
        Private ReadOnly m_lastIds As New Dictionary(Of Integer, Integer)

        ''' <summary>Returns copies: changing a row stores nothing until set or create.</summary>
        Public Function [get](ByVal filter As GetFilter, ByVal cnd As CndFilter) As Vector
            SyncLock m_objects
                Dim rows = m_objects.Where(Function(o) o.ObjectType = filter.ObjectType AndAlso cnd.Holds(o)).Select(Function(o) o.Clone())
                Dim sorted As IEnumerable(Of [Object]) = rows.ToList()
                For Each sortBy In Enumerable.Reverse(filter.SortList)
                    Dim prop As Integer = sortBy.Key
                    Dim order = Comparer(Of Object).Create(AddressOf Condition.Compare)
                    If sortBy.Value = SORT.DESC Then
                        sorted = sorted.OrderByDescending(Function(o) o(prop), order).ToList()
                    Else
                        sorted = sorted.OrderBy(Function(o) o(prop), order).ToList()
                    End If
                Next
                If filter.MaxNumberOfObjects > 0 Then sorted = sorted.Take(filter.MaxNumberOfObjects)
                Dim result As New Vector
                result.m_items.AddRange(sorted)
                For Each spec In filter.Joins
                    For Each row In result.m_items
                        Dim joined As New Vector
                        Dim link As Object = row(spec.LinkProp)
                        joined.m_items.AddRange(m_objects.Where(Function(o) o.ObjectType = spec.JoinedType AndAlso Not IsDBNull(link) AndAlso Condition.Compare(o(spec.JoinedKeyProp), link) = 0 AndAlso spec.JoinedCnd.Holds(o)).Select(Function(o) o.Clone()))
                        row(spec.TargetProp) = joined
                    Next
                Next
                Return result
            End SyncLock
        End Function

        ''' <summary>Stores a copy under a new id, counting up per object type, and writes the id into obj.</summary>
        Public Sub create(ByVal obj As [Object])
            SyncLock m_objects
                Dim id As Integer = 0
                m_lastIds.TryGetValue(obj.ObjectType, id)
                id += 1
                m_lastIds(obj.ObjectType) = id
                obj(1) = id
                m_objects.Add(obj.Clone())
            End SyncLock
        End Sub

        Public Sub create(ByVal objects As Vector)
            For Each obj As [Object] In objects
                create(obj)
            Next
        End Sub

        ''' <summary>Writes obj's properties onto every matching object, or, without cnd, onto the one whose id is obj's property 1.</summary>
        Public Sub [set](ByVal obj As [Object], Optional ByVal cnd As CndFilter = Nothing)
            If cnd Is Nothing Then
                cnd = New CndFilter
                cnd(1).eq(obj(1))
            End If
            SyncLock m_objects
                For Each target In m_objects.Where(Function(o) o.ObjectType = obj.ObjectType AndAlso cnd.Holds(o))
                    For Each pair In obj.m_props
                        If pair.Key <> 1 Then target(pair.Key) = pair.Value
                    Next
                Next
            End SyncLock
        End Sub

        Public Sub del(ByVal objecttype As Integer, ByVal cnd As CndFilter)
            SyncLock m_objects
                m_objects.RemoveAll(Function(o) o.ObjectType = objecttype AndAlso cnd.Holds(o))
            End SyncLock
        End Sub
    End Class

End Namespace
