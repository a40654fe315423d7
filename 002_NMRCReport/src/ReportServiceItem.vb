' Holds a name and path pair that is set once in the constructor and exposed only through
' read-only properties.
Imports System.Web.Services.Protocols

Public Class ReportServiceItem
  Private m_strName As String
  Private m_strPath As String

  Public Sub New(ByVal strName As String, ByVal strPath As String)
    m_strName = strName
    m_strPath = strPath
  End Sub

  Public ReadOnly Property Name() As String
    Get
      Return Me.m_strName
    End Get
  End Property

  Public ReadOnly Property Path() As String
    Get
      Return Me.m_strPath
    End Get
  End Property
End Class
