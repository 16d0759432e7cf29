' Reads and updates configuration XML through an ACConfig object that Init creates, so Init must
' run before any other member. The reading members parse the text from Read into a DataElement and
' look up a child element by name. ACConfigAddAttribute parses the PreWrite text instead, sets one
' attribute, and passes the whole document back to Write. The RemoteSite setter goes through
' ACConfigAddAttribute and stores "1" or "0".
Option Strict Off
Option Explicit On
Imports Galtarix.RENLETEC.Xml
Imports Galtarix.RENLETEC.Configuration
Imports Galtarix.ACConfiguration


Friend Class clsACConfig


    Private Const THIS_FILE As String = "clsACConfig"
    Private Const ACCONFIG_ACISERVER As String = "ACIServer"
    Private Const ACCONFIG_CACHE As String = "Cache"
    Private Const ACCONFIG_NUMBER As String = "Number"
    Private Const ACCONFIG_PATH As String = "Path"
    Private Const ACCONFIG_REMOTESITE As String = "RemoteSite"
    Private Const ACCONFIG_BATCHSTORAGEOPTION As String = "BatchStorageOption"
    Private Const ACCONFIG_OBROVIA As String = "ObroVia"
    Private m_oACConfig As ACConfig


    Public Sub Init(Optional ByVal strACServerPath As String = "", Optional ByVal strACLocalPath As String = "")

        ' An empty argument falls back to the matching AscentInfo path.
        If Len(strACServerPath) = 0 Then strACServerPath = AscentInfo.ServerPath
        If Len(strACLocalPath) = 0 Then strACLocalPath = AscentInfo.LocalPath

        m_oACConfig = New ACConfig
        m_oACConfig.Initialize(strACServerPath, strACLocalPath)
    End Sub


    Public Function CacheFoldersExist() As Boolean
        Dim xmlDataElementACConfig As New DataElement
        Dim xmlCache As New DataElement

        xmlDataElementACConfig.SetXmlString(m_oACConfig.Read())
        xmlCache = xmlDataElementACConfig.FindSingleChildElementByName(ACCONFIG_CACHE)
        ' Only the presence of a Cache child element is tested; its contents are never read.
        If xmlCache.IsNull Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Sub ACConfigAddAttribute(ByVal strElement As String, ByVal strAttributeName As String, ByVal strAttributeValue As String)

        Dim xmlDataElementTemp As New DataElement
        Dim AttributeElement As New DataElement

        xmlDataElementTemp.SetXmlString(m_oACConfig.PreWrite())
        AttributeElement = xmlDataElementTemp.FindSingleChildElementByName(strElement)
        ' A missing element is created, so the attribute is always set and every other part of the
        ' document is written back unchanged.
        If AttributeElement.IsNull Then
            AttributeElement = xmlDataElementTemp.CreateChildElement(strElement)
        End If
        AttributeElement.SetStringAttribute(strAttributeName, strAttributeValue)
        m_oACConfig.Write(xmlDataElementTemp.GetXmlString(False))
    End Sub

    Public Property RemoteSite() As Boolean
        Get
            Dim xmlDataElementConfig As New DataElement
            Dim AttributeElement As New DataElement

            xmlDataElementConfig.SetXmlString(m_oACConfig.Read())
            AttributeElement = xmlDataElementConfig.FindSingleChildElementByName(ACCONFIG_ACISERVER)

            If Not AttributeElement.IsNull Then
                ' A missing RemoteSite attribute defaults to 0, giving False; any nonzero value,
                ' such as 2, gives True.
                Return (AttributeElement.GetLongAttribute(ACCONFIG_REMOTESITE, 0L) <> 0L)
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            Dim astrValue As String

            If Value Then
                astrValue = "1"
            Else
                astrValue = "0"
            End If

            ACConfigAddAttribute(ACCONFIG_ACISERVER, ACCONFIG_REMOTESITE, astrValue)
        End Set
    End Property

    'If it fails, then just return batch in Access
    Public Function AreBatchesInAccess() As Boolean

        Dim xmlDataElementACConfig As New DataElement
        Dim xmlBatchStorageOption As DataElement
        Dim xmlObroVia As New DataElement

        xmlBatchStorageOption = New DataElement

        'open acconfig.xml
        'look for obrovia element
        xmlDataElementACConfig.SetXmlString(m_oACConfig.Read())
        xmlObroVia = xmlDataElementACConfig.FindSingleChildElementByName(ACCONFIG_OBROVIA)
        If Not xmlObroVia.IsNull Then
            xmlBatchStorageOption = xmlObroVia.FindSingleChildElementByName(ACCONFIG_BATCHSTORAGEOPTION)
            If Not xmlBatchStorageOption.IsNull Then
                ' A storage option of 0 means batches are in Access, giving True; any other
                ' number, such as 1, gives False.
                Return (0 = CShort(xmlBatchStorageOption.ElementText))
            End If
        End If

        ' Reached when the ObroVia element or its BatchStorageOption child is absent, so Access is
        ' the default.
        Return True

    End Function

End Class
