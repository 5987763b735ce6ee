' Builds HTML fragments that show one grid row as a table. DumpGridViewRowToHTML opens the table
' with AppendTableHeader and adds one AppendPreviewRow per grid column. Each of those rows holds a
' bold caption line above a value line. It then closes the table itself. Values that parse as XML
' or JSON are pretty-printed and shown as plain text. Other values that pass the path or URL
' checks become links.
Imports System.Runtime.CompilerServices
Imports AlreLor.Utilities
Imports AlreLor.Utilities.StringHelpers
Imports AlreLor.TextUtils

Public Class PreviewWindowHelpers
    ''' <summary>
    ''' The private constructor stops instances from being created; only the shared members are
    ''' used.
    ''' </summary>
    Private Sub New()
    End Sub
    ''' <summary>
    ''' generates a html table header
    ''' </summary>
    ''' <param name="sb"></param>
    Public Shared Sub AppendTableHeader(sb As Text.StringBuilder)
        ' Only opens the table, so the caller must append the closing tag, as
        ' DumpGridViewRowToHTML does.
        sb.AppendLine("<table style='width=100%; border-bottom: solid 1px gray;border-left: dashed 1px gray;'>")
    End Sub

    ''' <summary>
    ''' Generates a simple html table row with columns: FieldName, FieldValue
    ''' </summary>
    ''' <param name="sb"></param>
    ''' <param name="fieldName">Text to be displayed in the first column</param>
    ''' <param name="fieldValue">Text to be displayed in the second column</param>
    Public Shared Sub AppendPreviewRow(sb As Text.StringBuilder, fieldName As String, fieldValue As String)

        sb.Append("<tr><td>")

        sb.Append("<div><b>")
        sb.Append(StringToHtml(fieldName))
        sb.Append(":</b></div>")
        Dim fieldValueEncoded As String = Nothing

        Dim allowHyperlinkHandling As Boolean = True

        ' XML is tried first, then JSON. The first formatter that doesn't throw replaces the value
        ' and turns off link handling. If both throw, the value stays as it was.
        Try
            fieldValue = XmlHelpers.PrettyPrintXML(fieldValue)
            allowHyperlinkHandling = False
        Catch
            Try
                fieldValue = JsonHelpers.PrettyPrintJSON(fieldValue)
                allowHyperlinkHandling = False
            Catch
                'Do nothing
            End Try
        End Try
        ' Encoding happens after formatting, so the markup of pretty-printed XML appears as text.
        fieldValueEncoded = StringToHtml(fieldValue)

        Dim fontColor = SkinHelpers.Instance.WindowTextColor

        sb.Append("<div>")

        ' The path check runs before the URL check, so a value that passes both becomes a
        ' pathmenu: link.
        If allowHyperlinkHandling AndAlso StringValidators.IsValidPath(fieldValue, True) Then
            sb.Append($"<a href='pathmenu:{ System.Net.WebUtility.HtmlEncode(fieldValue) }' title='Click to open Windows Explorer context menu for more commands on the file'>{fieldValueEncoded}</a>")
        ElseIf allowHyperlinkHandling AndAlso StringValidators.IsValidUrl(fieldValue) Then
            sb.Append($"<a href='{System.Net.WebUtility.HtmlEncode(fieldValue)}' title='Click to open in the default browser'>{fieldValueEncoded}</a>")
        Else
            sb.Append(fieldValueEncoded)
        End If

        sb.Append("</div></td></tr>")

    End Sub

    ''' <summary>
    ''' Generates html content for the specified GridView row
    ''' </summary>
    ''' <param name="gridview"></param>
    ''' <param name="rowHandle"></param>
    ''' <returns>HTML content</returns>
    Public Shared Function DumpGridViewRowToHTML(gridview As DevExpress.XtraGrid.Views.Grid.GridView, rowHandle As Integer) As String


        Dim reportBuilder = New Text.StringBuilder()

        AppendTableHeader(reportBuilder)

        For Each column As DevExpress.XtraGrid.Columns.GridColumn In gridview.Columns

            ' Uses the caption unless it is null or blank, then the field name. The value is the
            ' grid's display text, formatted as the grid shows it.
            AppendPreviewRow(reportBuilder,
                             If(Not String.IsNullOrWhiteSpace(column.Caption),
                                column.Caption,
                                column.FieldName),
                             gridview.GetRowCellDisplayText(rowHandle, column))
        Next


        ' The line break separates consecutive row tables when several rows are appended to one
        ' preview.
        reportBuilder.Append("</table><br />")
        Return reportBuilder.ToString()
    End Function

End Class
