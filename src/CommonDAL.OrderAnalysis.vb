Option Compare Text
Imports RKbaseCommon.CommonRes
Imports RKbaseCommon.EnumGalleries
Imports CustCommon.EnumGalleries
Imports System.Data.SqlClient
Imports RKbaseCommon
Imports CsvHelper
Imports System.Data
Imports RKbaseControlLib
Partial Public Class CommonDAL

    Public Shared Function GetCompRawMatl2(CompID As String, Qty As Double) As DataTable
        Dim tb As New DataTable
        tb.Columns.Add("EntityID", GetType(String))
        tb.Columns.Add("EntityType", GetType(String))
        tb.Columns.Add("Qty", GetType(Double))
        tb.Columns.Add("UnitCode", GetType(String))
        tb.Columns.Add("EntityDesc", GetType(String))
        tb.Columns.Add("IsMaster", GetType(Boolean))
        ' CInt rounds to the nearest integer with ties to even, so the route map is built for a
        ' whole quantity, e.g. 2.5 gives 2 and 3.5 gives 4.
        Dim Map As New RouteMap(CompID, CInt(Qty))
        Map.SetupCountStrategy = SetupCountStrategyEnum.Zero
        ' List.Sort reorders BaseRoutes in place, and Routes refers to that same list. After
        ' sorting, only Routes(0) is used.
        Map.BaseRoutes.Sort(AddressOf CompareRoutes)
        Dim Routes As List(Of Route) = Map.BaseRoutes
        ' With no base route the table is returned empty but with all its columns.
        If Routes.Count > 0 Then
            For Each rRaw As DataRow In Map.RawMaterials(Routes(0)).Rows
                ' Unused rows and alternates are dropped, so only primary materials are counted.
                If GetBool(rRaw("Use")) = False OrElse GetStr(rRaw("AlternateToMaterialCode")) <> "" Then
                    Continue For
                End If
                ' OperationDefID goes into the filter unquoted. Select(...)(0) throws when the
                ' material's operation has no row.
                Dim rOper As DataRow = Map.Operations(Routes(0)).Select("OperationID=" & GetStr(rRaw("OperationDefID")))(0)
                Dim r As DataRow = tb.NewRow
                r("EntityID") = rRaw("MaterialCode")
                r("EntityType") = "Matl"
                ' Required quantity is the operation's ProcessQty times the material's
                ' ExpenseRate, e.g. 40 × 0.25 = 10.
                r("Qty") = GetDbl(rOper("ProcessQty")) * GetDbl(rRaw("ExpenseRate"))
                r("UnitCode") = rRaw("UnitCode")
                r("EntityDesc") = rRaw("Description")
                tb.Rows.Add(r)
            Next
        End If
        Return tb
    End Function

    ''' <summary>
    ''' Проверка наличия у компонента техпроцесса для выпуска запрошенного материала
    ''' CompID - код компонента, для которого проверяется наличие техпроцесса.
    ''' EntityID - код материала (Композита), который требуется на входе в компонент.
    ''' EntityType - тип EntityID (Матл, Композит)
    ''' </summary>
    Public Shared Function CheckCompToMatl(CompID As String, EntityID As String, EntityType As String) As Boolean
        Dim sqlQueryINC As String = "select f.*,c.SupplierID,c.Name as EntityCode,c.Description as EntityDesc from exact.fGetComponentTree(@PARAM0,@PARAM1) f,Component c where c.[ID]=f.ComponentID"
        Dim sqlQuery As String = "select count(*) from exact.fGetCompTechOperations(@PARAM0) join OperationDefToRawMaterial om on f.OperationID=om.OperationDefID and om.MaterialCode=@PARAM1"
        sqlQuery = "select count(*) from exact.fGetCompTechnology(@PARAM0) join "
        ' The component tree is loaded for a quantity of 1.
        Dim tbComp As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlQueryINC, False, CompID, 1)
        For Each rComp As DataRow In tbComp.Rows
            ' Under Option Compare Text this ID comparison ignores letter case. The first row with
            ' a supplier that matches returns True.
            If GetInt(rComp("SupplierID")) > 0 AndAlso rComp("ComponentID") = EntityID Then
                Return True
            End If
            If GetInt(rComp("SupplierID")) = 0 Then
            End If
        Next
        ' False also covers an empty component tree.
        Return False
    End Function


    ''' <summary>
    ''' Returns DataSet "MatlReq" holding "Matl" requirements and "MissTech" components with no
    ''' route. When tbSelection is given, only Comp rows marked Choose=1 are expanded.
    ''' </summary>
    Public Shared Function CalcSOMaterials(SOID As Integer, Optional tbSelection As DataTable = Nothing) As DataSet
        Dim tbSrc As DataTable
        Dim tbRes As New DataTable, tbMissTech As DataTable
        Dim ProdType, sqlQuery As String

        Dim ds As New DataSet
        tbRes.Columns.Add("EntityID", GetType(String))
        tbRes.Columns.Add("EntityType", GetType(String))
        tbRes.Columns.Add("Qty", GetType(Double))
        tbRes.Columns.Add("UnitCode", GetType(String))
        tbRes.Columns.Add("AlternateToEntityID", GetType(String))
        tbRes.Columns.Add("EntityCode", GetType(String))
        tbRes.Columns.Add("EntityDesc", GetType(String))
        tbRes.Columns.Add("QtyOnHand", GetType(Double))
        tbRes.Columns.Add("AvailableQty", GetType(Double))

        tbRes.Columns.Add("SourceCompID", GetType(String))
        tbRes.Columns.Add("SourceQty", GetType(Double))
        tbRes.TableName = "Matl"
        ' Releases are summed per ComponentID and EntityType over the whole sales order, giving
        ' one source row per pair.
        sqlQuery = "select d.ComponentID," &
            "sum(r.ReleaseQty) as Qty," &
            "d.EntityType," &
            "exact.GetEntityUnitCode(d.EntityType,d.ComponentID) as UnitCode," &
            "Max(d.CompName) as EntityCode," &
            "Max(d.CompDesc) as EntityDesc " &
            "from SalesOrderDetail d,SalesOrderRelease r " &
            "where d.SalesOrderDetailID=r.SalesOrderDetailID and d.SalesOrderHeaderID=@PARAM0 " &
            "group by d.ComponentID,d.EntityType"


        tbSrc = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlQuery, False, SOID)

        ' Clone copies only the schema, so MissTech has the same columns as the source query.
        tbMissTech = tbSrc.Clone
        tbMissTech.TableName = "MissTech"
        Dim rMissTech As DataRow
        Dim r As DataRow

        sqlQuery = "select f.*,c.SupplierID,c.Name as EntityCode,c.Description as EntityDesc from exact.fGetComponentTree(@PARAM0,@PARAM1) f,Component c where c.[ID]=f.ComponentID"
        For Each rSrc As DataRow In tbSrc.Rows
            ' Under Option Compare Text these type checks ignore letter case. "Mats" rows appear
            ' neither in the result nor in MissTech.
            If GetStr(rSrc("EntityType")) = "Mats" Then
                Continue For
            ElseIf GetStr(rSrc("EntityType")) = "Comp" Then
                'Следующий компонент должен присутствовать в табл. выбранных компонентов  @PARAM0
                'выбор если tbSelection не передан или в нем имеется запись о компоненте @PARAM0
                If tbSelection IsNot Nothing Then
                    Dim Sel() As DataRow
                    Sel = tbSelection.Select("ComponentID='" & GetStr(rSrc("ComponentID")) & "' and Choose=1")
                    ' An unchosen component is skipped entirely, with nothing added to MissTech.
                    If Sel.Length = 0 Then
                        Continue For
                    End If
                End If


                Dim tbComp As DataTable

                tbComp = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlQuery, False, rSrc("ComponentID"), rSrc("Qty"))
                For Each rComp As DataRow In tbComp.Rows
                    ProdType = GetProductType(rComp("ComponentID"))
                    ' Tree rows with SupplierID 0 are expanded through their route. Others are
                    ' listed as the component itself with 'Comp' stock.
                    If GetInt(rComp("SupplierID")) = 0 Then
                        Dim Map As New RouteMap(GetStr(rComp("ComponentID")), GetInt(rComp("Qty")))
                        ' Routes are not sorted here, so Routes(0) is whatever BaseRoutes returns
                        ' first.
                        Dim Routes As List(Of Route) = Map.BaseRoutes


                        If Routes.Count > 0 Then
                            Dim tb As DataTable = Map.RawMaterials(Routes(0))
                            Dim tbA As DataTable = Map.AccMaterials(Routes(0))
                            Dim tbOper As DataTable = Map.Operations(Routes(0))
                            ' A null Use counts as unused. Alternates are kept, and
                            ' AlternateToEntityID marks them, so primaries and alternates both
                            ' appear.
                            For Each rRaw As DataRow In tb.Select("isnull(Use,0)<>0")
                                r = tbRes.NewRow
                                r("EntityID") = rRaw("MaterialCode")
                                r("EntityType") = "Matl"
                                Dim rOper As DataRow = tbOper.Select("OperationID=" & GetStr(rRaw("OperationDefID")))(0)
                                r("Qty") = GetDbl(rOper("ProcessQty")) * GetDbl(rRaw("ExpenseRate"))
                                r("UnitCode") = rRaw("UnitCode")
                                r("AlternateToEntityID") = rRaw("AlternateToMaterialCode")
                                r("EntityCode") = rRaw("MaterialCode")
                                r("EntityDesc") = rRaw("Description")
                                ' Rows are not merged, so a material used under several components
                                ' appears once per occurrence, each with its own stock lookup.
                                r("QtyOnHand") = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.fGetQtyOnHand(@PARAM0,'Matl')", r("EntityID"))
                                r("AvailableQty") = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.fGetAvailableQty(@PARAM0,'Matl')", r("EntityID"))
                                ' SourceCompID and SourceQty tie a material row to the component
                                ' it came from. Other rows leave them null.
                                r("SourceCompID") = rComp("ComponentID")
                                r("SourceQty") = rComp("Qty")
                                tbRes.Rows.Add(r)
                            Next

                            ' Accessory materials are added exactly like raw ones and are also
                            ' typed "Matl", so the result cannot tell them apart.
                            For Each rRaw As DataRow In tbA.Select("isnull(Use,0)<>0")
                                r = tbRes.NewRow
                                r("EntityID") = rRaw("MaterialCode")
                                r("EntityType") = "Matl"
                                Dim rOper As DataRow = tbOper.Select("OperationID=" & GetStr(rRaw("OperationDefID")))(0)
                                r("Qty") = GetDbl(rOper("ProcessQty")) * GetDbl(rRaw("ExpenseRate"))
                                r("UnitCode") = rRaw("UnitCode")
                                r("AlternateToEntityID") = rRaw("AlternateToMaterialCode")
                                r("EntityCode") = rRaw("MaterialCode")
                                r("EntityDesc") = rRaw("Description")
                                r("QtyOnHand") = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.fGetQtyOnHand(@PARAM0,'Matl')", r("EntityID"))
                                r("AvailableQty") = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.fGetAvailableQty(@PARAM0,'Matl')", r("EntityID"))
                                r("SourceCompID") = rComp("ComponentID")
                                r("SourceQty") = rComp("Qty")
                                tbRes.Rows.Add(r)
                            Next


                        Else 'if routes.count>0
                            ' A component with no route goes to MissTech with its tree quantity
                            ' instead of producing material rows.
                            rMissTech = tbMissTech.NewRow
                            rMissTech("ComponentID") = rComp("ComponentID")
                            rMissTech("EntityType") = ProdType
                            rMissTech("Qty") = rComp("Qty")
                            rMissTech("UnitCode") = GetProductUnitCode(ProdType, rComp("ComponentID"))
                            rMissTech("EntityCode") = rComp("EntityCode")
                            rMissTech("EntityDesc") = rComp("EntityDesc")
                            tbMissTech.Rows.Add(rMissTech)
                        End If
                    Else 'rcomp("SupplierID")>0
                        r = tbRes.NewRow
                        r("EntityID") = rComp("ComponentID")
                        r("EntityType") = ProdType
                        r("Qty") = rComp("Qty")
                        r("UnitCode") = GetProductUnitCode(ProdType, rComp("ComponentID"))
                        r("EntityCode") = rComp("EntityCode")
                        r("EntityDesc") = rComp("EntityDesc")
                        r("QtyOnHand") = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.fGetQtyOnHand(@PARAM0,'Comp')", r("EntityID"))
                        r("AvailableQty") = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.fGetAvailableQty(@PARAM0,'Comp')", r("EntityID"))
                        tbRes.Rows.Add(r)
                    End If 'rcomp("SupplierID")>0
                Next
            Else
                ' Other entity types are copied as summed, and stock is looked up under 'Matl'
                ' whatever their type.
                r = tbRes.NewRow
                r("EntityID") = rSrc("ComponentID")
                r("EntityType") = rSrc("EntityType")
                r("Qty") = rSrc("Qty")
                r("UnitCode") = rSrc("UnitCode")
                r("EntityCode") = rSrc("EntityCode")
                r("EntityDesc") = rSrc("EntityDesc")
                r("QtyOnHand") = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.fGetQtyOnHand(@PARAM0,'Matl')", r("EntityID"))
                r("AvailableQty") = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.fGetAvailableQty(@PARAM0,'Matl')", r("EntityID"))
                tbRes.Rows.Add(r)
            End If


        Next
        ds.Tables.Add(tbRes)
        ds.Tables.Add(tbMissTech)
        ds.DataSetName = "MatlReq"
        Return ds
    End Function

    Public Shared Function AnalyseOrders(Orders As ArrayList, colRoutes As RKbaseDictionary) As List(Of MfgRun)


        Dim Runs As New List(Of MfgRun)
        Dim RunItem As MfgRun
        Dim Route As RouteListItem
        Dim Mrp As RouteList
        Dim RunNo As Integer
        'цикл по выбранным заказам
        For Each rs As RKbaseDataSet In Orders
            ' Each order dataset must have at least one row in MfgOrder and in VIEW, or Rows(0)
            ' throws. colRoutes must hold an entry for every MfgOrderID.
            Dim rH As DataRow = rs.Tables("MfgOrder").Rows(0)
            Dim rV As DataRow = rs.Tables("VIEW").Rows(0)
            Mrp = New RouteList(colRoutes.Item(rH("MfgOrderID")))
            ' RunNo counts orders for progress here and is reused below as a run index.
            RunNo = RunNo + 1
            CommonRes.OnProgresFeedBack(Nothing, New ProgressFeedBackEventArgs(My.Resources.CustCommon.Phase1, Orders.Count, RunNo))

            ' ir is the 1-based position of the route within its order. Linking runs depends on
            ' consecutive routes of one order differing by exactly 1.
            Dim ir As Integer = 0
            'цикл по маршрутам, сформированных для каждого заказа
            For Each Route In Mrp.Routes
                ir = ir + 1
                Dim Found As Boolean = False
                'цикл по групповым операциям
                For Each RunItem In Runs
                    Dim b As Boolean = IsEqualRoute(Route, RunItem.RouteItem)
                    'Проверяем группировку по дате (только если уже есть заказы в группировке)
                    If b Then
                        Dim dueDate As DateTime = GetDate(rV("DueDate"))
                        Dim dueDate2 As DateTime
                        ' The group's reference date is the DueDate (position 3) of the first
                        ' entry the dictionary enumerates.
                        If RunItem.Orders.Count > 0 Then
                            Dim lRun As IEnumerator
                            lRun = RunItem.Orders.Dictionary.Values.GetEnumerator
                            lRun.Reset()
                            lRun.MoveNext()
                            'Берем первый заказ в группе и смотрим его Dert Date
                            dueDate2 = GetDate(DirectCast(lRun.Current, ArrayList)(3))
                        End If
                        ' An empty run takes the route without a date check. Otherwise this
                        ' order's DueDate is compared by date with the first order's DueDate
                        ' through GroupReleases. The OrElse short-circuit keeps the unset dueDate2
                        ' from being used.
                        If RunItem.Orders.Count = 0 OrElse GroupReleases(GroupReleasesEnum.ByDate, 1, 1, dueDate, dueDate2, 0, 0, 0, 0, 0, 0) Then
                            ' OrderRec layout is 0 MfgOrderID, 1 route index within the order, 2
                            ' RequiredQty, 3 DueDate. The later linking reads positions 0 and 1,
                            ' and the date check reads position 3.
                            Dim OrderRec As New ArrayList
                            OrderRec.Add(rH("MfgOrderID"))
                            OrderRec.Add(ir)
                            OrderRec.Add(Route.Route.RequiredQty)
                            OrderRec.Add(rV("DueDate"))
                            RunItem.Orders.Add(OrderRec, rH("MfgOrderID"))
                            Found = True
                            ' A run's RunNo is the largest route index among the orders it holds.
                            RunItem.RunNo = Math.Max(RunItem.RunNo, ir)
                        End If
                    End If
                Next
                '1) если не найдена, то добавляем найденный маршрут как новую групповую операцию
                '2) если найден, добавляем его сюда в горуппу
                'Добавляем в группу, если она пуста, а если она состоит из штучного продукта

                'Грруппировка только по составу от начала и до конца 
                If (Not Found) Then
                    RunItem = New MfgRun
                    RunItem.RouteItem = Route
                    RunItem.ComponentFinish = Route.Route.OutComponentID
                    RunItem.MfgType = Route.Route.Type
                    ' And does not short-circuit, so InComponents must be non-null even for
                    ' non-"M" routes. Only the first input becomes ComponentBegin.
                    If Route.Route.Type = "M" And Route.Route.InComponents.Count > 0 Then
                        RunItem.ComponentBegin = Route.Route.InComponents(0)
                    End If
                    RunItem.RunNo = ir
                    '1 pos MfgOrderID
                    '2 pos RunNo
                    Dim OrderRec As New ArrayList
                    OrderRec.Add(rH("MfgOrderID"))
                    OrderRec.Add(ir)
                    OrderRec.Add(Route.Route.RequiredQty)
                    OrderRec.Add(rV("DueDate"))
                    RunItem.Orders.Add(OrderRec, rH("MfgOrderID"))
                    Runs.Add(RunItem)
                End If

            Next
        Next
        'Первая фаза анализа Runs (групповых операций - ГО):
        '1) для каждой ГО устанавливаем признак ParentRun, который определяет ГО,с которой завершается действие текущей ГО
        'ГО завершается на той ГО, которая состоит казалось бы из тех же заказов, как и завершаемая,
        'но с номерами маршрутов от нас больше на единицу.
        For RunNo = 0 To Runs.Count - 1
            Dim RunItem1 As MfgRun
            RunItem1 = Runs.Item(RunNo)
            CommonRes.OnProgresFeedBack(Nothing, New ProgressFeedBackEventArgs(My.Resources.CustCommon.Phase2, Runs.Count, RunNo + 1))
            ' Only pairs where the second run sits later in the list are examined. A run becomes
            ' the continuation of an earlier run when one of its orders holds route index n+1 and
            ' the earlier run holds that order at index n.
            For RunNo2 As Integer = RunNo + 1 To Runs.Count - 1
                Dim RunItem2 As MfgRun
                RunItem2 = Runs(RunNo2)
                'Цикл проверки кадого маршрута (Route) одной ГО другой ГО
                Dim Orders1 As IEnumerator 'Перечисление заказов в ГО
                Dim rc As ArrayList
                Dim Comp1, RunNo1 As Integer 'код заказа, номер операции 
                Orders1 = RunItem1.Orders.Dictionary.Values.GetEnumerator
                While Orders1.MoveNext
                    rc = DirectCast(Orders1.Current, ArrayList)
                    ' Comp1 is Integer, so MfgOrderID must convert to a number or this line
                    ' throws.
                    Comp1 = rc(0)
                    RunNo1 = rc(1)
                    For Each rc2 As ArrayList In RunItem2.Orders.Dictionary.Values
                        If Comp1 = rc2(0) Then
                            If rc2(1) = RunNo1 + 1 Then
                                ' ParentRun is overwritten by every matching earlier run, so the
                                ' last match wins, while ChildRuns of each earlier run collects
                                ' every later run it links to.
                                RunItem2.ParentRun = RunItem1

                                ' Several orders can link the same pair of runs, and this check
                                ' keeps ChildRuns free of duplicates.
                                If Not RunItem1.ChildRuns.Contains(RunItem2) Then
                                    RunItem1.ChildRuns.Add(RunItem2)
                                End If
                            End If
                        End If
                    Next
                End While

            Next

        Next
        Return Runs
    End Function
    ''' <summary>
    ''' Функция формирует список групповых операций маршрутов из составных маршрутов заказо на производство,
    ''' объединяя заказы на производство с идентичными маршрутами
    ''' Результат формирования: список групповых операций с маршрутами.
    ''' Входные параметры: Orders - дек. ff'' qckj dfnbhsdyjq st hfcsdfz,'yjq DataSet'ov, представляющий заказ на производство.
    ''' Каждый такой DataSet содержит в себе список отобранных операций сортированный по порядку маршрута.
    ''' Каждая такая последовательность формирует составной маршрут.
    ''' colRoutes - коллекция, индексируищая списки составных маршрутов по номеру заказа.
    ''' 'Процесс формирования ГО проходит в 2 фазы:
    ''' В первой фазе  hfcsdfzo rfr готовится отсортированная посдледоватлеьность составных маршрутов согласно их очередности в заказах на производство,
    ''' сведение каждого составного маршрута вдинственную операцию с определением состава входов и выходов.
    ''' Далее формируется список ГО, каждая из которой опсывается диком, индексируемый кодами (в порядке возрастания) заказов на производство,
    ''' содержащий маршруты с одинаковыми входами и выходами.
    ''' Значениями словаря является ArrayList из кода заказа, номера состваного маршрута в пределах заказа, что нужено для определения того,
    ''' что следующий маршрут имеет стуктуру, наследующую предыдущий маршрут в предыдущей ГО.
    ''' Во второй фазе вычисления на основе составов ГО и последовательности составных маршрутов заказов на 
    ''' производство нужно уастановить связь ГО, определяя ГО, которая является
    ''' продолжением текущей и ГО, к которой присоединяется произведенный полупродукт или продукт текущей ГО.
    ''' 
    ''' </summary>
    Public Shared Function AnalyseOrders2(Orders As ArrayList, colRoutes As RKbaseDictionary, Optional Silent As Boolean = False) As List(Of MfgRun)
        Dim Runs As New List(Of MfgRun)
        Dim RunItem As MfgRun
        Dim Route As RouteListItem
        Dim Mrp As RouteList
        Dim RunNo As Integer
        'цикл по выбранным заказам, упорядоченных по сроку исполнения:
        '******************************************************************************** 
        'Фаза 1: формирование списка операций маршрутов
        '
        For Each rs As DataSet In Orders
            Dim rH As DataRow = rs.Tables("MfgOrder").Rows(0)
            Dim rV As DataRow = rs.Tables("VIEW").Rows(0)
            Mrp = New RouteList(colRoutes.Item(rH("MfgOrderID")))
            RunNo = RunNo + 1
            ' Silent suppresses both progress phases and changes nothing else.
            If Not Silent Then
                CommonRes.OnProgresFeedBack(Nothing, New ProgressFeedBackEventArgs(My.Resources.CustCommon.Phase1, Orders.Count, RunNo))
            End If

            Dim ir As Integer = 0
            'цикл по маршрутам, сформированных для каждого заказа: 
            'операции выбранных маршрутов уже упорядочены по порядку выполнения (Sequence)
            For Each Route In Mrp.Routes
                ir = ir + 1
                Dim Found As Boolean = False
                For Each RunItem In Runs
                Next
                '******************************************************************************** 
                '1) если не найдена, то добавляем найденный маршрут как новую групповую операцию
                '2) если найден, добавляем его сюда в горуппу
                'Добавляем в группу, если она пуста, а если она состоит из штучного продукта

                If (Not Found) Then
                    RunItem = New MfgRun
                    ' IsRoot is set only for an RKbaseDataSet whose Tag equals "IsRoot".
                    If TypeOf rs Is RKbaseDataSet Then
                        If DirectCast(rs, RKbaseDataSet).Tag = "IsRoot" Then RunItem.IsRoot = True
                    End If

                    RunItem.RouteItem = Route
                    RunItem.ComponentFinish = Route.Route.OutComponentID
                    RunItem.MfgType = Route.Route.Type
                    If Route.Route.Type = "M" And Route.Route.InComponents.Count > 0 Then
                        RunItem.ComponentBegin = Route.Route.InComponents(0)
                    End If
                    RunItem.RunNo = ir

                    '1 pos MfgOrderID
                    '2 pos RunNo в составном маршруте
                    '3 pos Qty Колич. произведенной продукции
                    '4 pos Due - срок исполнения заказа.
                    Dim OrderRec As New ArrayList
                    OrderRec.Add(rH("MfgOrderID"))
                    OrderRec.Add(ir)
                    OrderRec.Add(Route.Route.RequiredQty)
                    OrderRec.Add(rV("DueDate"))
                    RunItem.Orders.Add(OrderRec, rH("MfgOrderID"))
                    Runs.Add(RunItem)
                End If

            Next
        Next
        '-----------------------------------------
        'Первая фаза анализа Runs (групповых операций - ГО):
        '1) для каждой ГО устанавливаем признак ParentRun, который определяет ГО,с которой завершается действие текущей ГО
        'ГО завершается на той ГО, которая состоит казалось бы из тех же заказов, как и завершаемая,
        'но с номерами маршрутов от нас больше на единицу.
        For RunNo = 0 To Runs.Count - 1
            Dim RunItem1 As MfgRun
            RunItem1 = Runs.Item(RunNo)
            If Not Silent Then
                CommonRes.OnProgresFeedBack(Nothing, New ProgressFeedBackEventArgs(My.Resources.CustCommon.Phase2, Runs.Count, RunNo + 1))
            End If

            For RunNo2 As Integer = RunNo + 1 To Runs.Count - 1
                Dim RunItem2 As MfgRun
                RunItem2 = Runs(RunNo2)
                'Цикл проверки кадого маршрута (Route) одной ГО другой ГО
                Dim Orders1 As IEnumerator 'Перечисление заказов в ГО
                Dim rc As ArrayList
                Dim Comp1, RunNo1 As Integer 'код заказа, номер операции 
                Orders1 = RunItem1.Orders.Dictionary.Values.GetEnumerator
                While Orders1.MoveNext
                    rc = DirectCast(Orders1.Current, ArrayList)
                    Comp1 = rc(0)
                    RunNo1 = rc(1)
                    For Each rc2 As ArrayList In RunItem2.Orders.Dictionary.Values
                        If Comp1 = rc2(0) Then
                            If rc2(1) = RunNo1 + 1 Then
                                RunItem2.ParentRun = RunItem1

                                If Not RunItem1.ChildRuns.Contains(RunItem2) Then
                                    RunItem1.ChildRuns.Add(RunItem2)
                                End If
                            End If
                        End If
                    Next
                End While

            Next

        Next
        Return Runs
    End Function
    ''' <summary>
    ''' Routes match when they share OutComponentID and the first RouteOperationsDetails table has
    ''' the same OperationIDs in the same order. The same operations in another order count as
    ''' different.
    ''' </summary>
    Public Shared Function CompareRoute(rt1 As Route, rt2 As Route) As Boolean
        If (rt1.OutComponentID <> rt2.OutComponentID) Then Return False
        Dim tb1 As DataTable = rt1.RouteOperationsDetails(0)
        Dim tb2 As DataTable = rt2.RouteOperationsDetails(0)
        If tb1.Rows.Count <> tb2.Rows.Count Then Return False
        For i As Integer = 0 To tb1.Rows.Count - 1
            If tb1.Rows(i)("OperationID") <> tb2.Rows(i)("OperationID") Then Return False
        Next
        Return True
    End Function
    ''' <summary>
    ''' Сравнение составных маршрутов.
    ''' составные маршруты считаются одинаковыми, если у всех их составн элементов
    ''' вход и выход одинаковый (true);
    ''' Сравнение заканчивается, как только обнаруживается различие составных маршрутов.
    ''' </summary>
    ''' <param name="rt1"></param>
    ''' <param name="rt2"></param>
    Public Shared Function IsEqualRoute(rt1 As RouteListItem, rt2 As RouteListItem) As Boolean
        ' Both composite routes are walked backwards through PrevRoute in step, starting from the
        ' given items.
        Dim rt1_ As RouteListItem = rt1
        Dim rt2_ As RouteListItem = rt2
        Dim res As Boolean
        While (Not rt1_ Is Nothing AndAlso Not rt2_ Is Nothing)
            res = CompareRoute(rt1_.Route, rt2_.Route)
            If Not res Then Exit While
            rt1_ = rt1_.PrevRoute
            rt2_ = rt2_.PrevRoute
        End While
        ' Chains of different length are unequal. If both arguments are Nothing, res stays False
        ' and the result is False.
        If rt1_ Is Nothing Xor rt2_ Is Nothing Then Return False
        Return res
    End Function

    ''' <summary>
    ''' The link is set in both directions so the manager and the dataset refer to each other.
    ''' </summary>
    Public Shared Sub AttachDS(mgr As RKbaseDSManager, ds As RKbaseDataSet)
        mgr.DS = ds
        ds.ParentPageMgt = mgr
    End Sub

End Class
