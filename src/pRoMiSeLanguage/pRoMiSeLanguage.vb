Namespace pRoMiSeLanguage
    ''' <summary>
    ''' Holds one text entry; Lang stays the empty string when no text exists for the requested
    ''' language.
    ''' </summary>
    Public Class Language_Data
        Public Lang As String = ""
    End Class

    Public Class pRoMiSeLanguage
        ''ข้อความของหน้าและกลุ่มในภาษานั้น เรียงตาม ItemID (itemID -1 ทั้งหมด)
        Public Shared Function ListLangInfo(ByVal pageID As Integer, ByVal groupID As Integer, ByVal itemID As Integer, ByVal langID As Integer, ByVal xmlPath As String) As List(Of Language_Data)
            Dim langList As New List(Of Language_Data)
            Dim xmlDoc As New XmlDocument
            ' The file is opened read-only and closed as soon as it is loaded, before any node is
            ' queried.
            Using stream As New IO.FileStream(xmlPath, IO.FileMode.Open, IO.FileAccess.Read)
                xmlDoc.Load(stream)
            End Using
            ' The integer IDs are concatenated into the XPath. An itemID of -1 keeps every item of
            ' the page and group, and the items are sorted numerically by their ID attribute. CInt
            ' throws if an ID attribute is missing or not numeric.
            Dim items = From node As XmlElement In xmlDoc.SelectNodes("/Languages/Page[@ID='" & pageID & "']/Group[@ID='" & groupID & "']/Item")
                        Where itemID = -1 OrElse CInt(node.GetAttribute("ID")) = itemID
                        Order By CInt(node.GetAttribute("ID"))
            For Each node As XmlElement In items
                Dim lang As XmlNode = node.SelectSingleNode("Lang[@ID='" & langID & "']")
                Dim langData As New Language_Data
                ' An item with no Lang child for langID still adds an entry with an empty Lang, so
                ' the list has one entry per matched item.
                If Not lang Is Nothing Then
                    langData.Lang = lang.InnerText
                End If
                langList.Add(langData)
            Next
            Return langList
        End Function
    End Class
End Namespace
