''' <summary>
''' Pairs a display name with an integer value so a list control can show the text while code reads
''' the number back through ItemData. ToString returns the name, which a combo box displays. The
''' parameterless constructor starts with an empty name and zero.
''' </summary>
Public Class ComboItemDataInt

    Private sName As String
    Private iID As Integer

    Public Sub New()
        sName = ""
        iID = 0
    End Sub

    Public Sub New(ByVal Name As String, ByVal ID As Integer)

        sName = Name
        iID = ID

    End Sub
    Public Property Name() As String
        Get
            Return sName
        End Get
        Set(ByVal value As String)
            sName = value
        End Set
    End Property

    Public Property ItemData() As Integer
        Get
            Return iID
        End Get
        Set(ByVal value As Integer)
            iID = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return sName
    End Function

End Class
