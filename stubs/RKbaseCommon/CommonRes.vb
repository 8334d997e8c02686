' Stand-in for the ERP's common resources module (RKbaseCommon.CommonRes): value conversions, the host's
' settings (appSettings of the running program's config file; the company settings table of the database),
' the current user and client, the server's date and the table counters.
Imports System.Configuration
Imports System.Data.SqlClient

Namespace RKbaseCommon

    Public Module CommonRes

        Public Enum RKBaseClients
            None = 0
            Alrenor = 1
            Dravovex = 2
            Telraria = 4
            Lorrobex = 8
            Renlalor = 16
            VelreTor = 32
            DL = 64
            freshmen = 128
            VELVIMEX = 256
            TELVITOR = 512
            SolneVo = 1024
            Priravia = 2048
            MaverextDOO = 4096
            Jaldalor = 8192
            Elnono = 16384
            Dalraren = 32768
            AME = 65536
            AlriDor = 131072
            ValdeNia_ = 262144
            TelmeRel = 524288
            ObnoLor = 1048576
            Amalgam = 2097152
        End Enum

        <Flags>
        Public Enum EntityType
            ProductGraph = 1
            Material = 2
            Service = 4
            Instrument = 8
            MeasInst = 16
            Component = 32
            Formula = 64
            Operation = 128
            Route = 256
        End Enum

        ''' <summary>The client the host runs for: the setting Client (a name of RKBaseClients or a number).</summary>
        Public Class ClientInfo
            Public Property Client As RKBaseClients
        End Class

        ''' <summary>The user logged into the host: the settings User.EmployeeID, User.Name, User.IsAdmin.</summary>
        Public Class UserInfo
            Public Property EmployeeID As Integer
            Public Property UserFullName As String = ""
            Public Property UserGroupName As String = ""
            Public Property IsAdmin As Boolean
            ''' <summary>The user's rights flag ("Y": may change what is locked).</summary>
            Public Property UserRights As String = ""

            ''' <summary>A role the user holds in the users' database (appmgr.tblUserRoles); an admin holds all when allowAdmin.</summary>
            Public Function IsInRole(ByVal role As String, Optional ByVal allowAdmin As Boolean = True) As Boolean
                If allowAdmin AndAlso IsAdmin Then Return True
                Return GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(
                    "SELECT COUNT(*) FROM appmgr.tblUserRoles WHERE EmployeeID=@PARAM0 AND RoleName=@PARAM1", EmployeeID, role)) > 0
            End Function
        End Class

        Private mUser As UserInfo
        Private mClient As ClientInfo
        Private mSettings As Hashtable

        Public Property CurrentUser As UserInfo
            Get
                If mUser Is Nothing Then mUser = New UserInfo With {.EmployeeID = ConfigInt("User.EmployeeID", 0),
                    .UserFullName = ConfigStr("User.Name", ""), .IsAdmin = ConfigBool("User.IsAdmin", False), .UserRights = ConfigStr("User.Rights", "")}
                Return mUser
            End Get
            Set(value As UserInfo)
                mUser = value
            End Set
        End Property

        Public Property CurrentClient As ClientInfo
            Get
                If mClient Is Nothing Then
                    Dim c As RKBaseClients
                    [Enum].TryParse(ConfigStr("Client", "None"), True, c)
                    mClient = New ClientInfo With {.Client = c}
                End If
                Return mClient
            End Get
            Set(value As ClientInfo)
                mClient = value
            End Set
        End Property

        ''' <summary>A keyed collection that keeps the order items were added in.</summary>
        Public Class RKbaseDictionary
            Public ReadOnly Property Dictionary As New Specialized.OrderedDictionary()

            Public Sub Add(ByVal item As Object, ByVal key As Object)
                Dictionary.Add(key, item)
            End Sub

            Public Function Exist(ByVal key As Object) As Boolean
                Return Dictionary.Contains(key)
            End Function

            Default Public Property Item(ByVal key As Object) As Object
                Get
                    Return Dictionary(key)
                End Get
                Set(value As Object)
                    Dictionary(key) = value
                End Set
            End Property

            Public ReadOnly Property Count As Integer
                Get
                    Return Dictionary.Count
                End Get
            End Property
        End Class

        ''' <summary>A menu posting the host hands its handler.</summary>
        Public Class PostingItem
        End Class

        ' ---- conversions: DBNull and Nothing give the default
        Public Function GetStr(ByVal o As Object) As String
            If o Is Nothing OrElse IsDBNull(o) Then Return ""
            Return o.ToString()
        End Function

        Public Function GetDbl(ByVal o As Object, Optional ByVal def As Double = 0) As Double
            If o Is Nothing OrElse IsDBNull(o) Then Return def
            If TypeOf o Is String Then
                Dim d As Double
                Return If(Double.TryParse(CStr(o).Replace(",", "."), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, d), d, def)
            End If
            Return Convert.ToDouble(o)
        End Function

        Public Function GetDecimal(ByVal o As Object, Optional ByVal def As Decimal = 0) As Decimal
            If o Is Nothing OrElse IsDBNull(o) Then Return def
            If TypeOf o Is String Then Return CDec(GetDbl(o, def))
            Return Convert.ToDecimal(o)
        End Function

        Public Function GetInt(ByVal o As Object, Optional ByVal def As Integer = 0) As Integer
            If o Is Nothing OrElse IsDBNull(o) Then Return def
            If TypeOf o Is String Then
                Dim i As Integer
                Return If(Integer.TryParse(CStr(o), i), i, def)
            End If
            If TypeOf o Is Boolean Then Return If(CBool(o), 1, 0)
            Return Convert.ToInt32(o)
        End Function

        Public Function GetLong(ByVal o As Object, Optional ByVal def As Long = 0) As Long
            If o Is Nothing OrElse IsDBNull(o) Then Return def
            If TypeOf o Is String Then
                Dim i As Long
                Return If(Long.TryParse(CStr(o), i), i, def)
            End If
            Return Convert.ToInt64(o)
        End Function

        Public Function GetBool(ByVal o As Object) As Boolean
            If o Is Nothing OrElse IsDBNull(o) Then Return False
            If TypeOf o Is String Then
                Dim s = CStr(o).Trim()
                Return s = "1" OrElse s.Equals("true", StringComparison.OrdinalIgnoreCase)
            End If
            Return Convert.ToBoolean(o)
        End Function

        Public Function GetDate(ByVal o As Object) As Date
            If o Is Nothing OrElse IsDBNull(o) Then Return Nothing
            If TypeOf o Is String Then
                Dim d As Date
                Return If(Date.TryParse(CStr(o), d), d, Nothing)
            End If
            Return Convert.ToDateTime(o)
        End Function

        ''' <summary>Nothing (or an empty Date) as DBNull, for a parameter or a field.</summary>
        Public Function GetForParam2(ByVal o As Object) As Object
            If o Is Nothing Then Return DBNull.Value
            If TypeOf o Is Date AndAlso CDate(o) = Date.MinValue Then Return DBNull.Value
            Return o
        End Function

        ''' <summary>Like GetForParam2, and an empty string is DBNull too.</summary>
        Public Function GetForParam(ByVal o As Object) As Object
            If TypeOf o Is String AndAlso CStr(o) = "" Then Return DBNull.Value
            Return GetForParam2(o)
        End Function

        Public Function InList(ByVal value As Object, ByVal ParamArray list() As Object) As Boolean
            If list.Length = 1 AndAlso TypeOf list(0) Is IEnumerable AndAlso Not TypeOf list(0) Is String Then
                list = CType(list(0), IEnumerable).Cast(Of Object).ToArray()
            End If
            For Each o In list
                If Object.Equals(value, o) Then Return True
                If value IsNot Nothing AndAlso o IsNot Nothing AndAlso String.Equals(value.ToString(), o.ToString(), StringComparison.OrdinalIgnoreCase) Then Return True
            Next
            Return False
        End Function

        ' ---- the program's config file (appSettings)
        Public Function ConfigStr(ByVal key As String, Optional ByVal def As String = "") As String
            Dim v = ConfigurationManager.AppSettings(key)
            If v Is Nothing AndAlso ConfigurationManager.ConnectionStrings(key.Replace(".ConnectionString", "")) IsNot Nothing Then
                v = ConfigurationManager.ConnectionStrings(key.Replace(".ConnectionString", "")).ConnectionString
            End If
            Return If(v, def)
        End Function

        Public Function ConfigBool(ByVal key As String, Optional ByVal def As Boolean = False) As Boolean
            Dim v = ConfigurationManager.AppSettings(key)
            Return If(v Is Nothing, def, GetBool(v))
        End Function

        Public Function ConfigInt(ByVal key As String, Optional ByVal def As Integer = 0) As Integer
            Return GetInt(ConfigurationManager.AppSettings(key), def)
        End Function

        ' ---- the company's settings: the table Settings (Name, Value) of the database
        Public Property GlobalSettings As Hashtable
            Get
                If mSettings Is Nothing Then
                    mSettings = New Hashtable(StringComparer.OrdinalIgnoreCase)
                    For Each r As DataRow In MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT Name, Value FROM Settings", False).Rows
                        mSettings(CStr(r("Name"))) = r("Value")
                    Next
                End If
                Return mSettings
            End Get
            Set(value As Hashtable)
                mSettings = value
            End Set
        End Property

        Public Function SettingStr(ByVal key As String, Optional ByVal def As String = "") As String
            Return If(GlobalSettings.ContainsKey(key), GetStr(GlobalSettings(key)), def)
        End Function

        Public Function SettingInt(ByVal key As String, Optional ByVal def As Integer = 0) As Integer
            Return If(GlobalSettings.ContainsKey(key), GetInt(GlobalSettings(key), def), def)
        End Function

        Public Function SettingDbl(ByVal key As String, Optional ByVal def As Double = 0) As Double
            Return If(GlobalSettings.ContainsKey(key), GetDbl(GlobalSettings(key), def), def)
        End Function

        Public Function SettingBool(ByVal key As String, Optional ByVal def As Boolean = False) As Boolean
            Return If(GlobalSettings.ContainsKey(key), GetBool(GlobalSettings(key)), def)
        End Function

        ' ---- the database server
        Public Function GetServerDate(Optional ByVal sqlHelper As MSSqlHelper = Nothing) As Date
            Return CDate(If(sqlHelper, MSSqlHelper.GlobalMSSqlHelper).ExecuteScalar("SELECT LOCALTIMESTAMP"))
        End Function

        Public Function GetServerDatePart(Optional ByVal sqlHelper As MSSqlHelper = Nothing) As Date
            Return GetServerDate(sqlHelper).Date
        End Function

        ' ---- the company's constants: exact.FormulaConst (Name, Type, Value), shared with the formulas
        Public Function ConstInt(ByVal name As String, Optional ByVal def As Integer = 0) As Integer
            Return GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT Value FROM exact.FormulaConst WHERE Name=@PARAM0", name), def)
        End Function

        Public Function ConstDecimal(ByVal name As String, Optional ByVal def As Decimal = 0) As Decimal
            Return GetDecimal(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT Value FROM exact.FormulaConst WHERE Name=@PARAM0", name), def)
        End Function

        Public Function ConstDbl(ByVal name As String, Optional ByVal def As Double = 0) As Double
            Return GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT Value FROM exact.FormulaConst WHERE Name=@PARAM0", name), def)
        End Function

        ''' <summary>The file name of a stored path, without its folder.</summary>
        Public Function GetFileName(ByVal path As String) As String
            Return IO.Path.GetFileName(path.Replace("\"c, IO.Path.DirectorySeparatorChar))
        End Function

        ''' <summary>The bytes a binary field holds; Nothing for DBNull.</summary>
        Public Function GetObject(ByVal o As Object) As Byte()
            If o Is Nothing OrElse IsDBNull(o) Then Return Nothing
            Return CType(o, Byte())
        End Function

        ''' <summary>The host's view of that name: a view form that opens the view's documents.</summary>
        Public Function LoadView(ByVal viewName As String, ByVal moduleName As String) As Object
            Return New RKbaseControlLib.frmView With {.ViewName = viewName, .ModuleName = moduleName}
        End Function

        ' ---- progress of long jobs
        Public Class ProgressFeedBackEventArgs
            Inherits EventArgs
            Public Property Message As String
            Public Property Total As Integer
            Public Property CurrentValue As Integer

            Public Sub New(ByVal message As String, ByVal total As Integer, ByVal current As Integer)
                Me.Message = message
                Me.Total = total
                Me.CurrentValue = current
            End Sub
        End Class

        Public Event ProgressFeedBack(ByVal sender As Object, ByVal e As ProgressFeedBackEventArgs)

        Public Sub OnProgresFeedBack(ByVal sender As Object, ByVal e As ProgressFeedBackEventArgs)
            RaiseEvent ProgressFeedBack(sender, e)
        End Sub

        ' ---- the host's programs: classes of the loaded assemblies, found by name (there is no host here)
        Public Interface IRKbaseAction
            Function DoAction(ByVal action As String, ByVal ParamArray args() As Object) As Object
        End Interface

        Public Interface IRKbaseItemObject
        End Interface

        ''' <summary>The host program of that name: a class of a loaded assembly implementing IRKbaseAction.</summary>
        Public Function LoadProgram(ByVal name As String, ByVal moduleName As String) As Object
            For Each asm In AppDomain.CurrentDomain.GetAssemblies()
                Dim t = asm.GetTypes().FirstOrDefault(Function(x) String.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase) AndAlso GetType(IRKbaseAction).IsAssignableFrom(x))
                If t IsNot Nothing Then Return Activator.CreateInstance(t)
            Next
            Throw New InvalidOperationException("The program " & moduleName & "." & name & " is not loaded.")
        End Function

        ''' <summary>A counter value the manager's CountersGetting handler hands back.</summary>
        Public Class DBCounter
            Public Property CounterName As String
            Public Property CounterVal As Integer
        End Class

        ''' <summary>The lot strategy the host plans with: the setting MfgLotStrategy.</summary>
        Public ReadOnly Property MfgLotStrategy As String
            Get
                Return SettingStr("MfgLotStrategy")
            End Get
        End Property

        ' ---- per-user values, in the user's registry (HKCU\Software\RKbase\section)
        Public Function GetValueFromRegistry(ByVal section As String, ByVal key As String) As String
            Using k = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\RKbase\" & section)
                Return If(k Is Nothing, Nothing, CStr(k.GetValue(key)))
            End Using
        End Function

        Public Function RegistryStr(ByVal section As String, ByVal key As String, Optional ByVal def As String = "") As String
            Return If(GetValueFromRegistry(section, key), def)
        End Function

        Public Sub SaveValueInRegistry(ByVal section As String, ByVal key As String, ByVal value As Object)
            Using k = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\RKbase\" & section)
                k.SetValue(key, GetStr(value))
            End Using
        End Sub

        Public Sub SaveFormPos(ByVal frm As System.Windows.Forms.Form, ByVal name As String)
            SaveValueInRegistry(name, "Bounds", String.Join(",", frm.Left, frm.Top, frm.Width, frm.Height))
        End Sub

        Public Sub LoadFormPos(ByVal frm As System.Windows.Forms.Form, ByVal name As String)
            Dim v = GetStr(GetValueFromRegistry(name, "Bounds")).Split(","c)
            If v.Length = 4 Then frm.SetBounds(GetInt(v(0)), GetInt(v(1)), GetInt(v(2)), GetInt(v(3)))
        End Sub

        ' ---- text helpers
        ''' <summary>The number a value holds; 0 when it is empty or holds none.</summary>
        Public Function GetDoubleOrEmpty(ByVal o As Object) As Double
            Return GetDbl(o, 0)
        End Function

        Public Function ParseDouble(ByVal s As Object, Optional ByVal def As Double = 0) As Double
            Return GetDbl(s, def)
        End Function

        Public Function ParseDecimal(ByVal s As Object, Optional ByVal def As Decimal = 0) As Decimal
            Return GetDecimal(s, def)
        End Function

        Public Function CheckForNum(ByVal s As Object) As Boolean
            Return IsNumeric(s)
        End Function

        ''' <summary>How often sub occurs in text between the positions start and stop.</summary>
        Public Function NumberOfOccurrence(ByVal text As String, ByVal [sub] As String, ByVal start As Integer, ByVal [stop] As Integer) As Integer
            Dim n = 0
            Dim i = text.IndexOf([sub], start, StringComparison.Ordinal)
            While i >= 0 AndAlso i < [stop]
                n += 1
                i = text.IndexOf([sub], i + [sub].Length, StringComparison.Ordinal)
            End While
            Return n
        End Function

        ''' <summary>
        ''' The value as JSON. A DataSet (an RKbaseDataSet too) is written as {"Table": [row, ...], ...} and
        ''' a DataTable as [row, ...], each row {"Column": value} (DBNull as null, deleted rows left out).
        ''' </summary>
        Public Function JSONSerialize(ByVal o As Object) As String
            Return New System.Web.Script.Serialization.JavaScriptSerializer() With {.MaxJsonLength = Integer.MaxValue}.Serialize(JsonShape(o))
        End Function

        ' Tables and rows as dictionaries and lists: the serializer can't walk a DataSet's object graph.
        Private Function JsonShape(ByVal o As Object) As Object
            If TypeOf o Is DataSet Then
                Dim tables As New Dictionary(Of String, Object)
                For Each t As DataTable In CType(o, DataSet).Tables
                    tables(t.TableName) = JsonShape(t)
                Next
                Return tables
            ElseIf TypeOf o Is DataTable Then
                Dim rows As New List(Of Dictionary(Of String, Object))
                For Each r As DataRow In CType(o, DataTable).Rows
                    If r.RowState = DataRowState.Deleted Then Continue For
                    Dim row As New Dictionary(Of String, Object)
                    For Each c As DataColumn In r.Table.Columns
                        row(c.ColumnName) = If(IsDBNull(r(c)), Nothing, r(c))
                    Next
                    rows.Add(row)
                Next
                Return rows
            End If
            Return o
        End Function

        ''' <summary>Gives a data adapter the commands that write its table back, the key field identifying rows.</summary>
        Public Sub SetUpdateCommands(ByVal da As SqlDataAdapter, ByVal dt As DataTable, ByVal keyField As String, ByVal conn As SqlConnection, ByVal trans As SqlTransaction)
            da.SelectCommand = New SqlCommand("SELECT * FROM " & dt.TableName & " WHERE " & keyField & " IS NULL", conn, trans)
            Dim cb As New SqlCommandBuilder(da)
            da.InsertCommand = cb.GetInsertCommand()
            da.UpdateCommand = cb.GetUpdateCommand()
            da.DeleteCommand = cb.GetDeleteCommand()
            For Each c In {da.InsertCommand, da.UpdateCommand, da.DeleteCommand}
                c.Transaction = trans
            Next
        End Sub

        ''' <summary>The next ID of a table, counted in the table TableCounters on the helper that owns the connection.</summary>
        Public Function GetTableCounter(ByVal table As String, ByVal conn As SqlConnection, ByVal trans As SqlTransaction) As Integer
            Return GetInt(MSSqlHelper.FromConnection(conn).ExecuteScalar(
                "INSERT INTO TableCounters (TableName, Counter) VALUES (@PARAM0, 1) " &
                "ON CONFLICT (TableName) DO UPDATE SET Counter = TableCounters.Counter + 1 RETURNING Counter", table))
        End Function

    End Module

End Namespace
