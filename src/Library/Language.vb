Imports System.Xml

Namespace pRoMiSeLanguage

    Public Class Language_Data
        Public Lang As String = ""
    End Class

    Public Class pRoMiSeLanguage
        ''' <summary>The texts of one form and type in one language, in item order; itemID -1 takes every item.</summary>
        Public Shared Function ListLangInfo(ByVal formID As Integer, ByVal typeID As Integer, ByVal itemID As Integer, ByVal langID As Integer, ByVal xmlPath As String) As List(Of Language_Data)
            ' Loads the whole file on every call and keeps the matching Text elements directly
            ' under the root, in document order. When itemID is not -1, each element needs a
            ' numeric ItemID attribute, since CInt of a missing attribute's empty text throws.
            Dim doc As New XmlDocument()
            doc.Load(xmlPath)
            Dim result As New List(Of Language_Data)
            For Each node As XmlElement In doc.DocumentElement.SelectNodes("Text[@FormID='" & formID & "' and @TypeID='" & typeID & "' and @LangID='" & langID & "']")
                If itemID = -1 OrElse CInt(node.GetAttribute("ItemID")) = itemID Then
                    result.Add(New Language_Data With {.Lang = node.InnerText})
                End If
            Next
            Return result
        End Function
    End Class

End Namespace
