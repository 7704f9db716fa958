Namespace pRoMiSeLanguage

    ''' <summary>One text of a screen.</summary>
    Public Class Language_Data
        Public Lang As String = ""
    End Class

    ''' <summary>Reads the screen texts from a language file
    ''' (&lt;Language&gt;&lt;Text PageID SectionID ItemID LangID&gt;text&lt;/Text&gt;...&lt;/Language&gt;).</summary>
    Public Class pRoMiSeLanguage

        ''' <summary>The texts of one page, section and language, ordered by ItemID; itemID -1 gives all of them.</summary>
        Public Shared Function ListLangInfo(ByVal pageID As Integer, ByVal sectionID As Integer, ByVal itemID As Integer, ByVal langID As Integer, ByVal xmlPath As String) As List(Of Language_Data)
            Dim doc As XDocument
            Using stream As FileStream = File.OpenRead(xmlPath)
                doc = XDocument.Load(stream)
            End Using
            Return (From t In doc.Root.Elements("Text")
                    Where CInt(t.@PageID) = pageID AndAlso CInt(t.@SectionID) = sectionID AndAlso CInt(t.@LangID) = langID _
                        AndAlso (itemID = -1 OrElse CInt(t.@ItemID) = itemID)
                    Order By CInt(t.@ItemID)
                    Select New Language_Data With {.Lang = t.Value}).ToList()
        End Function

        ''' <summary>The text at index in the list, or defaultText where the list has no such index.</summary>
        Public Shared Function GetLangText(ByVal list As List(Of Language_Data), ByVal index As Integer, ByVal defaultText As String) As String
            If list Is Nothing OrElse index < 0 OrElse index >= list.Count Then
                Return defaultText
            End If
            Return list(index).Lang
        End Function

    End Class

End Namespace
