' Stand-in for the ERP's sheet import dialog (RKbaseControlLib.frmImportExcel with ColumnDefinition,
' MappingColumnType, ValidationResult). The ERP reads an Excel sheet; here the user picks the sheet saved as
' text (CSV with , or ; or tab-separated, as Excel saves it). RowOffset rows are skipped; a column with a
' ColumnIndex is read from that 0-based position, any other is found in the header row that follows the
' skipped rows (by Caption, else by Name). Each value is converted as its MappingColumnType says and checked:
' Mandatory, the named Validation (a row of the table ImportValidations: its Sql, given @PARAM0 the value and
' @PARAM1 what follows ';' in the name, returns a row when the value is valid) and CustomValidation. Result
' holds one column per definition (Name) and one row per data row; OK closes the dialog only when no value
' failed.
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.FileIO

Namespace RKbaseControlLib

    ''' <summary>How a column's text is read.</summary>
    Public Enum MappingColumnType
        ''' <summary>Text.</summary>
        [String]
        ''' <summary>Text (the same as String).</summary>
        VARCHAR
        ''' <summary>Text (the same as String).</summary>
        StringType
        ''' <summary>A number, as Double.</summary>
        Number
        ''' <summary>A number, as Double (the same as Number).</summary>
        NumberType
        ''' <summary>A numeric cell kept as written, as Decimal (the sheets map amounts this way too).</summary>
        [Integer]
    End Enum

    ''' <summary>What a check says about a value: no ErrorMessage means valid.</summary>
    Public Class ValidationResult
        Public ReadOnly Property ErrorMessage As String

        Public Sub New(ByVal errorMessage As String)
            Me.ErrorMessage = errorMessage
        End Sub

        Public ReadOnly Property IsValid As Boolean
            Get
                Return String.IsNullOrEmpty(ErrorMessage)
            End Get
        End Property
    End Class

    ''' <summary>A check of the caller's: the converted value and the column's ValidationParameter.</summary>
    Public Delegate Function CustomValidationHandler(ByVal value As Object, ByVal parameter As Object) As ValidationResult

    ''' <summary>One column the import reads.</summary>
    Public Class ColumnDefinition
        ''' <summary>The column's name in Result.</summary>
        Public Property Name As String
        Public Property ColumnType As MappingColumnType
        ''' <summary>The header the column is found by, and the name errors give.</summary>
        Public Property Caption As String
        ''' <summary>A row without a value fails.</summary>
        Public Property Mandatory As Boolean
        ''' <summary>The column's 0-based position in the sheet; -1: found by its header.</summary>
        Public Property ColumnIndex As Integer = -1
        ''' <summary>A named check: "Name" or "Name;argument" (a row of ImportValidations).</summary>
        Public Property Validation As String
        Public Property CustomValidation As CustomValidationHandler
        Public Property ValidationParameter As Object

        Public Sub New(ByVal name As String, ByVal columnType As MappingColumnType, ByVal caption As String, Optional ByVal mandatory As Boolean = False)
            Me.Name = name
            Me.ColumnType = columnType
            Me.Caption = caption
            Me.Mandatory = mandatory
        End Sub

        ''' <summary>A column read from a fixed position of the sheet.</summary>
        Public Sub New(ByVal name As String, ByVal columnType As MappingColumnType, ByVal caption As String, ByVal columnIndex As Integer)
            Me.New(name, columnType, caption, False)
            Me.ColumnIndex = columnIndex
        End Sub

        Friend ReadOnly Property DataType As Type
            Get
                Select Case ColumnType
                    Case MappingColumnType.Number, MappingColumnType.NumberType
                        Return GetType(Double)
                    Case MappingColumnType.Integer
                        Return GetType(Decimal)
                    Case Else
                        Return GetType(String)
                End Select
            End Get
        End Property

        Friend ReadOnly Property Title As String
            Get
                Return If(String.IsNullOrEmpty(Caption), Name, Caption)
            End Get
        End Property
    End Class

    Public Class frmImportExcel
        Inherits Form

        Private ReadOnly mPath As New TextBox With {.Dock = DockStyle.Fill, .ReadOnly = True}
        Private ReadOnly mGrid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False}
        Private ReadOnly mErrors As New ListBox With {.Dock = DockStyle.Bottom, .Height = 110}
        Private ReadOnly mOK As New Button With {.Text = "OK", .Enabled = False}

        Public ReadOnly Property ColumnDefinitions As New List(Of ColumnDefinition)
        ''' <summary>Rows skipped at the top of the sheet, before the header (or the data when every column has an index).</summary>
        Public Property RowOffset As Integer
        ''' <summary>The file read last.</summary>
        Public Property FileName As String
        ''' <summary>The rows read, one column per definition.</summary>
        Public Property Result As DataTable
        ''' <summary>What failed in the file read last.</summary>
        Public ReadOnly Property Errors As New List(Of String)

        Public Sub New()
            Text = "Import"
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(760, 480)
            Dim top As New TableLayoutPanel With {.Dock = DockStyle.Top, .Height = 32, .ColumnCount = 2}
            top.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
            top.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
            Dim browse As New Button With {.Text = "File..."}
            top.Controls.Add(mPath, 0, 0)
            top.Controls.Add(browse, 1, 0)
            Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
            Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
            mOK.DialogResult = DialogResult.OK
            buttons.Controls.Add(cancel)
            buttons.Controls.Add(mOK)
            Controls.Add(mGrid)
            Controls.Add(mErrors)
            Controls.Add(top)
            Controls.Add(buttons)
            CancelButton = cancel
            AddHandler browse.Click, Sub() PickFile()
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            mErrors.Items.Clear()
            For Each c In ColumnDefinitions
                mErrors.Items.Add(String.Format("{0}{1}: {2}{3}", c.Title, If(c.Mandatory, " *", ""), c.ColumnType,
                                                If(c.ColumnIndex >= 0, " (column " & (c.ColumnIndex + 1) & ")", "")))
            Next
        End Sub

        Private Sub PickFile()
            Using dlg As New OpenFileDialog With {.Filter = "Text (*.csv;*.txt;*.tsv)|*.csv;*.txt;*.tsv|All files|*.*"}
                If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
                mPath.Text = dlg.FileName
                Dim ok = ReadFile(dlg.FileName)
                mGrid.DataSource = Result
                mErrors.Items.Clear()
                For Each er In Errors
                    mErrors.Items.Add(er)
                Next
                mOK.Enabled = ok
            End Using
        End Sub

        ''' <summary>Reads and checks a sheet saved as text: True when every value passed.</summary>
        Public Function ReadFile(ByVal path As String) As Boolean
            FileName = path
            Errors.Clear()
            Dim res As New DataTable("Result")
            For Each c In ColumnDefinitions
                res.Columns.Add(c.Name, c.DataType).Caption = c.Title
            Next
            Dim lines = ReadFields(path)
            Dim n = RowOffset
            Dim positions As New Dictionary(Of ColumnDefinition, Integer)
            For Each c In ColumnDefinitions
                positions(c) = c.ColumnIndex
            Next
            If ColumnDefinitions.Any(Function(c) c.ColumnIndex < 0) Then
                Dim header = If(n < lines.Count, lines(n), New String() {})
                n += 1
                For Each c In ColumnDefinitions.Where(Function(x) x.ColumnIndex < 0)
                    Dim i = Array.FindIndex(header, Function(h) String.Equals(h.Trim(), c.Caption, StringComparison.CurrentCultureIgnoreCase))
                    If i < 0 Then i = Array.FindIndex(header, Function(h) String.Equals(h.Trim(), c.Name, StringComparison.CurrentCultureIgnoreCase))
                    positions(c) = i
                    If i < 0 AndAlso c.Mandatory Then Errors.Add(String.Format("Column '{0}' is missing.", c.Title))
                Next
            End If
            For r = n To lines.Count - 1
                Dim fields = lines(r)
                If fields.All(Function(f) String.IsNullOrWhiteSpace(f)) Then Continue For
                Dim row = res.NewRow()
                For Each c In ColumnDefinitions
                    Dim pos = positions(c)
                    Dim text = If(pos >= 0 AndAlso pos < fields.Length, fields(pos).Trim(), "")
                    Dim er = CheckValue(c, text, row)
                    If er IsNot Nothing Then Errors.Add(String.Format("Row {0}, {1}: {2}", r + 1, c.Title, er))
                Next
                res.Rows.Add(row)
            Next
            Result = res
            Return Errors.Count = 0
        End Function

        ''' <summary>Converts and checks one value into the row; the error, or Nothing.</summary>
        Private Shared Function CheckValue(ByVal c As ColumnDefinition, ByVal text As String, ByVal row As DataRow) As String
            If text = "" Then
                Return If(c.Mandatory, "a value is required.", Nothing)
            End If
            Dim value As Object = text
            If c.DataType IsNot GetType(String) Then
                Dim d As Decimal
                If Not TryParseNumber(text, d) Then Return String.Format("'{0}' is not a number.", text)
                value = If(c.DataType Is GetType(Double), CObj(CDbl(d)), d)
            End If
            row(c.Name) = value
            If Not String.IsNullOrEmpty(c.Validation) AndAlso Not NamedCheck(c.Validation, value) Then
                Return String.Format("'{0}' is not valid ({1}).", text, c.Validation)
            End If
            If c.CustomValidation IsNot Nothing Then
                Dim vr = c.CustomValidation(value, c.ValidationParameter)
                If vr IsNot Nothing AndAlso Not vr.IsValid Then Return vr.ErrorMessage
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' A number as a sheet writes it: '.' or ',' as the decimal separator (the last of them when both are
        ''' there, the other one then separating thousands), spaces between the thousands.
        ''' </summary>
        Private Shared Function TryParseNumber(ByVal text As String, ByRef d As Decimal) As Boolean
            Dim t = text.Replace(" ", "").Replace(ChrW(160), "")
            Dim dec = t.LastIndexOfAny({"."c, ","c})
            If dec >= 0 Then
                Dim other = If(t(dec) = "."c, ",", ".")
                t = t.Substring(0, dec).Replace(other, "").Replace(t(dec), "") & "." & t.Substring(dec + 1).Replace(other, "")
            End If
            Return Decimal.TryParse(t, NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint Or NumberStyles.AllowExponent, CultureInfo.InvariantCulture, d)
        End Function

        ''' <summary>A named check from ImportValidations: its Sql finds a row for a valid value.</summary>
        Private Shared Function NamedCheck(ByVal validation As String, ByVal value As Object) As Boolean
            Dim parts = validation.Split({";"c}, 2)
            Dim sql = RKbaseCommon.CommonRes.GetStr(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(
                "SELECT Sql FROM ImportValidations WHERE Name=@PARAM0", parts(0).Trim()))
            If sql = "" Then Throw New InvalidOperationException("Unknown import validation " & parts(0))
            Dim arg As Object = If(parts.Length > 1, CObj(parts(1).Trim()), DBNull.Value)
            Return RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, value, arg).Rows.Count > 0
        End Function

        ''' <summary>The file's rows split into fields: tab, else ';' or ',' as the first lines use most; quotes as CSV has them.</summary>
        Private Shared Function ReadFields(ByVal path As String) As List(Of String())
            Dim head = String.Join(vbLf, File.ReadLines(path).Take(20))
            Dim sep = ","
            If head.Contains(vbTab) Then
                sep = vbTab
            ElseIf head.Count(Function(ch) ch = ";"c) > head.Count(Function(ch) ch = ","c) Then
                sep = ";"
            End If
            Dim res As New List(Of String())
            Using p As New TextFieldParser(path, System.Text.Encoding.UTF8, True)
                p.TextFieldType = FieldType.Delimited
                p.SetDelimiters(sep)
                p.HasFieldsEnclosedInQuotes = True
                p.TrimWhiteSpace = False
                Do While Not p.EndOfData
                    res.Add(If(p.ReadFields(), New String() {}))
                Loop
            End Using
            Return res
        End Function

    End Class

End Namespace
