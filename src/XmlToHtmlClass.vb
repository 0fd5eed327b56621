' Turns an XML file into a nested HTML table. The constructor reads and converts the file at once,
' GetHtml returns the stored markup, and SaveHtml writes it next to the source with an .html
' extension. ConvertXmlToHtml makes one row for each direct child of the root and recurses into
' children that have elements of their own, so each nesting level becomes an inner table.
Imports System.Xml.Linq
Imports System.IO
Imports System.Text

Namespace Torlafen.Net

Friend Class XmlToHtmlClass
    Private _XmlFile As String
    Private _HtmlFile As String

    ' Konstruktor
    Public Sub New(ByVal XmlFile As String)
        ' Conversion happens here, so later changes to the file are not seen; read errors
        ' propagate to the caller.
        Dim xmlContent As String = File.ReadAllText(XmlFile)
        _HtmlFile = ConvertXmlToHtml(xmlContent)
        _XmlFile = XmlFile
    End Sub

    Public ReadOnly Property GetHtml() As String
        Get
            Return _HtmlFile
        End Get
    End Property

    ' Přeuložení XML do HTML
    Public Sub SaveHtml()
        ' (PATH + NAME + EXT) of file
        Dim FDir As String = System.IO.Path.GetDirectoryName(_XmlFile)
        Dim FName As String = System.IO.Path.GetFileNameWithoutExtension(_XmlFile)
        Dim FExtn As String = System.IO.Path.GetFileNameWithoutExtension(_XmlFile)
        ' For example, data/report.xml is written as data/report.html, replacing any existing
        ' file.
        Dim TmpName As String = System.IO.Path.Combine(FDir, FName) & ".html"
        Call System.IO.File.WriteAllText(TmpName, _HtmlFile)
    End Sub

    ''   ''   ''   ''   ''   ''
    ''   Handy Functions  ''
    ''   ''   ''   ''   ''   ''
    ' Metoda na převedení XML na HTML podobu
    Protected Function ConvertXmlToHtml(ByVal xml As String) As String
        ' Each call, recursive ones included, opens its own html, body and table wrapper, so inner
        ' cells hold complete HTML documents.
        Dim htmlBuilder As New StringBuilder("<html><body><table align='center' border='1' class='xmlTable'>" & vbCrLf)
        Try
            Dim xmlDoc As XDocument = XDocument.Parse(xml) ' Parsování XML
            Dim rootElement As XElement = xmlDoc.Root  ' Kořenový element
            Dim rootAttrib = rootElement.Elements.Attributes ' (key namespace=xmlns<attrname>="xmlns:xsi=http://www.w3.org...)


            ' Obsah prvku (další vnitřní prvky budou jako samostatná tabulka)
            For Each element In rootElement.Elements
                ' A leaf element gets its name and attributes in the first cell and its text in
                ' the second.
                If element.HasElements = False Then
                    Dim ElementDesc As String = ""
                    htmlBuilder.Append("<tr>")

                    ' Název prvku
                    ElementDesc = element.Name.ToString()

                    ' Atributy prvku
                    If element.HasAttributes Then
                        Dim elementAttribs = element.Attributes
                        For Each Attrib In elementAttribs
                            ' Attributes are appended as name=value lines; HtmlEncode then keeps
                            ' names, values and text from being read as markup.
                            ElementDesc = ElementDesc & Environment.NewLine & _
                                Attrib.Name.ToString & "=" & Attrib.Value.ToString
                        Next
                    End If
                    htmlBuilder.Append("<td>" & System.Net.WebUtility.HtmlEncode(ElementDesc) & "</td>")

                    ' Obsah prvku
                    htmlBuilder.Append("<td>" & System.Net.WebUtility.HtmlEncode(element.Value) & "</td>")
                    htmlBuilder.Append("</tr>")
                Else
                    ' Rekurzivní volání pro vnořené elementy
                    Dim ElementDesc As String = ""
                    htmlBuilder.Append("<tr>")

                    ' Název prvku
                    ElementDesc = element.Name.ToString()

                    ' Atributy prvku
                    If element.HasAttributes Then
                        Dim elementAttribs = element.Attributes
                        For Each Attrib In elementAttribs
                            ElementDesc = ElementDesc & Environment.NewLine & _
                                Attrib.Name.ToString & "=" & Attrib.Value.ToString
                        Next
                    End If
                    htmlBuilder.Append("<td>" & System.Net.WebUtility.HtmlEncode(ElementDesc) & "</td>")

                    ' Vnitřní tabulka
                    htmlBuilder.Append("<td>" & ConvertXmlToHtml(element.ToString()) & "</td>")
                    htmlBuilder.Append("</tr>")
                End If
            Next
            htmlBuilder.Append("</table>")
            htmlBuilder.Append("</body></html>")

        Catch ex As Exception
            ' If parsing fails, the escaped input text is returned instead of a table.
            Return System.Net.WebUtility.HtmlEncode(xml) ' Pokud nastane chyba, vrátíme původní XML jako text
        End Try

        Return htmlBuilder.ToString()
    End Function

End Class

End Namespace
