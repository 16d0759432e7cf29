Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.ServiceModel
Imports System.Xml
Imports Galtarix.SharePoint.ConnectorInterface
Imports Microsoft.SharePoint.Client

''' <summary>
''' Helpers of the connector on XML, URLs, service faults and field values.
''' </summary>
Public Module ExtensionMethods

    ''' <summary>SharePoint's fault code of a list that does not exist.</summary>
    Private Const ListNotFoundCode As String = "0x82000006"

    ''' <summary>SharePoint's server error code of an item that already exists.</summary>
    Private Const AlreadyExistsCode As Integer = &H8107090D

    <Extension()>
    Public Function ToXmlElement(ByVal element As XElement) As XmlElement
        If element Is Nothing Then Return Nothing
        Dim doc As New XmlDocument()
        Using reader As XmlReader = element.CreateReader()
            doc.Load(reader)
        End Using
        Return doc.DocumentElement
    End Function

    ''' <summary>The URL one segment up, without a trailing slash.</summary>
    <Extension()>
    Public Function Parent(ByVal url As Uri) As Uri
        Dim text As String = url.AbsoluteUri.TrimEnd("/"c)
        Return New Uri(text.Substring(0, text.LastIndexOf("/"c)))
    End Function

    ''' <summary>The last segment of the URL, unescaped.</summary>
    <Extension()>
    Public Function LastSegment(ByVal url As Uri) As String
        Dim text As String = url.AbsoluteUri.TrimEnd("/"c)
        Return Uri.UnescapeDataString(text.Substring(text.LastIndexOf("/"c) + 1))
    End Function

    <Extension()>
    Public Function Append(ByVal url As Uri, ByVal relative As String) As Uri
        Return New Uri(url.AbsoluteUri.TrimEnd("/"c) & "/" & relative.TrimStart("/"c))
    End Function

    ''' <summary>Appends a folder path, each of its segments escaped.</summary>
    <Extension()>
    Public Function AppendFolder(ByVal url As Uri, ByVal folder As String) As Uri
        Dim segments = folder.Split({"/"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) Uri.EscapeDataString(s))
        Return url.Append(String.Join("/", segments))
    End Function

    ''' <summary>The detail of a SOAP fault as text (error string and code), or the message when it has none.</summary>
    <Extension()>
    Public Function SoapExceptionDetail(ByVal ex As FaultException) As String
        Try
            Dim fault = ex.CreateMessageFault()
            If fault.HasDetail Then
                Dim detail As New System.Text.StringBuilder()
                Using reader As XmlReader = fault.GetReaderAtDetailContents()
                    While Not reader.EOF
                        If reader.NodeType = XmlNodeType.Element Then
                            detail.Append(XNode.ReadFrom(reader).ToString())
                        Else
                            reader.Read()
                        End If
                    End While
                End Using
                Return detail.ToString()
            End If
        Catch
        End Try
        Return ex.Message
    End Function

    <Extension()>
    Public Function ListNotFound(ByVal ex As FaultException) As Boolean
        Return ex.SoapExceptionDetail().Contains(ListNotFoundCode)
    End Function

    <Extension()>
    Public Function AlreadyExists(ByVal ex As ServerException) As Boolean
        Return ex.ServerErrorCode = AlreadyExistsCode
    End Function

    <Extension()>
    Public Function AttributeOrDefault(ByVal element As XElement, ByVal name As XName, ByVal defaultValue As String) As String
        Dim attribute As XAttribute = element.Attribute(name)
        Return If(attribute Is Nothing, defaultValue, attribute.Value)
    End Function

    ''' <summary>
    ''' Turns a user's value into the text SharePoint stores for the field type: dates in UTC ISO 8601,
    ''' yes/no as 1/0, numbers in invariant form, users and groups as "id;#login".
    ''' </summary>
    ''' <param name="dateIsUtc">False when a date value is local time and must be turned into UTC.</param>
    Public Function ToSharePointString(ByVal value As String, ByVal connector As Connector, ByVal type As IBackendField.TypeEnum, ByVal dateIsUtc As Boolean) As String
        If String.IsNullOrEmpty(value) Then Return value
        Select Case type
            Case IBackendField.TypeEnum.DateTime
                Dim d As DateTime = DateTime.Parse(value, CultureInfo.CurrentCulture)
                If Not dateIsUtc Then d = d.ToUniversalTime()
                Return d.ToString("yyyy-MM-ddTHH:mm:ssZ", CultureInfo.InvariantCulture)
            Case IBackendField.TypeEnum.Bool
                Select Case value.Trim().ToLowerInvariant()
                    Case "1", "true", "yes", "y"
                        Return "1"
                    Case "0", "false", "no", "n"
                        Return "0"
                End Select
                Throw New FormatException(value)
            Case IBackendField.TypeEnum.Number, IBackendField.TypeEnum.Currency
                Return Double.Parse(value, CultureInfo.CurrentCulture).ToString(CultureInfo.InvariantCulture)
            Case IBackendField.TypeEnum.User, IBackendField.TypeEnum.UserMulti
                Dim names = value.Split(";"c).Select(Function(n) n.Trim()).Where(Function(n) n <> String.Empty)
                Return String.Join(";#", names.Select(Function(n)
                                                          Dim info = connector.GetSPUserGroupInfo(connector.SiteURL, n)
                                                          Return info.Id & ";#" & info.LoginName
                                                      End Function))
            Case Else
                Return value
        End Select
    End Function

End Module
