' Opens parameterised XML reports and exports employee records to a network share. Each
' Show...Report method builds a name-to-value dictionary and passes it, with a report file name,
' to UICommandsBase.ShowXMLReportNoPrompt. NRJHelper turns a table of employee numbers into a
' semicolon-separated file. GetEmployeeRowData queries one line per employee, written under the
' ColumnHeaders line. GetUpdateFileName picks a timestamped path under the TrackAccessPath
' setting, and CreateTrackAccessFile connects to that share with the configured credentials,
' writes the file and disconnects. Option Compare Text makes the string comparisons here
' case-insensitive.
Option Compare Text
Imports System.IO
Imports RKBaseCommon
Imports RKBaseCommon.CommonRes
Imports System.Runtime.InteropServices
Imports RKbaseControlLib
Imports MainDB


Partial Public Class AlrenorCommon
    Inherits TelrariaCommon

   
    ''' <summary>
    ''' A partner ID of zero or less, an end date of Date.MinValue, or an empty product or pack code
    ''' leaves that filter out of the dictionary, so the report gets no value for it.
    ''' </summary>
    Public Shared Sub ShowContractsReport(ByVal partnersID As Integer, ByVal endDate As Date, ByVal lc_product As String, ByVal lc_pack As String)
        Dim rptParams As New Dictionary(Of String, Object)
        If partnersID > 0 Then rptParams.Add("PartnersID", partnersID)
        ' Only the year of the end date is passed as EndDate, so every day in the same year gives
        ' the same filter.
        If endDate <> Date.MinValue Then rptParams.Add("EndDate", endDate.Year)
        If Not String.IsNullOrEmpty(lc_product) Then rptParams.Add("LC_PRODUCT", lc_product)
        If Not String.IsNullOrEmpty(lc_pack) Then rptParams.Add("LC_PACK", lc_pack)
        ' Status is always sent, as an empty string.
        rptParams.Add("Status", "")
        UICommandsBase.ShowXMLReportNoPrompt("Contracts.xml", rptParams)

    End Sub


    Public Shared Sub ShowTimeCardsReport(employeeID As Integer, startDate As Date, endDate As Date)

        Dim rptParams As New Dictionary(Of String, Object)

        If employeeID > 0 Then rptParams.Add("EmployeeIDFull", employeeID)
        ' Both ends of the period travel together as one Tuple under "Period", which is always
        ' added; only the employee filter is optional.
        rptParams.Add("Period", New Tuple(Of Date, Date)(startDate, endDate))

        UICommandsBase.ShowXMLReportNoPrompt("TimeCards.xml", rptParams)
    End Sub

    Public Shared Sub ShowAdvInvoiceUsedReport(InvoiceID As Object)

        Dim rptParams As New Dictionary(Of String, Object)

        ' The argument is converted only for this check, and the original object is what goes into
        ' the parameters. When it converts to zero or less, no report is opened.
        If GetLong(InvoiceID) > 0 Then
            rptParams.Add("InvoiceID", InvoiceID)
            UICommandsBase.ShowXMLReportNoPrompt("AdvanceInvoiceUsed.xml", rptParams)
        End If

    End Sub

    Public Shared Sub ShowInventoryByAttrReport(lc_product As String, lc_pack As String, brix As String, lc_cap As String)

        Dim rptParams As New Dictionary(Of String, Object)

        ' The warehouse is fixed at 1 and the cut date at today, so callers can vary only the four
        ' attribute filters below.
        rptParams.Add("WarehouseMasterID", 1)
        rptParams.Add("CutDate", Date.Today)
        If Not String.IsNullOrEmpty(lc_product) Then rptParams.Add("LC_PRODUCT", lc_product)
        If Not String.IsNullOrEmpty(lc_pack) Then rptParams.Add("LC_PACK", lc_pack)
        If Not String.IsNullOrEmpty(brix) Then rptParams.Add("BRIX", brix)
        If Not String.IsNullOrEmpty(lc_cap) Then rptParams.Add("LC_CAP", lc_cap)

        UICommandsBase.ShowXMLReportNoPrompt("InventoryByAttr.xml", rptParams)
    End Sub

    Public Shared Sub ShowCompInventoryDetailReport(OperationDetailID As Long, MfgDate As Date)

        Dim rptParams As New Dictionary(Of String, Object)

        rptParams.Add("OperationDetailID", OperationDetailID)
        rptParams.Add("MfgDate", MfgDate)

        UICommandsBase.ShowXMLReportNoPrompt("CompInventoryDetail.xml", rptParams)

    End Sub


    ''' <summary>
    ''' Every argument is added unconditionally, zero department or order IDs included, unlike the
    ''' other report methods, which drop empty filters.
    ''' </summary>
    Public Shared Sub ShowMfgCompByDateReport(startDate As Date, endDate As Date, departmentID As Integer, mfgOrderID As Integer)
        Dim rptParams As New Dictionary(Of String, Object)
        rptParams.Add("Period", New Tuple(Of Date, Date)(startDate, endDate))
        rptParams.Add("DepartmentID", departmentID)
        rptParams.Add("MfgOrderID", mfgOrderID)
        UICommandsBase.ShowXMLReportNoPrompt("MfgCompByDate.xml", rptParams)
    End Sub

