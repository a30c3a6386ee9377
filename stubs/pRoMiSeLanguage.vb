' Stand-in for the maker's language library pRoMiSeLanguage, which is not to be had here:
' it reads a form's texts from the site's language file (Resources/Language02.xml).
Imports System.IO

Namespace pRoMiSeLanguage
    Public Class Language_Data
        Public Lang As String
    End Class

    Public Class pRoMiSeLanguage
        ' The texts of one form and group in one language, in the order of their TextID; textID -1 takes them all.
        Public Shared Function ListLangInfo(ByVal formID As Integer, ByVal groupID As Integer, ByVal textID As Integer,
                                            ByVal langID As Integer, ByVal fileName As String) As List(Of Language_Data)
            Dim doc As XDocument
            Using stream As New FileStream(fileName, FileMode.Open, FileAccess.Read)
                doc = XDocument.Load(stream)
            End Using
            Return (From text In doc.Root.Elements("Text")
                    Where CInt(text.@FormID) = formID AndAlso CInt(text.@GroupID) = groupID AndAlso CInt(text.@LangID) = langID _
                        AndAlso (textID = -1 OrElse CInt(text.@TextID) = textID)
                    Order By CInt(text.@TextID)
                    Select New Language_Data With {.Lang = text.Value}).ToList()
        End Function
    End Class
End Namespace
