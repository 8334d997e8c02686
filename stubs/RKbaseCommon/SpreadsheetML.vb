' Stand-in for the ERP's spreadsheet export (RKbaseCommon.SpreadsheetML): writes a table as an Excel
' SpreadsheetML (XML 2003) workbook. The ERP then opens it in Excel, which is not to be had here.
Imports System.Xml

Namespace RKbaseCommon

    Public Class SpreadsheetML

        Public Enum OrientationEnum
            Portrait
            Landscape
        End Enum

        ''' <summary>One sheet with the columns as the header row; title, header and footer go into the page set-up.</summary>
        Public Shared Sub ShowInExcel(ByVal dt As DataTable, ByVal fileName As String, ByVal title As String, ByVal header As String, ByVal footer As String,
                                      ByVal orientation As OrientationEnum)
            Const ss = "urn:schemas-microsoft-com:office:spreadsheet"
            Const x = "urn:schemas-microsoft-com:office:excel"
            Using w = XmlWriter.Create(fileName, New XmlWriterSettings With {.Indent = True})
                w.WriteProcessingInstruction("mso-application", "progid=""Excel.Sheet""")
                w.WriteStartElement("Workbook", ss)
                w.WriteAttributeString("xmlns", "ss", Nothing, ss)
                w.WriteStartElement("Worksheet", ss)
                w.WriteAttributeString("Name", ss, If(String.IsNullOrEmpty(title), "Sheet1", title))
                w.WriteStartElement("Table", ss)
                WriteRow(w, ss, dt.Columns.Cast(Of DataColumn).Select(Function(c) CObj(c.ColumnName)))
                For Each r As DataRow In dt.Rows
                    WriteRow(w, ss, r.ItemArray)
                Next
                w.WriteEndElement()
                w.WriteStartElement("WorksheetOptions", x)
                w.WriteStartElement("PageSetup", x)
                w.WriteStartElement("Layout", x)
                w.WriteAttributeString("Orientation", x, orientation.ToString())
                w.WriteEndElement()
                w.WriteStartElement("Header", x)
                w.WriteAttributeString("Data", x, header)
                w.WriteEndElement()
                w.WriteStartElement("Footer", x)
                w.WriteAttributeString("Data", x, footer)
                w.WriteEndElement()
                w.WriteEndElement()
                w.WriteEndElement()
                w.WriteEndElement()
                w.WriteEndElement()
            End Using
        End Sub

        Private Shared Sub WriteRow(ByVal w As XmlWriter, ByVal ss As String, ByVal values As IEnumerable(Of Object))
            w.WriteStartElement("Row", ss)
            For Each v In values
                w.WriteStartElement("Cell", ss)
                w.WriteStartElement("Data", ss)
                Dim isNumber = TypeOf v Is Double OrElse TypeOf v Is Decimal OrElse TypeOf v Is Integer OrElse TypeOf v Is Long OrElse TypeOf v Is Single OrElse TypeOf v Is Short
                w.WriteAttributeString("Type", ss, If(isNumber, "Number", If(TypeOf v Is Date, "DateTime", "String")))
                w.WriteString(If(TypeOf v Is Date, CDate(v).ToString("s"), Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)))
                w.WriteEndElement()
                w.WriteEndElement()
            Next
            w.WriteEndElement()
        End Sub

    End Class

End Namespace