End Class

Public Class NRJHelper
    ''' <summary>
    ''' Field order and string marshalling follow the Win32 NETRESOURCE layout that
    ''' WNetAddConnection2 reads, so fields must not be reordered. Only dwType and lpRemoteName are
    ''' set below, and the rest keep their zero or Nothing defaults.
    ''' </summary>
    Private Structure NETRESOURCE
        Public dwScope As UInteger
        Public dwType As UInteger
        Public dwDisplayType As UInteger
        Public dwUsage As UInteger
        <MarshalAs(UnmanagedType.LPTStr)> Public lpLocalName As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpRemoteName As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpComment As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpProvider As String
    End Structure

    ''' <summary>
    ''' CharSet.Auto lets the runtime pick the matching Unicode or ANSI entry point for the LPTStr
    ''' strings.
    ''' </summary>
    <DllImport("mpr.dll", CharSet:=CharSet.Auto)>
    Private Shared Function WNetAddConnection2(ByRef lpNetResource As NETRESOURCE, <[In]> <MarshalAs(UnmanagedType.LPTStr)> lpPassword As String,
                                               <[In]> <MarshalAs(UnmanagedType.LPTStr)> lpUserName As String, dwFlags As UInt32) As UInt32
    End Function

    <DllImport("mpr.dll", CharSet:=CharSet.Auto)>
    Private Shared Function WNetCancelConnection2(<[In]> <MarshalAs(UnmanagedType.LPTStr)> lpName As String, dwFlags As UInt32, <MarshalAs(UnmanagedType.Bool)> fForce As Boolean) As UInt32
    End Function


    Private Const RESOURCETYPE_DISK As UInt32 = &H1
    Private Const NO_ERROR As UInt32 = 0

    ''' <summary>
    ''' Each row of tb must carry an EmployeeNo, and each row costs one database query in
    ''' GetEmployeeRowData. The text is built before the Try, so an error while querying an employee
    ''' reaches the caller instead of ErrHandler.
    ''' </summary>
    Public Shared Sub CreateTrackAccessFile(tb As DataTable)

        Dim data As New Text.StringBuilder

        ' The file name is fixed before connecting, from the server's clock, not the local one.
        Dim UpdateLogFile As String = GetUpdateFileName()

        data.AppendLine(ColumnHeaders)
        ' Stays False when tb has no rows; in that case nothing is connected or written.
        Dim FoundEmployees As Boolean
        For Each r As DataRow In tb.Rows
            FoundEmployees = True
            data.AppendLine(GetEmployeeRowData(GetInt(r.Item("EmployeeNo"))))
        Next

        Try
            If FoundEmployees Then
                Dim Resource As NETRESOURCE = New NETRESOURCE()
                Resource.dwType = RESOURCETYPE_DISK
                Resource.lpRemoteName = SettingStr("TrackAccessPath")

                ' Any existing connection to the share is force-dropped first, so the add below
                ' runs with the configured user; the result of this call is ignored.
                WNetCancelConnection2(SettingStr("TrackAccessPath"), 0, True)
                Dim result As Integer = WNetAddConnection2(Resource, SettingStr("TrackAccessPwd"), SettingStr("TrackAccessUser"), 0)
                If result <> 0 Then
                    ' A result of 1219 is let through and the write is still attempted. Any other
                    ' non-zero result is shown to the user, and the method returns without
                    ' writing.
                    If result = 1219 Then
                    Else
                        MsgBox("Connection failed with code " & result, vbOKOnly, "DraroVo")
                        Return
                    End If
                End If


                ' The Finally disconnects the share even when the write throws, and the exception
                ' still reaches the outer Catch.
                Try
                    File.WriteAllText(UpdateLogFile, data.ToString)
                Finally
                    ' A failed disconnect is ignored.
                    If WNetCancelConnection2(SettingStr("TrackAccessPath"), 0, True) <> NO_ERROR Then

                    End If
                End Try
            End If
        Catch ex As Exception
            ' Errors from connecting, writing or disconnecting are shown through ErrHandler, not
            ' rethrown.
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub

    Public Shared ReadOnly Property ColumnHeaders As String
        Get
            Dim header As String
            ' Twelve columns, in the same order as the values GetEmployeeRowData emits, so the two
            ' must change together.
            header = "ID;Име;Презиме;Фамилия;ЕГН;Отдел (ниво 1);Отдел (ниво 2);Отдел (ниво 3);Длъжност;Назначен на (дата на постъпване);Дата на напускане;Активен (Да-1/Не-0)"
            Return header
        End Get

    End Property


    Public Shared Function GetUpdateFileName() As String
        Dim UpdateFile As String
        UpdateFile = SettingStr("TrackAccessPath")
        UpdateFile = Path.Combine(UpdateFile, "update_users")
        Dim serverdate As DateTime = GetServerDate()
        UpdateFile = Path.Combine(UpdateFile, "update_user_" & serverdate.ToString("yyyy-MM-dd") & "_" & serverdate.ToString("HH-mm-ss") & ".csv")
        Return UpdateFile
    End Function

    Public Shared Function GetEmployeeRowData(EmployeeID As Integer) As String
        Dim data = ""

        ' The joins climb from the position's department (d) to its parent (d2) and grandparent
        ' (d3). LEFT JOINs keep the employee when any level, or the position itself, is missing.
        Dim sqlstr = "SELECT e.EmployeeNo,e.FirstName,e.SecondName,e.ThirdName,e.EGN,
        d.DepartmentName AS Department1 ,d2.DepartmentName AS Department2,d3.DepartmentName AS Department3,
        p.PositionName,e.StartOn,e.VacateOn,e.[Status] 
        FROM EmployeeMaster e 
        LEFT JOIN PositionToDepartments p ON p.PositionID=e.PositionID
        LEFT JOIN Departments d ON d.DepartmentID=p.DepartmentID
        LEFT JOIN Departments d2 ON d.ParentID=d2.DepartmentID
        LEFT JOIN Departments d3 ON d2.ParentID=d3.DepartmentID 
        WHERE e.EmployeeNo=@PARAM0"


        ' The employee number fills @PARAM0, and only the first returned row is read, so the
        ' employee must exist.
        Dim tb As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlstr, False, EmployeeID)
        Dim row As DataRow = tb.Rows(0)
        Dim Department3, Department2, Department1 As String
        ' Levels are shifted so the topmost known department always goes to the first department
        ' column, Department3. Example: a position in "Sales East" whose parent is "Sales", with
        ' no grandparent, gives Department3 = "Sales", Department2 = "Sales East", and Department1
        ' stays Nothing, written as an empty quoted value.
        If GetStr(row.Item("Department1")) <> Nothing AndAlso GetStr(row.Item("Department2")) <> Nothing AndAlso GetStr(row.Item("Department3")) <> Nothing Then
            Department3 = GetStr(row.Item("Department3"))
            Department2 = GetStr(row.Item("Department2"))
            Department1 = GetStr(row.Item("Department1"))
        ElseIf GetStr(row.Item("Department1")) <> Nothing AndAlso GetStr(row.Item("Department2")) <> Nothing Then
            Department3 = GetStr(row.Item("Department2"))
            Department2 = GetStr(row.Item("Department1"))

        ElseIf GetStr(row.Item("Department1")) <> Nothing Then
            Department3 = GetStr(row.Item("Department1"))
        End If

        ' Each value is wrapped in double quotes and followed by a semicolon, except the last.
        data &= """" & GetStr(row.Item("EmployeeNo")) & """" & ";"
        data &= """" & GetStr(row.Item("FirstName")) & """" & ";"
        data &= """" & GetStr(row.Item("SecondName")) & """" & ";"
        data &= """" & GetStr(row.Item("ThirdName")) & """" & ";"
        data &= """" & GetStr(row.Item("EGN")) & """" & ";"
        data &= """" & Department3 & """" & ";"
        data &= """" & Department2 & """" & ";"
        data &= """" & Department1 & """" & ";"
        data &= """" & GetStr(row.Item("PositionName")) & """" & ";"
        ' A date that GetDate returns as Date.MinValue is written as "0000-00-00"; any other date
        ' is written as yyyy-MM-dd.
        data &= """" & If(GetDate(row.Item("StartOn")) <> Date.MinValue, GetDate(row.Item("StartOn")).ToString("yyyy-MM-dd"), "0000-00-00") & """" & ";"
        data &= """" & If(GetDate(row.Item("VacateOn")) <> Date.MinValue, GetDate(row.Item("VacateOn")).ToString("yyyy-MM-dd"), "0000-00-00") & """" & ";"
        ' "Working", matched case-insensitively, becomes 1; any other status, empty included,
        ' becomes 0.
        data &= """" & If(GetStr(row.Item("Status")) = "Working", "1", "0") & """"

        Return data
    End Function

End Class
