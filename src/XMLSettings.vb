Imports System.IO

''' <summary>
''' Settings kept in an XML file, one element per section holding one element per key:
''' &lt;Settings&gt;&lt;Forms&gt;&lt;EvteTo_Top&gt;100&lt;/EvteTo_Top&gt;&lt;/Forms&gt;&lt;/Settings&gt;.
''' An empty or missing file gives the defaults; each SaveSetting writes the file.
''' </summary>
Public Class XMLSettings

#Region "Members"

    Private m_sFileName As String
    Private m_xmlDoc As New XmlDocument

#End Region

#Region "Settings"

    Public Sub New(ByVal sFileName As String)
        m_sFileName = sFileName
        If sFileName <> "" AndAlso File.Exists(sFileName) Then
            m_xmlDoc.Load(sFileName)
        Else
            m_xmlDoc.AppendChild(m_xmlDoc.CreateElement("Settings"))
        End If
    End Sub

    Public Function GetSetting(ByVal sSection As String, ByVal sKey As String, Optional ByVal sDefault As String = "") As String
        Dim xmlKey As XmlNode = m_xmlDoc.DocumentElement.SelectSingleNode(sSection & "/" & sKey)
        If xmlKey Is Nothing Then Return sDefault
        Return xmlKey.InnerText
    End Function

    Public Sub SaveSetting(ByVal sSection As String, ByVal sKey As String, ByVal sValue As String)
        Dim xmlSection As XmlNode = m_xmlDoc.DocumentElement.SelectSingleNode(sSection)
        If xmlSection Is Nothing Then xmlSection = m_xmlDoc.DocumentElement.AppendChild(m_xmlDoc.CreateElement(sSection))
        Dim xmlKey As XmlNode = xmlSection.SelectSingleNode(sKey)
        If xmlKey Is Nothing Then xmlKey = xmlSection.AppendChild(m_xmlDoc.CreateElement(sKey))
        xmlKey.InnerText = sValue
        m_xmlDoc.Save(m_sFileName)
    End Sub

#End Region

End Class
