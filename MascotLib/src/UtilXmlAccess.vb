Option Strict On
Option Explicit On

Imports System.Xml
Imports System.Xml.Schema.XmlSchemaObject

Public Class UtilXmlAccess
    Dim m_UtilXmlDoc As New Xml.XmlDocument
    ''' <summary>
    ''' Built from the document's own NameTable, so m_UtilXmlDoc must stay declared above this
    ''' field; initializers run in order.
    ''' </summary>
    Dim m_NsMgr As New System.Xml.XmlNamespaceManager(m_UtilXmlDoc.NameTable)

    Sub New(ByVal xml As String, ByVal xsd As String)
        Try
            m_UtilXmlDoc.Load(xml)
            m_UtilXmlDoc.Schemas.Add("http://www.quasanix.com/xmlns/schema/daemon_di_utils_1", xsd) ' namespace, schema file path
            ' ValidationEventHandler throws on the first event of any severity, so a warning fails
            ' construction just as an error does.
            m_UtilXmlDoc.Validate(AddressOf Me.ValidationEventHandler)

            ' Every XPath below uses the "ddiu" prefix, so it must map to the same namespace the
            ' schema was added under.
            m_NsMgr.AddNamespace("ddiu", "http://www.quasanix.com/xmlns/schema/daemon_di_utils_1")

        Catch ex As Exception
            ' Load, schema and validation failures all end here with one message, and the caught
            ' exception is not attached.
            Throw New ApplicationException("Failed to open daemon_di_utils.xml. Data import utilities will be unavailable.")
        End Try
    End Sub

    Public Function GetNameSpace() As System.Xml.XmlNamespaceManager
        Return m_NsMgr
    End Function

    'Get all the avaiable utility names
    Public ReadOnly Property UtilityNames() As List(Of String)
        Get
            Dim UtilNames As New List(Of String)
            Dim node As XmlNode
            Dim NodeList As XmlNodeList
            NodeList = m_UtilXmlDoc.SelectNodes("//ddiu:utility", m_NsMgr)

            For Each node In NodeList
                ' Every utility element must carry a name attribute; GetNamedItem returns Nothing
                ' otherwise and .Value would throw.
                UtilNames.Add(node.Attributes.GetNamedItem("name").Value)
            Next

            Return UtilNames
        End Get
    End Property
    'Get all the utility from the default daemon_di_utils.xml file
    Public ReadOnly Property UtilityNodeList() As XmlNodeList
        Get
            Dim TheNodeList As XmlNodeList = m_UtilXmlDoc.SelectNodes("//ddiu:utility", m_NsMgr)
            Return TheNodeList
        End Get
    End Property
    'Get a utility node by name
    Public Function GetUtilityNode(ByVal name As String) As XmlNode
        ' The name is placed inside single quotes in the XPath, so a name containing an apostrophe
        ' gives an invalid expression. No match returns Nothing, and with duplicate names the
        ' first wins.
        Dim TheNode As XmlNode = m_UtilXmlDoc.SelectSingleNode(String.Format("//ddiu:utility[@name='{0}']", name), m_NsMgr)
        Return TheNode
    End Function
    'Save a utility node
    Public Sub SetUtilityNode(ByVal name As String, ByVal NewNode As Xml.XmlNode)
        Dim OldNode As XmlNode = m_UtilXmlDoc.SelectSingleNode(String.Format("//ddiu:utility[@name='{0}']", name), m_NsMgr)
        ' NewNode must belong to m_UtilXmlDoc and the named utility must be a direct child of the
        ' root, or ReplaceChild throws.
        m_UtilXmlDoc.DocumentElement.ReplaceChild(NewNode, OldNode)

    End Sub
    'Get the outer xml of a utility node by name
    Public Function GetUtilityOuterXML(ByVal name As String) As String
        Dim TheNode As XmlNode = m_UtilXmlDoc.SelectSingleNode(String.Format("//ddiu:utility[@name='{0}']", name), m_NsMgr)
        ' The name must exist; a missing utility leaves TheNode as Nothing.
        Return TheNode.OuterXml
    End Function
    'Save a utility node from xml string
    Public Sub SetUtilityOuterXML(ByVal name As String, ByVal NewXML As String)
        Dim OldNode As XmlNode = m_UtilXmlDoc.SelectSingleNode(String.Format("//ddiu:utility[@name='{0}']", name), m_NsMgr)
        Dim TempDoc As New XmlDocument
        ' NewXML must be one well-formed element. It is not checked against the schema before it
        ' replaces the old node.
        TempDoc.LoadXml(NewXML)
        Dim TempRoot As XmlElement = TempDoc.DocumentElement
        ' Imported deep because a node owned by TempDoc cannot be inserted into m_UtilXmlDoc
        ' directly.
        Dim TempNode As XmlNode = m_UtilXmlDoc.ImportNode(TempRoot, True)
        m_UtilXmlDoc.DocumentElement.ReplaceChild(TempNode, OldNode)
    End Sub

    'Get the exe directory of the utility
    Default Public Property [default_exe_dir](ByVal name As String) As String
        Get
            Dim TheNode As XmlNode = m_UtilXmlDoc.SelectSingleNode(String.Format("//ddiu:utility[@name='{0}']/ddiu:default_exe_dir", name), m_NsMgr)
            If IsNothing(TheNode) Then
                Return ""
            Else
                Return TheNode.InnerText
            End If
        End Get
        Set(ByVal value As String)

            Dim TheNode As XmlNode = m_UtilXmlDoc.SelectSingleNode(String.Format("//ddiu:utility[@name='{0}']/ddiu:default_exe_dir", name), m_NsMgr)
            If Not IsNothing(TheNode) Then
                m_UtilXmlDoc.SelectSingleNode(String.Format("//ddiu:utility[@name='{0}']/ddiu:default_exe_dir", name), m_NsMgr).InnerText = value
            End If

        End Set
    End Property

    'Get the exe name of the utility
    Public Property [exe_name](ByVal name As String) As String
        Get
            Dim TheNode As XmlNode = m_UtilXmlDoc.SelectSingleNode(String.Format("//ddiu:utility[@name='{0}']/ddiu:exe_name", name), m_NsMgr)
            If IsNothing(TheNode) Then
                Return ""
            Else
                Return TheNode.InnerText
            End If
        End Get
        Set(ByVal value As String)
            Dim TheNode As XmlNode = m_UtilXmlDoc.SelectSingleNode(String.Format("//ddiu:utility[@name='{0}']/ddiu:exe_name", name), m_NsMgr)
            If Not IsNothing(TheNode) Then
                m_UtilXmlDoc.SelectSingleNode(String.Format("//ddiu:utility[@name='{0}']/ddiu:exe_name", name), m_NsMgr).InnerText = value
            End If
        End Set
    End Property

    'Get the description of the utility
    Public Property [description](ByVal name As String) As String
        Get
            Dim TheNode As XmlNode = m_UtilXmlDoc.SelectSingleNode(String.Format("//ddiu:utility[@name='{0}']/ddiu:description", name), m_NsMgr)
            If IsNothing(TheNode) Then
                Return ""
            Else
                Return TheNode.InnerText
            End If
        End Get
        Set(ByVal value As String)
            Dim TheNode As XmlNode = m_UtilXmlDoc.SelectSingleNode(String.Format("//ddiu:utility[@name='{0}']/ddiu:description", name), m_NsMgr)
            If Not IsNothing(TheNode) Then
                m_UtilXmlDoc.SelectSingleNode(String.Format("//ddiu:utility[@name='{0}']/ddiu:description", name), m_NsMgr).InnerText = value
            End If
        End Set
    End Property

    'Get The specified output format by definition or translation (only one output format is allowed)
    Public ReadOnly Property [GetFormat](ByVal name As String) As String
        Get
            ' Firstly, try to retrieve NAME/ddiu:output_format/ddiu:format/text()
            Dim FormatStr As XmlNode = m_UtilXmlDoc.SelectSingleNode(String.Format("//ddiu:utility[@name='{0}']/ddiu:output_format/ddiu:format", name), m_NsMgr)
            ' IsNothing(FormatStr) means that this utility doesn't have the fixed output format, then try to retrieve
            ' NAME/ddiu:output_format/ddiu:argument/text()
            If IsNothing(FormatStr) Then
                ' Get the corresponding command line argument (e.g., "-fm") of the output file format (e.g., "xml3")
                FormatStr = m_UtilXmlDoc.SelectSingleNode(String.Format("//ddiu:utility[@name='{0}']/ddiu:output_format/ddiu:argument", name), m_NsMgr)
                ' IsNothing(FormatStr) means that this utility doesn't have the arguemnt; otherwise, the corresponding value
                ' of the option should be retrieved (e.g., xml3 for -fm)
                If IsNothing(FormatStr) Then
                    ' A fixed output_format/format takes precedence over the argument lookup
                    ' below.
                    Return "" ' The utility does not specify its output format
                Else
                    ' Get the value of the command line argument set in the daemon_di_utils.xml file
                    Dim ArgValue As XmlNode = m_UtilXmlDoc.SelectSingleNode(String.Format("//ddiu:utility[@name='{0}']/ddiu:argument[@arg='{1}']/ddiu:value", name, FormatStr.InnerText), m_NsMgr)
                    ' Find the planned value of the argument: e.g., NAME/ddiu:argument[@arg="-fm"] whose value is defined by MFPA is xml3
                    If IsNothing(ArgValue) Then
                        Return ""
                    Else
                        ' Get all the possible enumeration of the planned value "xml3": e.g., mascotdatfile, xml2, xml3, xml.
                        Dim RecordFormat As XmlNode = m_UtilXmlDoc.SelectSingleNode(String.Format("//ddiu:utility[@name='{0}']/ddiu:argument[@arg='{1}']/ddiu:enum", name, FormatStr.InnerText), m_NsMgr)
                        ' Find the corresponding format of the program-generated enum "xml3", and then return the real output
                        ' file format used by MFPA.
                        For Each RecordType As XmlNode In RecordFormat
                            ' Example: argument "-fm" set to "xml3" returns the text of the enum
                            ' entry whose value attribute is "xml3". The comparison is
                            ' case-sensitive. If no entry matches, the property returns Nothing
                            ' rather than "". The enum element must exist whenever a value is set.
                            If RecordType.Attributes.GetNamedItem("value").Value = ArgValue.InnerText Then
                                Return RecordType.InnerText
                            End If
                        Next
                    End If
                End If
            Else
                Return FormatStr.InnerText
            End If

        End Get
    End Property

    'Save the updated/new utility definition to the daemon_di_utils.xml file
    Public Sub SaveToFile(ByVal daemon_di_utils As String)
        Try
            ' The file is overwritten without validating it again.
            m_UtilXmlDoc.Save(daemon_di_utils)
        Catch ex As Exception
            Throw New ApplicationException("Unable to save daemon_di_utils.xml (configuration information for data import utilities).")
        End Try
    End Sub

    'Calls when the xml data is found as "unvalided" according the daemon_di_utils.xsd file
    Private Sub ValidationEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        Throw New ApplicationException("Failed to validate daemon_di_utils.xml. Data import utilities will be unavailable.")
    End Sub


End Class
