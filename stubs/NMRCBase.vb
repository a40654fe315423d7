' Stand-in for NMRCBase, the system's base library, which can't be had here: only the members
' NMRCReport calls. Records go to the tgnmdblib stand-in; the registry is read from the environment.
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace NMRCBase

    ''' <summary>Hands out the database server. There is one database per process, whatever the name.</summary>
    Public Class NMDBSrv
        Private Shared ReadOnly s_srv As New tgnmdblib.Server

        Public Sub New(Optional ByVal nmdbsrvname As String = "")
        End Sub

        Public ReadOnly Property srv() As tgnmdblib.Server
            Get
                Return s_srv
            End Get
        End Property
    End Class

    ''' <summary>Settings, kept as O_ERMUSERPAR objects of the database.</summary>
    Public Class Setting
        Private Const O_ERMUSERPAR As Integer = 9605
        Private Const ERM_P_USERREF As Integer = 9484
        Private Const ERM_P_PARNAME As Integer = 9574
        Private Const ERM_P_PARVALUE As Integer = 9575

        Private Shared Function Condition(ByVal name As String, ByVal userref As Long) As tgnmdblib.CndFilter
            Dim cnd As New tgnmdblib.CndFilter
            cnd(ERM_P_PARNAME).eq(name)
            cnd(ERM_P_USERREF).eq(userref)
            Return cnd
        End Function

        ''' <summary>Returns "" when the setting is unset.</summary>
        Public Shared Function load(ByVal name As String, Optional ByVal userref As Long = 0, Optional ByVal nmdbsrvname As String = "") As String
            Dim filter As New tgnmdblib.GetFilter With {.ObjectType = O_ERMUSERPAR}
            Dim found = New NMDBSrv(nmdbsrvname).srv.get(filter, Condition(name, userref))
            If found.size = 0 OrElse IsDBNull(found(0)(ERM_P_PARVALUE)) Then Return ""
            Return CStr(found(0)(ERM_P_PARVALUE))
        End Function

        Public Shared Sub Save(ByVal name As String, ByVal value As String, Optional ByVal userref As Long = 0, Optional ByVal nmdbsrvname As String = "")
            Dim srv = New NMDBSrv(nmdbsrvname).srv
            Dim obj As New tgnmdblib.Object With {.ObjectType = O_ERMUSERPAR}
            obj(ERM_P_PARNAME) = name
            obj(ERM_P_PARVALUE) = value
            obj(ERM_P_USERREF) = CInt(userref)
            If srv.get(New tgnmdblib.GetFilter With {.ObjectType = O_ERMUSERPAR}, Condition(name, userref)).size > 0 Then
                srv.set(obj, Condition(name, userref))
            Else
                srv.create(obj)
            End If
        End Sub
    End Class

    ''' <summary>The machine has no Windows registry: a value is the environment variable of its name.</summary>
    Public Class Registry
        Public Const PATH_TGRC As String = "SOFTWARE\NMRC"

        Public Shared Function read(ByVal name As String, Optional ByVal [default] As String = "", Optional ByVal path As String = PATH_TGRC) As String
            Dim value As String = Environment.GetEnvironmentVariable(name)
            If String.IsNullOrEmpty(value) Then Return [default]
            Return value
        End Function
    End Class

    ''' <summary>Appends one line a call to the file that the LogFile value names, by default NMRCReport.log in the temp folder.</summary>
    Public Class LogFile
        Private Shared ReadOnly s_lock As New Object

        Private Shared Sub Write(ByVal kind As String, ByVal message As String, ByVal category As String, ByVal [function] As String)
            Dim path As String = Registry.read("LogFile", IO.Path.Combine(IO.Path.GetTempPath(), "NMRCReport.log"))
            Dim line As String = String.Join(vbTab, Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture), kind, category, [function], message)
            SyncLock s_lock
                File.AppendAllText(path, line & Environment.NewLine)
            End SyncLock
        End Sub

        Public Sub debugLog(ByVal message As String, Optional ByVal level As Integer = 0, Optional ByVal category As String = "", Optional ByVal [function] As String = "", Optional ByVal userref As Long = 0)
            Write("DEBUG", message, category, [function])
        End Sub

        Public Sub infoLog(ByVal message As String, Optional ByVal category As String = "", Optional ByVal [function] As String = "", Optional ByVal userref As Long = 0)
            Write("INFO", message, category, [function])
        End Sub

        Public Sub errorLog(ByVal message As String, Optional ByVal category As String = "", Optional ByVal [function] As String = "", Optional ByVal userref As Long = 0)
            Write("ERROR", message, category, [function])
        End Sub
    End Class

    ''' <summary>Stored passwords are the stand-in's own plain encoding: Base64 of the UTF-8 text.</summary>
    Public Class Encryption
        Public Shared Function decipher(ByVal text As String) As String
            If String.IsNullOrEmpty(text) Then Return ""
            Return Encoding.UTF8.GetString(Convert.FromBase64String(text))
        End Function
    End Class

    ''' <summary>Date texts in the invariant culture, so that CDate reads them back.</summary>
    Public Module DateAndTime
        Public Function toMidnight(ByVal d As Date) As Date
            Return d.Date
        End Function

        Public Function DBFormat(ByVal d As Date) As String
            Return d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Function

        Public Function NMreportDate(ByVal d As Date) As String
            Return d.ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>No fraction and no offset.</summary>
        Public Function XMLFormat(ByVal d As Date) As String
            Return d.ToString("yyyy-MM-dd'T'HH:mm:ss", CultureInfo.InvariantCulture)
        End Function

        Public Function utc(ByVal d As Date) As String
            Return d.ToUniversalTime().ToString("yyyy-MM-dd'T'HH:mm:ss'Z'", CultureInfo.InvariantCulture)
        End Function
    End Module

    Public Class UUID
        ''' <summary>True when both name the same uuid, as a Guid or as text in any case, with or without braces.</summary>
        Public Shared Function equal(ByVal a As Object, ByVal b As Object) As Boolean
            Return String.Equals(a.ToString().Trim("{"c, "}"c), b.ToString().Trim("{"c, "}"c), StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    Public Class Utilities
        ''' <summary>The number of parts of text, 0 for "".</summary>
        Public Shared Function splitCount(ByVal text As String, ByVal separator As String) As Integer
            If String.IsNullOrEmpty(text) Then Return 0
            Return Split(text, separator).Length
        End Function
    End Class

End Namespace
