' Stand-in for the ERP's bridge to Made2Manage's FoxPro tables (RKbaseCommon.FoxProHelper). The ERP opens
' the FoxPro data named by its setting (M2M) through OLE DB; FoxPro can't be had, so the setting here is the
' connection string of a database holding Made2Manage's tables (inonhd, intran, ... see stubs/db/17_m2m.sql)
' and the statements run there through MSSqlHelper. The FoxPro statements mark their parameters with '?':
' they become @PARAM0, @PARAM1, ... in order.
Imports System.Text

Namespace RKbaseCommon

    Public Class FoxProHelper
        Implements IDisposable

        Private ReadOnly mHelper As MSSqlHelper

        Public Sub New(ByVal connection As String)
            If String.IsNullOrWhiteSpace(connection) Then Throw New InvalidOperationException("No Made2Manage data is set (setting M2M).")
            mHelper = New MSSqlHelper(connection)
        End Sub

        Public Function LoadDataTable(ByVal sql As String, ByVal fillSchema As Boolean, ByVal ParamArray p() As Object) As DataTable
            Return mHelper.LoadDataTable(Positional(sql), fillSchema, p)
        End Function

        Public Function ExecuteNonQuery(ByVal sql As String, ByVal ParamArray p() As Object) As Integer
            Return mHelper.ExecuteNonQuery(Positional(sql), p)
        End Function

        Public Sub FillSchema(ByVal dt As DataTable, ByVal sql As String)
            mHelper.FillSchema(dt, Positional(sql))
        End Sub

        ''' <summary>Each '?' outside a quoted literal becomes the next @PARAMn.</summary>
        Private Shared Function Positional(ByVal sql As String) As String
            Dim res As New StringBuilder()
            Dim quote As Char = Nothing
            Dim n = 0
            For Each ch In sql
                If quote <> Nothing Then
                    If ch = quote Then quote = Nothing
                    res.Append(ch)
                ElseIf ch = "'"c OrElse ch = """"c Then
                    quote = ch
                    res.Append(ch)
                ElseIf ch = "?"c Then
                    res.Append("@PARAM").Append(n)
                    n += 1
                Else
                    res.Append(ch)
                End If
            Next
            Return res.ToString()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            mHelper.Dispose()
        End Sub

    End Class

End Namespace
