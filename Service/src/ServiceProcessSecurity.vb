Imports System.Security.AccessControl

''' <summary>
''' The security descriptor of an installed Windows service, read from and saved back to the
''' service control manager (modGlobal.SetServiceSecurity, at /install).
''' </summary>
Public Class ServiceProcessSecurity
    Inherits ObjectSecurity(Of Integer)

    Private ReadOnly m_name As String

    Public Sub New(ByVal isContainer As Boolean, ByVal resourceType As ResourceType, ByVal name As String, ByVal includeSections As AccessControlSections)
        MyBase.New(isContainer, resourceType, name, includeSections)
        m_name = name
    End Sub

    Public Sub save()
        Persist(m_name)
    End Sub

End Class
