Namespace pRoMiSeLanguage

    Public Class Language_Data
        Public Lang As String
    End Class

    Public Class pRoMiSeLanguage

        ' The file: <Languages><Page ID=".."><Section ID=".."><Item ID=".."><Lang ID="..">text</Lang></Item>...
        ' itemID -1 gives every item of the section, in item order.
        Public Shared Function ListLangInfo(ByVal pageID As Integer, ByVal sectionID As Integer, ByVal itemID As Integer, ByVal langID As Integer, ByVal fileName As String) As List(Of Language_Data)
            Dim doc As New XmlDocument
            ' The whole file is loaded again on each call.
            doc.Load(fileName)
            Dim list As New List(Of Language_Data)
            ' A page or section with no match gives an empty list.
            Dim items As XmlNodeList = doc.SelectNodes("/Languages/Page[@ID='" & pageID & "']/Section[@ID='" & sectionID & "']/Item")
            ' Items are sorted by their numeric ID attribute rather than by their order in the
            ' file.
            For Each item As XmlNode In items.Cast(Of XmlNode).OrderBy(Function(n) CInt(n.Attributes("ID").Value))
                If itemID = -1 OrElse CInt(item.Attributes("ID").Value) = itemID Then
                    Dim lang As XmlNode = item.SelectSingleNode("Lang[@ID='" & langID & "']")
                    ' An item without a Lang for this language adds nothing, so the list can be
                    ' shorter than the items and later entries shift forward.
                    If lang IsNot Nothing Then list.Add(New Language_Data With {.Lang = lang.InnerText})
                End If
            Next
            Return list
        End Function

    End Class

End Namespace
