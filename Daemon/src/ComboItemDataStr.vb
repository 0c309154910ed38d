''' <summary>
''' Pairs a display name with a string value so a list control can show the text while code reads
''' the key back through ItemData. ToString returns the name, which a combo box displays. The
''' parameterless constructor starts with empty strings for both.
''' </summary>
Public Class ComboItemDataStr

    Private sName As String
    Private sID As String

    Public Sub New()
        sName = ""
        sID = ""
    End Sub

    Public Sub New(ByVal Name As String, ByVal ID As String)

        sName = Name
        sID = ID

    End Sub
    Public Property Name() As String
        Get
            Return sName
        End Get
        Set(ByVal value As String)
            sName = value
        End Set
    End Property

    Public Property ItemData() As String
        Get
            Return sID
        End Get
        Set(ByVal value As String)
            sID = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return sName
    End Function

End Class
