Option Compare Text
Imports System.Globalization
Imports RKbaseCommon

Namespace BriteTec

    ''' <summary>
    ''' The result of Common.FillSalesOrder. Message lists every line that was refused, one per
    ''' line of text.
    ''' </summary>
    Public Class FillSalesOrderResult
        Public Property Success As Boolean
        Public Property Message As String = ""
    End Class

    ''' <summary>
    ''' Shared steps of the customer order imports.
    ''' </summary>
    Public Class Common

        ''' <summary>
        ''' Adds one SalesOrderDetail row and one SalesOrderRelease row per order line to the
        ''' sales order open in dsm (its SalesOrderHeader row must be there). Each line's articlenr
        ''' goes through map: DoNotMap keeps the code as the component ID, otherwise the mapping's
        ''' ComponentID is used. A line is refused when its code is empty, unmapped or not a
        ''' component, or when its quantity is not a number above zero; then no row at all is added
        ''' and Success is False. With useLinePrices, a line's unit_price above zero becomes the
        ''' price of its detail and release; without it, or for an empty or zero price, the price
        ''' is left empty. Progress is reported once per line, CurrentValue running from 1 to the
        ''' number of lines.
        ''' </summary>
        Public Shared Function FillSalesOrder(dsm As RKbaseDSManager,
                                              lines As List(Of COI.BRITETECOutgoingOrderLine),
                                              useLinePrices As Boolean,
                                              progress As Action(Of CommonRes.ProgressFeedBackEventArgs),
                                              map As Func(Of String, ComponentMapping)) As FillSalesOrderResult
            Dim res As New FillSalesOrderResult
            Dim ds As RKbaseDataSet = dsm.DS
            Dim helper As MSSqlHelper = If(ds.LocalSqlHelper, MSSqlHelper.GlobalMSSqlHelper)
            Dim errors As New List(Of String)
            Dim items As New List(Of FilledLine)
            Dim components As New Dictionary(Of String, DataRow)(StringComparer.OrdinalIgnoreCase)

            Try
                If Not ds.Tables.Contains("SalesOrderHeader") OrElse ds.Tables("SalesOrderHeader").Rows.Count = 0 _
                    OrElse Not ds.Tables.Contains("SalesOrderDetail") OrElse Not ds.Tables.Contains("SalesOrderRelease") Then
                    res.Message = "Документът няма таблици SalesOrderHeader, SalesOrderDetail и SalesOrderRelease."
                    Return res
                End If

                Dim n As Integer = 0
                For Each line In lines
                    n += 1
                    Dim lineName As String = If(String.IsNullOrEmpty(line.line_no), CStr(n), line.line_no)
                    Dim code As String = CommonRes.GetStr(line.articlenr).Trim
                    If progress IsNot Nothing Then progress(New CommonRes.ProgressFeedBackEventArgs(String.Format("Ред {0}: {1}", lineName, code), lines.Count, n))

                    If code = "" Then
                        errors.Add(String.Format("Ред {0}: няма продуктов код.", lineName))
                        Continue For
                    End If

                    ' Map the partner's code to a component ID.
                    Dim componentID As String = code
                    If map IsNot Nothing Then
                        Dim mapping As ComponentMapping = map(code)
                        If mapping Is Nothing OrElse (Not mapping.DoNotMap AndAlso CommonRes.GetStr(mapping.ComponentID).Trim = "") Then
                            errors.Add(String.Format("Ред {0}: кодът {1} няма съответствие.", lineName, code))
                            Continue For
                        End If
                        If Not mapping.DoNotMap Then componentID = mapping.ComponentID.Trim
                    End If

                    If Not components.ContainsKey(componentID) Then
                        Dim dt As DataTable = helper.LoadDataTable("SELECT ID, Name, Description FROM Component WHERE ID=@PARAM0", False, componentID)
                        components(componentID) = If(dt.Rows.Count > 0, dt.Rows(0), Nothing)
                    End If
                    Dim comp As DataRow = components(componentID)
                    If comp Is Nothing Then
                        errors.Add(String.Format("Ред {0}: компонент {1} не съществува.", lineName, componentID))
                        Continue For
                    End If

                    Dim qty As Double
                    If Not ParseNumber(line.quantity, qty) OrElse qty <= 0 Then
                        errors.Add(String.Format("Ред {0}: невалидно количество '{1}'.", lineName, line.quantity))
                        Continue For
                    End If

                    Dim price As Double = 0
                    If useLinePrices AndAlso CommonRes.GetStr(line.unit_price).Trim <> "" Then
                        If Not ParseNumber(line.unit_price, price) OrElse price < 0 Then
                            errors.Add(String.Format("Ред {0}: невалидна цена '{1}'.", lineName, line.unit_price))
                            Continue For
                        End If
                    End If

                    Dim description As String = CommonRes.GetStr(line.description).Trim
                    If description = "" Then description = CommonRes.GetStr(comp("Description"))
                    items.Add(New FilledLine With {.ComponentID = CommonRes.GetStr(comp("ID")), .CompName = CommonRes.GetStr(comp("Name")),
                                                   .Description = description, .Qty = qty, .UnitPrice = price})
                Next

                If errors.Count > 0 Then
                    res.Message = String.Join(vbNewLine, errors)
                    Return res
                End If

                ' The keys follow the header ID: detail "<header>-001", its release "<header>-001-01".
                ' A new order without an ID takes the next one from the counters.
                Dim headerID As Integer = CommonRes.GetInt(ds.SafeGet("SalesOrderHeader", "SalesOrderHeaderID", 0))
                If headerID = 0 Then
                    headerID = CommonRes.GetTableCounter("SalesOrderHeader", helper.Connection, helper.Transaction)
                    ds.SafeSet(headerID, "SalesOrderHeader", "SalesOrderHeaderID", 0)
                End If

                Dim dtDetail As DataTable = ds.Tables("SalesOrderDetail")
                Dim dtRelease As DataTable = ds.Tables("SalesOrderRelease")
                ' Deleted rows count too, so a number still stored in the database is not reused.
                Dim pos As Integer = dtDetail.Rows.Count
                For Each itm In items
                    Dim detailID As String
                    Do
                        pos += 1
                        detailID = headerID & "-" & String.Format("{0:000}", pos)
                    Loop While dtDetail.Select("SalesOrderDetailID='" & detailID & "'", "", DataViewRowState.CurrentRows Or DataViewRowState.Deleted).Length > 0

                    Dim drDetail As DataRow = dtDetail.NewRow
                    ds.SafeSet(detailID, "SalesOrderDetailID", drDetail)
                    ds.SafeSet(headerID, "SalesOrderHeaderID", drDetail)
                    ds.SafeSet("Comp", "EntityType", drDetail)
                    ds.SafeSet(itm.ComponentID, "ComponentID", drDetail)
                    ds.SafeSet(itm.CompName, "CompName", drDetail)
                    ds.SafeSet(itm.Description, "CompDesc", drDetail)
                    ds.SafeSet(False, "IsSet", drDetail)
                    ds.SafeSet("OPEN", "Status", drDetail)
                    If itm.UnitPrice > 0 Then ds.SafeSet(itm.UnitPrice, "UnitPrice", drDetail)
                    dtDetail.Rows.Add(drDetail)

                    Dim drRelease As DataRow = dtRelease.NewRow
                    ds.SafeSet(detailID & "-01", "SalesOrderReleaseID", drRelease)
                    ds.SafeSet(detailID, "SalesOrderDetailID", drRelease)
                    ds.SafeSet(itm.Qty, "ReleaseQty", drRelease)
                    ds.SafeSet(False, "IsBlanket", drRelease)
                    ds.SafeSet(2, "Priority", drRelease)
                    ds.SafeSet(itm.ComponentID, "EntityID", drRelease)
                    ds.SafeSet("M", "ManufactStatus", drRelease)
                    If itm.UnitPrice > 0 Then ds.SafeSet(itm.UnitPrice, "UnitPrice", drRelease)
                    dtRelease.Rows.Add(drRelease)
                Next

                res.Success = True
            Catch ex As Exception
                ErrHandler.LogErr(ex, "BriteTec.Common.FillSalesOrder")
                res.Success = False
                res.Message = ex.Message
            End Try
            Return res
        End Function

        ''' <summary>
        ''' Reads a number written with a decimal point (as in the partner's files) or in the
        ''' current culture (as CStr writes it). Thousands separators are not accepted.
        ''' </summary>
        Private Shared Function ParseNumber(text As String, ByRef value As Double) As Boolean
            Dim s As String = CommonRes.GetStr(text).Trim.Replace(" ", "")
            If s = "" Then Return False
            Return Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, value) _
                OrElse Double.TryParse(s, NumberStyles.Float, CultureInfo.CurrentCulture, value)
        End Function

        Private Class FilledLine
            Public Property ComponentID As String
            Public Property CompName As String
            Public Property Description As String
            Public Property Qty As Double
            Public Property UnitPrice As Double
        End Class

    End Class

End Namespace
