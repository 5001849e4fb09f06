' Looks up translations, definitions and remarks for schema groups and fields in a per-language
' XML dictionary loaded once in the constructor. Entries are Word elements under a Translate root,
' with Group, Element, Translation, Definition and Remarks children. The group-scoped lookups
' select Words by Group through XPath, walk them in document order and return the first whose
' Element text equals the field name. The single-argument forms pass an empty field name, so they
' match a Word whose Element is empty.
Imports System.Xml

Public Class cDictionary
    Private m_path As String
    Private m_document As XmlDocument
    Public Sub New(ByVal pPath As String)
        m_path = pPath
        m_document = New XmlDocument
        Try
            ' pPath names the dictionary variant, so "es" loads files/Dictionary.es.xml under the
            ' user application-data folder; any load or parse failure is rethrown as a new
            ' Exception carrying only the original message.
            m_document.Load(Application.UserAppDataPath & "/files/Dictionary." & pPath & ".xml")
        Catch ex As Exception
            Throw New Exception("Error al cargar el fichero de traducción: " & ex.Message)
        End Try
    End Sub
    Public Function getDictionaryEntry(ByVal pGroupName As String)
        Return getDictionaryEntry(pGroupName, "")
    End Function
    ''' <summary>
    ''' Matches Element across every group and returns the first Word's Translation. It falls back
    ''' to the field name itself, so an unknown "Weight" comes back as "Weight" rather than an empty
    ''' string.
    ''' </summary>
    Public Function getDictionaryEntry(ByVal force As Boolean, ByVal pFieldName As String)
        Dim rootElm As XmlElement = m_document.DocumentElement
        Dim words As XmlNodeList = rootElm.SelectNodes("/Translate/Word[Element='" & pFieldName & "']")
        If words.Count > 0 Then
            Dim word As XmlNode = words.Item(0)
            Dim translated As XmlNode = word.SelectSingleNode("Translation")
            Return translated.InnerText
        Else
            Return pFieldName
        End If
    End Function

    Public Function getDictionaryEntry(ByVal pGroupName As String, ByVal pFieldName As String) As String
        Dim rootElm As XmlElement = m_document.DocumentElement
        Dim words As XmlNodeList = rootElm.SelectNodes("/Translate/Word[Group='" & pGroupName & "']")
        Dim word As XmlNode
        For Each word In words
            Dim groupnode As XmlNode = word.SelectSingleNode("Element")
            ' CompareTo is a case-sensitive, culture-aware comparison; 0 means the strings are
            ' equal.
            If groupnode.InnerText.CompareTo(pFieldName) = 0 Then
                Dim translated As XmlNode = word.SelectSingleNode("Translation")
                Return translated.InnerText
            End If
        Next
        ' An empty string means no Word had this group and element.
        Return ""
    End Function
    Public Function getDefinitionEntry(ByVal pGroupName As String)
        Return getDefinitionEntry(pGroupName, "")
    End Function
    Public Function getDefinitionEntry(ByVal pGroupName As String, ByVal pFieldName As String) As String
        Dim rootElm As XmlElement = m_document.DocumentElement
        Dim words As XmlNodeList = rootElm.SelectNodes("/Translate/Word[Group='" & pGroupName & "']")
        Dim word As XmlNode
        For Each word In words
            Dim groupnode As XmlNode = word.SelectSingleNode("Element")
            If groupnode.InnerText.CompareTo(pFieldName) = 0 Then
                Dim translated As XmlNode = word.SelectSingleNode("Definition")
                Return translated.InnerText
            End If
        Next
        Return ""
    End Function
    Public Function getRemarksEntry(ByVal pGroupName As String)
        Return getRemarksEntry(pGroupName, "")
    End Function

    Public Function getRemarksEntry(ByVal pGroupName As String, ByVal pFieldName As String) As String
        Dim rootElm As XmlElement = m_document.DocumentElement
        Dim words As XmlNodeList = rootElm.SelectNodes("/Translate/Word[Group='" & pGroupName & "']")
        Dim word As XmlNode
        For Each word In words
            Dim groupnode As XmlNode = word.SelectSingleNode("Element")
            If groupnode.InnerText.CompareTo(pFieldName) = 0 Then
                Dim translated As XmlNode = word.SelectSingleNode("Remarks")
                Return translated.InnerText
            End If
        Next
        Return ""
    End Function

End Class
