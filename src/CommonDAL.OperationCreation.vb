' Builds a new, unsaved operation-detail record for a manufacturing lot from an operation
' definition. Component attributes and the lot's process quantity are loaded into one
' BaseFormulaCalc, which then works out scrap, setup, time, payable-time and Eod values. It also
' works out supplier price and term, material usage and expense rates, and instrument usage. All
' work runs on the global helper's connection and transaction. The formula calculator keeps the
' variables of the last material it was given, so they carry into the later material and
' instrument loops.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports RKbaseCommon
Imports RKbaseCommon.CommonRes


Public Partial Class CommonDAL


	''' <summary>
	''' Returns a manager holding one new OperationDetail row plus its material and instrument link
	''' rows. If the finish component or the operation definition is not found, Rows(0) throws
	''' before any record is created.
	''' </summary>
	Public Shared Function CreateNewOperDetl(dsMfgLot As RKbaseCommon.RKbaseDataSet, OrderNum As Integer, OperationID As Integer, RequiredQty As Integer, ProcessQty As Integer) As RKbaseDSManager

		Dim tblSupplier As DataTable = New DataTable
		Dim rsOperationDef As DataRow
		Dim tblRawMaterial As DataTable = New DataTable
		Dim tblInstrument As DataTable = New DataTable
		Dim tblMeasurmentInstruments As DataTable = New DataTable

		'
		' родительские атрибуты компонента технологии
		'

		Dim CompAttrList As DataTable = CommonDAL.GetCompAttributes(dsMfgLot.SafeGet("MfgLot", "ComponentFinish"), False)
		' The same finish component's attributes are loaded a second time for RootAttrData, so the
		' root and current attribute sets describe the same component here.
		Dim ComponentAttrList As DataTable = CommonDAL.GetCompAttributes(dsMfgLot.SafeGet("MfgLot", "ComponentFinish"), False)
		Dim Component As DataTable = CommonDAL.GetComponent(dsMfgLot.SafeGet("MfgLot", "ComponentFinish"), False)

		Dim nsCalc As BaseFormulaCalc
		nsCalc = New BaseFormulaCalc(MSSqlHelper.GlobalMSSqlHelper)
		nsCalc.AttrData = CompAttrList
		nsCalc.Value_LotAmount = ProcessQty
		nsCalc.Value_ComponentCode = dsMfgLot.SafeGet("MfgLot", "ComponentFinish")
		' The component's Type feeds type-dependent formulas, and it requires GetComponent to
		' return at least one row.
		nsCalc.Value_ComponentType = GetInt(Component.Rows(0)("Type"))
		nsCalc.RootAttrData = ComponentAttrList

		' Left joins keep the operation row even when a formula ID is null; the matching *_Formula
		' column is then DBNull.
		Dim sqlrez As String = "select o.*,f1.Text as Eod_Formula, f2.Text as TimeToProcess_Formula, " &
		 " f3.Text as TimeToSetup_Formula , f4.Text as SetupCount_Formula, f5.Text as TechnologicalScrap_Formula, f6.Text as PayableTime_Formula, f7.Text as Multiplication_Formula " &
		 "from OperationDef o " &
		 "left join FormulaDef f1 on o.Eod_FormulaID=f1.ID" &
		 " left join FormulaDef f2 on o.TimeToProcess_FormulaID=f2.ID" &
		 " left join FormulaDef f3 on o.TimeToSetup_FormulaID=f3.ID" &
		 " left join FormulaDef f4 on o.SetupCount_FormulaID=f4.ID" &
		 " left join FormulaDef f5 on o.TechnologicalScrap_FormulaID=f5.ID" &
		 " left join FormulaDef f6 on o.PayableTime_FormulaID=f6.ID" &
		 " left join FormulaDef f7 on o.Multiplication_FormulaID=f7.ID" &
		 " where o.OperationID=@PARAM0"
		' OperationID is passed as the value for @PARAM0.
		Dim tbl1 As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlrez, False, OperationID)
		rsOperationDef = tbl1.Rows(0)

		' Sharing the global connection and transaction keeps these reads and later saves inside
		' the caller's transaction.
		Dim dsOperDetl As RKbaseDSManager = New RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
		dsOperDetl.Init("Manufacturing", "OperDetail", New CommonCalcs)

		' AddNew is called only after LoadRecord has prepared the manager.
		dsOperDetl.LoadRecord(0, True)
		dsOperDetl.AddNew(True)


		dsOperDetl.DS.SafeSet(dsMfgLot.SafeGet("MfgLot", "MfgLotID"), "OperationDetail", "MfgLotID")
		' номер операции из справочника
		dsOperDetl.DS.SafeSet(OrderNum, "OperationDetail", "OrderNum")
		dsOperDetl.DS.SafeSet(OperationID, "OperationDetail", "OperationID")
		' кол-во требуемых для исполнения деталей
		dsOperDetl.DS.SafeSet(RequiredQty, "OperationDetail", "RequiredQty")
		' Кол-во операций
		dsOperDetl.DS.SafeSet(ProcessQty, "OperationDetail", "ProcessQty")

		' кол-во брака 
		dsOperDetl.DS.SafeSet(CalcValue(rsOperationDef("TechnologicalScrap"), rsOperationDef("TechnologicalScrap_Formula").ToString, nsCalc),
			"OperationDetail", "EstScrapQty")
		' количество переналадок
		dsOperDetl.DS.SafeSet(CalcValue(rsOperationDef("SetupCount"), rsOperationDef("SetupCount_Formula").ToString, nsCalc), "OperationDetail", "EstSetupQty")

		' кол-во деталей для ОТК
		dsOperDetl.DS.SafeSet(rsOperationDef("OTK_Count"), "OperationDetail", "EstQCQty")

		' Uses the server's clock rather than the client's for the creation time.
		dsOperDetl.DS.SafeSet(GetServerDate(), "OperationDetail", "CreatedOn")
		dsOperDetl.DS.SafeSet(CurrentUser.EmployeeID, "OperationDetail", "CreatedBy")

		' время на переналадку 
		dsOperDetl.DS.SafeSet(CalcValue(rsOperationDef("TimeToSetup"),
													 rsOperationDef("TimeToSetup_Formula").ToString, nsCalc), "OperationDetail", "EstSetupMin")

		' Время на обработку   минут  на ОСВ 1шт  
		dsOperDetl.DS.SafeSet(CalcValue(rsOperationDef("TimeToProcess"),
																		 rsOperationDef("TimeToProcess_Formula").ToString, nsCalc), "OperationDetail", "TimeToProcPc")

		' время на проверку продукции ОТК на 1 шт.
		dsOperDetl.DS.SafeSet(rsOperationDef("OTK_time"), "OperationDetail", "TimeToQCPc")

		' This copies the TimeToProcPc value set a few lines above, so this branch must stay after
		' that assignment.
		If GetBool(rsOperationDef("UseProcessAsPayableTime")) Then
			dsOperDetl.DS.SafeSet(dsOperDetl.DS.SafeGet("OperationDetail", "TimeToProcPc"), "OperationDetail", "TimeToPayPc")
		Else
			dsOperDetl.DS.SafeSet(CalcValue(rsOperationDef("PayableTime"),
																			 rsOperationDef("PayableTime_Formula"), nsCalc), "OperationDetail", "TimeToPayPc")
		End If

		' Eod is never stored below 1: a computed 0.4 or 0 becomes 1, while 3 stays 3.
		Dim EodValue = CalcValue(rsOperationDef("Eod"), rsOperationDef("Eod_Formula").ToString, nsCalc)
		If EodValue >= 1 Then
			dsOperDetl.DS.SafeSet(EodValue, "OperationDetail", "Eod")
		Else
			dsOperDetl.DS.SafeSet(1, "OperationDetail", "Eod")
		End If

		' RouteType comes from the lot dataset's OperationDetail table, not from its MfgLot table.
		dsOperDetl.DS.SafeSet(dsMfgLot.SafeGet("OperationDetail", "RouteType"), "OperationDetail", "RouteType")


		' MultValue is only written when the definition's Multiplication exceeds 1; a value of 1
		' or null leaves the column at its default.
		If GetInt(rsOperationDef("Multiplication")) > 1 Then
			dsOperDetl.DS.SafeSet(rsOperationDef("Multiplication"), "OperationDetail", "MultValue")
		End If


		' For cooperation operations, a supplier's missing Price or Term is filled from its
		' formula, evaluated with the component and lot values only. A stored value is kept as is.
		If GetBool(rsOperationDef("IsCoop")) Then
			GetOperationSuppliers(tblSupplier, OperationID)
			For Each row1 As DataRow In tblSupplier.Rows
				If (row1.IsNull("Price") AndAlso Not row1.IsNull("Price_FormulaID")) Then
					row1("Price") = nsCalc.EvaluateDouble(GetFormula(row1("Price_FormulaID"), False).Rows(0)("Text").ToString)
				End If
				If (row1.IsNull("Term") AndAlso Not row1.IsNull("Term_FormulaID")) Then
					row1("Term") = nsCalc.EvaluateDouble(GetFormula(row1("Term_FormulaID"), False).Rows(0)("Text").ToString)
				End If
			Next

			' Only the first supplier row, in the order GetOperationSuppliers returns them,
			' becomes the estimated supplier, unit price and delivery days.
			If tblSupplier.Rows.Count > 0 Then
				dsOperDetl.DS.SafeSet(tblSupplier.Rows(0)("SupplierID"), "OperationDetail", "EstSupplierID")
				dsOperDetl.DS.SafeSet(tblSupplier.Rows(0)("Price"), "OperationDetail", "UnitPrice")
				dsOperDetl.DS.SafeSet(tblSupplier.Rows(0)("Term"), "OperationDetail", "DeliveryDays")
			End If
		End If

		'
		' Сырье
		'
		GetOperRawMaterials(tblRawMaterial, OperationID, False)
		' The added Use column holds each row's inclusion decision, so later steps can check it.
		tblRawMaterial.Columns.Add("Use", GetType(Boolean))

		' Each material's values are pushed into nsCalc before its formulas run, so usage and rate
		' formulas see that material. If a row lacks BarRemnant, the previous value stays in the
		' calculator.
		For Each row1 As DataRow In tblRawMaterial.Rows
			nsCalc.Value_MaterialID = row1("MaterialCode").ToString
			nsCalc.Value_Density = GetDbl(row1("Density"))
			nsCalc.Value_MaterialDimensions = row1("Density").ToString
			nsCalc.Value_MaterialUnitWeight = GetDbl(row1("UnitWeight"))
			nsCalc.Value_MaterialUnitCode = row1("UnitCode").ToString

			If row1.Table.Columns.Contains("BarRemnant") Then
				nsCalc.Value_WorkUnitGroupBarRemnant = GetDbl(row1("BarRemnant"))
			End If


			' A row is used when it has no usage formula ID, or when its usage formula evaluates
			' to true.
			If (row1.IsNull("ComponentUse_FormulaID") OrElse nsCalc.EvaluateBool(row1("ComponentUse_Formula").ToString)) Then 'Не задана формула использования 
				row1("Use") = True
			Else
				row1("Use") = False
			End If

			If (row1.IsNull("CompCount") AndAlso Not row1.IsNull("CompCount_Formula")) Then
				row1("CompCount") = nsCalc.EvaluateDouble(row1("CompCount_Formula").ToString)
			End If

			' A stored ExpenseRate wins; the formula is evaluated only when the rate is null and a
			' formula exists.
			If (row1.IsNull("ExpenseRate") AndAlso Not row1.IsNull("ExpenseRate_Formula")) Then
				row1("ExpenseRate") = nsCalc.EvaluateDouble(row1("ExpenseRate_Formula").ToString)
			End If

			If GetBool(row1("Use")) Then
				' From here rsOperationDef is reused for each new link row, since the definition
				' row has no more reads below.
				rsOperationDef = dsOperDetl.DS.Tables("OperationDetailToMatl").NewRow
				rsOperationDef("MaterialCode") = row1("MaterialCode")
				rsOperationDef("AlternateToMaterialCode") = row1("AlternateToMaterialCode")
				' IsBasic marks raw materials as True here; the accessory-material loop below
				' writes False into the same link table.
				rsOperationDef("IsBasic") = True
				rsOperationDef("ExpenseRate") = row1("ExpenseRate")
				dsOperDetl.DS.Tables("OperationDetailToMatl").Rows.Add(rsOperationDef)
			End If
		Next

		' Clear drops the rows but keeps the columns, including Use, so the accessory loop can
		' write Use without adding it again.
		tblRawMaterial.Clear()

		'
		' Доп материалы
		'
		GetOperAccMaterials(tblRawMaterial, OperationID, False)
		' Same evaluation as the raw-material loop, and it overwrites the calculator's material
		' values row by row.
		For Each row1 As DataRow In tblRawMaterial.Rows
			nsCalc.Value_MaterialID = row1("MaterialCode").ToString
			nsCalc.Value_Density = GetDbl(row1("Density"))
			nsCalc.Value_MaterialDimensions = row1("Density").ToString
			nsCalc.Value_MaterialUnitWeight = GetDbl(row1("UnitWeight"))
			nsCalc.Value_MaterialUnitCode = row1("UnitCode").ToString

			If row1.Table.Columns.Contains("BarRemnant") Then
				nsCalc.Value_WorkUnitGroupBarRemnant = GetDbl(row1("BarRemnant"))
			End If


			If (row1.IsNull("ComponentUse_FormulaID") OrElse nsCalc.EvaluateBool(row1("ComponentUse_Formula").ToString)) Then 'Не задана формула использования 
				row1("Use") = True
			Else
				row1("Use") = False
			End If


			If (row1.IsNull("CompCount") AndAlso Not row1.IsNull("CompCount_Formula")) Then
				row1("CompCount") = nsCalc.EvaluateDouble(row1("CompCount_Formula").ToString)
			End If

			If (row1.IsNull("ExpenseRate") AndAlso Not row1.IsNull("ExpenseRate_Formula")) Then
				row1("ExpenseRate") = nsCalc.EvaluateDouble(row1("ExpenseRate_Formula").ToString)
			End If

			If GetBool(row1("Use")) Then
				rsOperationDef = dsOperDetl.DS.Tables("OperationDetailToMatl").NewRow
				rsOperationDef("MaterialCode") = row1("MaterialCode")
				rsOperationDef("AlternateToMaterialCode") = row1("AlternateToMaterialCode")
				rsOperationDef("IsBasic") = False
				rsOperationDef("ExpenseRate") = row1("ExpenseRate")
				dsOperDetl.DS.Tables("OperationDetailToMatl").Rows.Add(rsOperationDef)
			End If
		Next

		'
		' Инструмент 
		' 

		GetOperInstruments(tblInstrument, OperationID, False)
		tblInstrument.Columns.Add("Use", GetType(Boolean))

		For Each row1 As DataRow In tblInstrument.Rows

			' Instrument usage formulas run with whatever material values the last material row
			' left in nsCalc.
			If (row1.IsNull("InstrumentUse_FormulaID") OrElse nsCalc.EvaluateBool(row1("InstrumentUse_Formula").ToString)) Then
				row1("Use") = True
			Else
				row1("Use") = False
			End If

			If GetBool(row1("Use")) Then
				rsOperationDef = dsOperDetl.DS.Tables("OperationDetailToInst").NewRow
				rsOperationDef("InstrumentID") = row1("InstrumentID")
				dsOperDetl.DS.Tables("OperationDetailToInst").Rows.Add(rsOperationDef)
			End If
		Next

		'
		' Измерительный Инструмент
		'
		GetOperationMeasurmentInstruments(tblMeasurmentInstruments, OperationID, False)
		tblMeasurmentInstruments.Columns.Add("Use", GetType(Boolean))

		For Each row1 As DataRow In tblMeasurmentInstruments.Rows

			' Measuring instruments follow the same rule as tools: no usage formula ID, or a
			' formula result of true, means the instrument is linked.
			If (row1.IsNull("MeasurmentInstrumentUse_FormulaID") OrElse nsCalc.EvaluateBool(row1("MeasurmentInstrumentUse_Formula").ToString)) Then
				row1("Use") = True
			Else
				row1("Use") = False
			End If

			If GetBool(row1("Use")) Then
				rsOperationDef = dsOperDetl.DS.Tables("OperationDetailToMInst").NewRow
				rsOperationDef("MeasurementInstrumentID") = row1("MesurmentInstrumentID")
				dsOperDetl.DS.Tables("OperationDetailToMInst").Rows.Add(rsOperationDef)
			End If
		Next

		' Nothing is saved here; the caller must persist the manager within the shared
		' transaction.
		Return dsOperDetl
	End Function

End Class
