''' <summary>
''' Loads RelatedFields.xml once and, for an element name, lists the values of every child of each
''' Group that contains that element.
''' </summary>
Public Class cRelatedFiles
    Private m_xmlrel As Xml.XmlDocument
    Private m_root As Xml.XmlElement
    Public Sub New()
        ' Any load failure is swallowed and leaves m_root as Nothing, which makes getRelated
        ' return Nothing.
        Try
            m_xmlrel = New Xml.XmlDocument()
            m_xmlrel.Load(Application.UserAppDataPath & "/files/RelatedFields.xml")
            m_root = m_xmlrel.DocumentElement
        Catch ex As Exception

        End Try
    End Sub
    Public Function getRelated(ByVal nodename As String) As ArrayList
        If Not (Me.m_root Is Nothing) Then
            Dim arr As ArrayList
            arr = New ArrayList()
            Dim groups As Xml.XmlNodeList
            groups = m_root.SelectNodes("Group[Elem='" & nodename & "']")
            If (groups.Count > 0) Then

                Dim group As Xml.XmlNode
                For Each group In groups
                    Dim conditional As Xml.XmlNode
                    For Each conditional In group.ChildNodes
                        ' The matching Elem child is itself included, so asking for "A" returns
                        ' "A" alongside its related names.
                        arr.Add(conditional.FirstChild.Value)
                    Next
                Next
                Return arr

            End If
        End If
        ' Nothing, not an empty list, means no matches.
        Return Nothing
    End Function

End Class
