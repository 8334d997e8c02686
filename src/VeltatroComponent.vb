Imports System.Reflection
Imports RKbaseCommon
Imports RKbaseCommon.MSSqlHelper

''' <summary>
''' Holds one pipe-separated specification parsed into typed properties and turns it into a database
''' component with its structure rows, a production-comment attribute and a route. The constructor
''' must run first. GetComponentID then reads the properties, partly by building property names at
''' run time, so renaming Components, Qty or Phase properties breaks it silently.
''' </summary>
Public Class VeltatroComponent

#Region "ÏÎËß"
    ''' <summary>
    ''' Not taken from the specification: the constructor sets it from its first argument. It drives
    ''' the ClassCounter series, the component and route folder names and the scope of the
    ''' duplicate-hash check.
    ''' </summary>
    Public Property ClassID As String

    ''' <summary>
    ''' Never below 1 after construction. Every QtyNN is divided by it in GetComponentID to get the
    ''' per-unit quantity of a child.
    ''' </summary>
    Public Property Qty As Double

    ''' <summary>
    ''' The first attribute argument is the zero-based field index in the specification split on
    ''' "|", and the third is the type the constructor converts to. Across the declarations the
    ''' fifth argument equals the previous fifth plus the previous fourth, for example 0 + 50 = 50
    ''' and 50 + 50 = 100. Inserting a field means shifting every later index and fifth argument.
    ''' </summary>
    <VeltatroComponentAttribute(0, NameOf(Description), GetType(String), 50, 0,, "26.1")>
    Public Property Description As String

    <VeltatroComponentAttribute(1, NameOf(Production_comment), GetType(String), 50, 50,, "26.2")>
    Public Property Production_comment As String

    <VeltatroComponentAttribute(2, NameOf(Customization), GetType(String), 50, 100,, "26.3")>
    Public Property Customization As String

    <VeltatroComponentAttribute(3, NameOf(Barcode), GetType(String), 13, 150,, "26.4")>
    Public Property Barcode As String

    <VeltatroComponentAttribute(4, NameOf(Customer_ref), GetType(String), 12, 163,, "26.5")>
    Public Property Customer_ref As String

    <VeltatroComponentAttribute(5, NameOf(Label_comment1), GetType(String), 30, 175,, "26.6")>
    Public Property Label_comment1 As String

    <VeltatroComponentAttribute(6, NameOf(Label_comment2), GetType(String), 30, 205,, "26.7")>
    Public Property Label_comment2 As String

    <VeltatroComponentAttribute(7, NameOf(Label_comment3), GetType(String), 30, 235,, "26.8")>
    Public Property Label_comment3 As String

    <VeltatroComponentAttribute(8, NameOf(Label_comment4), GetType(String), 30, 265,, "26.9")>
    Public Property Label_comment4 As String

    <VeltatroComponentAttribute(9, NameOf(Label_comment5), GetType(String), 30, 295,, "26.10")>
    Public Property Label_comment5 As String

    ''' <summary>
    ''' Components1 to Components24 are read in GetComponentID by the name "Components" plus an
    ''' unpadded number. The first blank one ends the list, so later non-blank ones are ignored.
    ''' </summary>
    <VeltatroComponentAttribute(10, NameOf(Components1), GetType(String), 15, 325, "All components for assembly the article", "26.11")>
    Public Property Components1 As String

    <VeltatroComponentAttribute(11, NameOf(Components2), GetType(String), 15, 340, "All components for assembly the article", "26.12")>
    Public Property Components2 As String

    <VeltatroComponentAttribute(12, NameOf(Components3), GetType(String), 15, 355, "All components for assembly the article", "26.13")>
    Public Property Components3 As String

    <VeltatroComponentAttribute(13, NameOf(Components4), GetType(String), 15, 370, "All components for assembly the article", "26.14")>
    Public Property Components4 As String

    <VeltatroComponentAttribute(14, NameOf(Components5), GetType(String), 15, 385, "All components for assembly the article", "26.15")>
    Public Property Components5 As String

    <VeltatroComponentAttribute(15, NameOf(Components6), GetType(String), 15, 400, "All components for assembly the article", "26.16")>
    Public Property Components6 As String

    <VeltatroComponentAttribute(16, NameOf(Components7), GetType(String), 15, 415, "All components for assembly the article", "26.17")>
    Public Property Components7 As String

    <VeltatroComponentAttribute(17, NameOf(Components8), GetType(String), 15, 430, "All components for assembly the article", "26.18")>
    Public Property Components8 As String

    <VeltatroComponentAttribute(18, NameOf(Components9), GetType(String), 15, 445, "All components for assembly the article", "26.19")>
    Public Property Components9 As String

    <VeltatroComponentAttribute(19, NameOf(Components10), GetType(String), 15, 460, "All components for assembly the article", "26.20")>
    Public Property Components10 As String

    <VeltatroComponentAttribute(20, NameOf(Components11), GetType(String), 15, 475, "All components for assembly the article", "26.21")>
    Public Property Components11 As String

    <VeltatroComponentAttribute(21, NameOf(Components12), GetType(String), 15, 490, "All components for assembly the article", "26.22")>
    Public Property Components12 As String

    <VeltatroComponentAttribute(22, NameOf(Components13), GetType(String), 15, 505, "All components for assembly the article", "26.23")>
    Public Property Components13 As String

    <VeltatroComponentAttribute(23, NameOf(Components14), GetType(String), 15, 520, "All components for assembly the article", "26.24")>
    Public Property Components14 As String

    <VeltatroComponentAttribute(24, NameOf(Components15), GetType(String), 15, 535, "All components for assembly the article", "26.25")>
    Public Property Components15 As String

    <VeltatroComponentAttribute(25, NameOf(Components16), GetType(String), 15, 550, "All components for assembly the article", "26.26")>
    Public Property Components16 As String

    <VeltatroComponentAttribute(26, NameOf(Components17), GetType(String), 15, 565, "All components for assembly the article", "26.27")>
    Public Property Components17 As String

    <VeltatroComponentAttribute(27, NameOf(Components18), GetType(String), 15, 580, "All components for assembly the article", "26.28")>
    Public Property Components18 As String

    <VeltatroComponentAttribute(28, NameOf(Components19), GetType(String), 15, 595, "All components for assembly the article", "26.29")>
    Public Property Components19 As String

    <VeltatroComponentAttribute(29, NameOf(Components20), GetType(String), 15, 610, "All components for assembly the article", "26.30")>
    Public Property Components20 As String

    <VeltatroComponentAttribute(30, NameOf(Components21), GetType(String), 15, 625, "All components for assembly the article", "26.31")>
    Public Property Components21 As String

    <VeltatroComponentAttribute(31, NameOf(Components22), GetType(String), 15, 640, "All components for assembly the article", "26.32")>
    Public Property Components22 As String

    <VeltatroComponentAttribute(32, NameOf(Components23), GetType(String), 15, 655, "All components for assembly the article", "26.33")>
    Public Property Components23 As String

    <VeltatroComponentAttribute(33, NameOf(Components24), GetType(String), 15, 670, "All components for assembly the article", "26.34")>
    Public Property Components24 As String

    <VeltatroComponentAttribute(34, NameOf(Qty01), GetType(Double), 11, 685, "Format (8 integer 3 decimal whit '.' separation 100.02", "26.35")>
    Public Property Qty01 As Double

    <VeltatroComponentAttribute(35, NameOf(Qty02), GetType(Double), 11, 696,, "26.36")>
    Public Property Qty02 As Double

    <VeltatroComponentAttribute(36, NameOf(Qty03), GetType(Double), 11, 707,, "26.37")>
    Public Property Qty03 As Double

    <VeltatroComponentAttribute(37, NameOf(Qty04), GetType(Double), 11, 718,, "26.38")>
    Public Property Qty04 As Double

    <VeltatroComponentAttribute(38, NameOf(Qty05), GetType(Double), 11, 729,, "26.39")>
    Public Property Qty05 As Double

    <VeltatroComponentAttribute(39, NameOf(Qty06), GetType(Double), 11, 740,, "26.40")>
    Public Property Qty06 As Double

    <VeltatroComponentAttribute(40, NameOf(Qty07), GetType(Double), 11, 751,, "26.41")>
    Public Property Qty07 As Double

    <VeltatroComponentAttribute(41, NameOf(Qty08), GetType(Double), 11, 762,, "26.42")>
    Public Property Qty08 As Double

    <VeltatroComponentAttribute(42, NameOf(Qty09), GetType(Double), 11, 773,, "26.43")>
    Public Property Qty09 As Double

    <VeltatroComponentAttribute(43, NameOf(Qty10), GetType(Double), 11, 784,, "26.44")>
    Public Property Qty10 As Double

    <VeltatroComponentAttribute(44, NameOf(Qty11), GetType(Double), 11, 795,, "26.45")>
    Public Property Qty11 As Double

    <VeltatroComponentAttribute(45, NameOf(Qty12), GetType(Double), 11, 806,, "26.46")>
    Public Property Qty12 As Double

    <VeltatroComponentAttribute(46, NameOf(Qty13), GetType(Double), 11, 817,, "26.47")>
    Public Property Qty13 As Double

    <VeltatroComponentAttribute(47, NameOf(Qty14), GetType(Double), 11, 828,, "26.48")>
    Public Property Qty14 As Double

    <VeltatroComponentAttribute(48, NameOf(Qty15), GetType(Double), 11, 839,, "26.49")>
    Public Property Qty15 As Double

    <VeltatroComponentAttribute(49, NameOf(Qty16), GetType(Double), 11, 850,, "26.50")>
    Public Property Qty16 As Double

    <VeltatroComponentAttribute(50, NameOf(Qty17), GetType(Double), 11, 861,, "26.51")>
    Public Property Qty17 As Double

    <VeltatroComponentAttribute(51, NameOf(Qty18), GetType(Double), 11, 872,, "26.52")>
    Public Property Qty18 As Double

    <VeltatroComponentAttribute(52, NameOf(Qty19), GetType(Double), 11, 883,, "26.53")>
    Public Property Qty19 As Double

    <VeltatroComponentAttribute(53, NameOf(Qty20), GetType(Double), 11, 894,, "26.54")>
    Public Property Qty20 As Double

    <VeltatroComponentAttribute(54, NameOf(Qty21), GetType(Double), 11, 905,, "26.55")>
    Public Property Qty21 As Double

    <VeltatroComponentAttribute(55, NameOf(Qty22), GetType(Double), 11, 916,, "26.56")>
    Public Property Qty22 As Double

    <VeltatroComponentAttribute(56, NameOf(Qty23), GetType(Double), 11, 927,, "26.57")>
    Public Property Qty23 As Double

    <VeltatroComponentAttribute(57, NameOf(Qty24), GetType(Double), 11, 938,, "26.58")>
    Public Property Qty24 As Double

    ''' <summary>
    ''' Filled from the specification by the constructor but not read anywhere else in this class.
    ''' </summary>
    <VeltatroComponentAttribute(58, NameOf(unit01), GetType(String), 2, 949,, "26.59")>
    Public Property unit01 As String

    <VeltatroComponentAttribute(59, NameOf(unit02), GetType(String), 2, 951,, "26.60")>
    Public Property unit02 As String

    <VeltatroComponentAttribute(60, NameOf(unit03), GetType(String), 2, 953,, "26.61")>
    Public Property unit03 As String

    <VeltatroComponentAttribute(61, NameOf(unit04), GetType(String), 2, 955,, "26.62")>
    Public Property unit04 As String

    <VeltatroComponentAttribute(62, NameOf(unit05), GetType(String), 2, 957,, "26.63")>
    Public Property unit05 As String

    <VeltatroComponentAttribute(63, NameOf(unit06), GetType(String), 2, 959,, "26.64")>
    Public Property unit06 As String

    <VeltatroComponentAttribute(64, NameOf(unit07), GetType(String), 2, 961,, "26.65")>
    Public Property unit07 As String

    <VeltatroComponentAttribute(65, NameOf(unit08), GetType(String), 2, 963,, "26.66")>
    Public Property unit08 As String

    <VeltatroComponentAttribute(66, NameOf(unit09), GetType(String), 2, 965,, "26.67")>
    Public Property unit09 As String

    <VeltatroComponentAttribute(67, NameOf(unit10), GetType(String), 2, 967,, "26.68")>
    Public Property unit10 As String

    <VeltatroComponentAttribute(68, NameOf(unit11), GetType(String), 2, 969,, "26.69")>
    Public Property unit11 As String

    <VeltatroComponentAttribute(69, NameOf(unit12), GetType(String), 2, 971,, "26.70")>
    Public Property unit12 As String

    <VeltatroComponentAttribute(70, NameOf(unit13), GetType(String), 2, 973,, "26.71")>
    Public Property unit13 As String

    <VeltatroComponentAttribute(71, NameOf(unit14), GetType(String), 2, 975,, "26.72")>
    Public Property unit14 As String

    <VeltatroComponentAttribute(72, NameOf(unit15), GetType(String), 2, 977,, "26.73")>
    Public Property unit15 As String

    <VeltatroComponentAttribute(73, NameOf(unit16), GetType(String), 2, 979,, "26.74")>
    Public Property unit16 As String

    <VeltatroComponentAttribute(74, NameOf(unit17), GetType(String), 2, 981,, "26.75")>
    Public Property unit17 As String

    <VeltatroComponentAttribute(75, NameOf(unit18), GetType(String), 2, 983,, "26.76")>
    Public Property unit18 As String

    <VeltatroComponentAttribute(76, NameOf(unit19), GetType(String), 2, 985,, "26.77")>
    Public Property unit19 As String

    <VeltatroComponentAttribute(77, NameOf(unit20), GetType(String), 2, 987,, "26.78")>
    Public Property unit20 As String

    <VeltatroComponentAttribute(78, NameOf(unit21), GetType(String), 2, 989,, "26.79")>
    Public Property unit21 As String

    <VeltatroComponentAttribute(79, NameOf(unit22), GetType(String), 2, 991,, "26.80")>
    Public Property unit22 As String

    <VeltatroComponentAttribute(80, NameOf(unit23), GetType(String), 2, 993,, "26.81")>
    Public Property unit23 As String

    <VeltatroComponentAttribute(81, NameOf(unit24), GetType(String), 2, 995,, "26.82")>
    Public Property unit24 As String

    ''' <summary>
    ''' Each non-blank Phase value is matched against OperationDef.LION_Route in FillOperationsList.
    ''' Phase01 to Phase06 are passed in that order, and on equal operation numbers that order
    ''' decides the route order.
    ''' </summary>
    <VeltatroComponentAttribute(82, NameOf(Phase01), GetType(String), 5, 997, "Workplace code", "26.83")>
    Public Property Phase01 As String

    <VeltatroComponentAttribute(83, NameOf(Phase02), GetType(String), 5, 1002, "Workplace code", "26.84")>
    Public Property Phase02 As String

    <VeltatroComponentAttribute(84, NameOf(Phase03), GetType(String), 5, 1007, "Workplace code", "26.85")>
    Public Property Phase03 As String

    <VeltatroComponentAttribute(85, NameOf(Phase04), GetType(String), 5, 1012, "Workplace code", "26.86")>
    Public Property Phase04 As String

    <VeltatroComponentAttribute(86, NameOf(Phase05), GetType(String), 5, 1017, "Workplace code", "26.87")>
    Public Property Phase05 As String

    <VeltatroComponentAttribute(87, NameOf(Phase06), GetType(String), 5, 1022, "Workplace code", "26.88")>
    Public Property Phase06 As String

    ''' <summary>
    ''' Loaded by the constructor only; GetComponentID and CreateRoute never read these
    ''' descriptions.
    ''' </summary>
    <VeltatroComponentAttribute(88, NameOf(Description01), GetType(String), 30, 1027,, "26.89")>
    Public Property Description01 As String

    <VeltatroComponentAttribute(89, NameOf(Description02), GetType(String), 30, 1057,, "26.90")>
    Public Property Description02 As String

    <VeltatroComponentAttribute(90, NameOf(Description03), GetType(String), 30, 1087,, "26.91")>
    Public Property Description03 As String

    <VeltatroComponentAttribute(91, NameOf(Description04), GetType(String), 30, 1117,, "26.92")>
    Public Property Description04 As String

    <VeltatroComponentAttribute(92, NameOf(Description05), GetType(String), 30, 1147,, "26.93")>
    Public Property Description05 As String

    <VeltatroComponentAttribute(93, NameOf(Description06), GetType(String), 30, 1177,, "26.94")>
    Public Property Description06 As String

    <VeltatroComponentAttribute(94, NameOf(Working_time01), GetType(Double), 5, 1207, "Format (3 integer 2 decimal whit separation 100.02", "26.95")>
    Public Property Working_time01 As Double

    <VeltatroComponentAttribute(95, NameOf(Working_time02), GetType(Double), 5, 1212,, "26.96")>
    Public Property Working_time02 As Double

    <VeltatroComponentAttribute(96, NameOf(Working_time03), GetType(Double), 5, 1217,, "26.97")>
    Public Property Working_time03 As Double

    <VeltatroComponentAttribute(97, NameOf(Working_time04), GetType(Double), 5, 1222,, "26.98")>
    Public Property Working_time04 As Double

    <VeltatroComponentAttribute(98, NameOf(Working_time05), GetType(Double), 5, 1227,, "26.99")>
    Public Property Working_time05 As Double

    <VeltatroComponentAttribute(99, NameOf(Working_time06), GetType(Double), 5, 1232,, "26.100")>
    Public Property Working_time06 As Double

    ''' <summary>
    ''' The name given in the attribute ("Unit01") differs from the property name. The constructor
    ''' assigns through the PropertyInfo and reads only Index and Type, so that string plays no part
    ''' in parsing here.
    ''' </summary>
    <VeltatroComponentAttribute(100, "Unit01", GetType(String), 1, 1237,, "26.101")>
    Public Property mUnit01 As String

    <VeltatroComponentAttribute(101, "Unit02", GetType(String), 1, 1238,, "26.102")>
    Public Property mUnit02 As String

    <VeltatroComponentAttribute(102, "Unit03", GetType(String), 1, 1239,, "26.103")>
    Public Property mUnit03 As String

    <VeltatroComponentAttribute(103, "Unit04", GetType(String), 1, 1240,, "26.104")>
    Public Property mUnit04 As String

    <VeltatroComponentAttribute(104, "Unit05", GetType(String), 1, 1241,, "26.105")>
    Public Property mUnit05 As String

    <VeltatroComponentAttribute(105, "Unit06", GetType(String), 1, 1242,, "26.106")>
    Public Property mUnit06 As String

    ''' <summary>
    ''' Highest index, 106. A specification needs at least 107 "|"-separated fields, or
    ''' data(attr.Index) throws IndexOutOfRangeException and no object is built.
    ''' </summary>
    <VeltatroComponentAttribute(106, NameOf(Filled), GetType(String), 107, 1243,, "26.107")>
    Public Property Filled As String

#End Region

#Region "ÆÈÂÎÅ ÑÂÎÉÑÒÂÀ"
    ''' <summary>
    ''' Fills every attributed property from the specification, then sets ClassID and Qty. String
    ''' fields are stored exactly as split, untrimmed; trimming happens later where they are used.
    ''' </summary>
    Public Sub New(componentClassID As String, baseQty As Double, specification As String)
        Dim data = specification.Split("|"c)
        ' Only properties carrying VeltatroComponentAttribute are filled, which leaves out ClassID
        ' and Qty. The False argument ignores inherited attributes.
        Dim props = GetType(VeltatroComponent).GetProperties().Where(Function(p) p.IsDefined(GetType(VeltatroComponentAttribute), False))
        For Each prop As PropertyInfo In props
            Dim attr As VeltatroComponentAttribute = prop.GetCustomAttributes(GetType(VeltatroComponentAttribute), False).FirstOrDefault()
            If attr IsNot Nothing Then
                ' Properties whose attribute names any type other than String or Double are left
                ' at their default values.
                If attr.Type Is GetType(String) Then
                    prop.SetValue(Me, data(attr.Index), Nothing)
                ElseIf attr.Type Is GetType(Double) Then
                    prop.SetValue(Me, ToDouble(data(attr.Index)), Nothing)
                End If
            End If
        Next

        ClassID = componentClassID

        ' Clamps the divisor so quantities are never divided by zero or a fraction. A baseQty of
        ' 0.5 or 0 gives Qty 1, and 4 gives 4.
        If baseQty <= 1 Then Qty = 1 Else Qty = baseQty
    End Sub

    ''' <summary>
    ''' Parses with "." as the decimal mark, independent of the thread culture. Every space is
    ''' removed first, so "1 000.5" becomes 1000.5. A blank value returns 0, and an unparsable value
    ''' is rethrown as FormatException with the cleaned text and the original error as inner
    ''' exception.
    ''' </summary>
    Private Function ToDouble(data As String) As Double
        Dim nfi As New Globalization.NumberFormatInfo
        nfi.NumberDecimalSeparator = "."
        nfi.PercentDecimalSeparator = "."
        nfi.CurrencyDecimalSeparator = "."
        data = data.Trim
        data = data.Replace(" ", "")
        If String.IsNullOrEmpty(data) Then
            Return 0
        Else
            Try
                Return Convert.ToDouble(data, nfi)
            Catch ex As Exception
                Throw New FormatException(String.Format("Invalid numeric value '{0}' in specification", data), ex)
            End Try
        End If
    End Function
#End Region

#Region "Функции заполнения компонент"

    ''' <summary>
    ''' Вставка компонента
    ''' </summary>
    Public Function GetComponentID() As String
        ' Builds a new component row, up to 24 structure rows and one LION_PRCOM attribute row,
        ' and hashes their content. If a component of the same ClassID already has that hash,
        ' everything is rolled back and its ID is returned. Otherwise the rows and a route are
        ' written and committed in one transaction and the new ID is returned. Any failure rolls
        ' back and rethrows.
        Dim bomHash = String.Empty, prodComment = String.Empty
        Dim idDT As DataTable
        Dim ID As String
        Dim ConcreteQty As Double

        ' The hash is taken over the UTF-16 bytes of bomHash. Changing the encoding, the text
        ' layout or the number formatting stops new hashes from matching stored CompHash values,
        ' so duplicates would no longer be found.
        Dim sha As New System.Security.Cryptography.SHA1Managed()
        Dim ue As New System.Text.UnicodeEncoding()

        ' Only the group separator is set. The default ToString used below inserts no group
        ' separators and keeps the invariant "." as decimal mark, so the hash text does not depend
        ' on the machine culture.
        Dim nfi2 As New System.Globalization.NumberFormatInfo
        nfi2.NumberGroupSeparator = "."

        Try
            ' Begun before GetComponentFolderID runs, so a folder that method creates is also
            ' undone when a duplicate is found or an error occurs.
            GlobalMSSqlHelper.BeginTransaction()

            Dim dtComponent As New DataTable("Component")
            Dim dtCompStructure As New DataTable("ComponentStructure")
            Dim dtCompAttr As New DataTable("ComponentAttr")
            Dim dtBritetecSwap As DataTable
            Dim drNewComponent, drNewStruct, drNewAttr As DataRow
            Dim drSwap() As DataRow
            Dim dsUpdate As New DataSet("Data")

            ' FillSchema only gives the empty tables their columns; new rows are added and sent
            ' with Update later.
            GlobalMSSqlHelper.FillSchema(dtComponent, "select * from Component")
            GlobalMSSqlHelper.FillSchema(dtCompStructure, "select * from ComponentStructure")
            GlobalMSSqlHelper.FillSchema(dtCompAttr, "select * from ComponentAttr")
            ' The whole swap table is loaded once and searched in memory for each child instead of
            ' querying per child.
            dtBritetecSwap = GlobalMSSqlHelper.LoadDataTable("SELECT * FROM BritetecSwap")

            dsUpdate.Tables.Add(dtComponent)
            dsUpdate.Tables.Add(dtCompStructure)

            drNewComponent = dtComponent.NewRow
            drNewComponent("ClassID") = ClassID
            ' Next counter in this class. For example, with a current maximum of 7 and ClassID
            ' "ABC", the counter becomes 8 and the ID "ABC.8".
            drNewComponent("ClassCounter") = CommonRes.GetInt(GlobalMSSqlHelper.ExecuteScalar("select max(ClassCounter) from Component where ClassID=@PARAM0", ClassID)) + 1
            drNewComponent("ID") = ClassID & "." & drNewComponent("ClassCounter")
            drNewComponent("Type") = 2
            drNewComponent("Status") = 0 'Активный компонент
            drNewComponent("FolderID") = GetComponentFolderID()
            drNewComponent("Name_Pref") = ClassID
            drNewComponent("Name") = ClassID
            drNewComponent("Description") = Description
            drNewComponent("Description_Pref") = Description
            drNewComponent("DescriptionEng") = Description
            drNewComponent("DescriptionEng_Pref") = Description
            drNewComponent("IsLion") = True
            dtComponent.Rows.Add(drNewComponent)

            ' Child n uses Componentsn and Qtyn divided by Qty. With Qty 2 and Qty03 3, child 3
            ' gets 1.5.
            For i As Integer = 1 To 24
                drNewStruct = dtCompStructure.NewRow

                ID = GetPropertyValue(Of String)(String.Format("Components{0}", i))
                ID = ID.Trim
                ID = ID.Replace(" ", "")
                ConcreteQty = GetPropertyValue(Of Double)(String.Format("Qty{0:D2}", i)) / Qty
                ' The first blank component field ends the structure, even when later fields hold
                ' values.
                If String.IsNullOrEmpty(ID) Then
                    Exit For
                End If

                ' Children whose per-unit quantity is at most 0.00001 are skipped but the loop
                ' continues. Serial keeps the original position i, so serial numbers can have
                ' gaps.
                If ConcreteQty <= 0.00001 Then Continue For

                idDT = GlobalMSSqlHelper.LoadDataTable("SELECT * FROM Component WHERE ID=@PARAM0", False, ID)
                ' When the text is not a component ID, it is tried as a vendor code of supplier
                ' 6007. It must map to exactly one component: none or several throws, which rolls
                ' back the whole insert.
                If idDT.Rows.Count = 0 Then
                    idDT = GlobalMSSqlHelper.LoadDataTable("SELECT c.* FROM Component c
JOIN EntityToSupplier e ON e.EntityID=c.ID 
where e.VendorCode=@PARAM0 AND e.SupplierID=6007", False, ID)
                    If idDT.Rows.Count = 0 Then Throw New Exception(String.Format("Component {0} does not exist!", ID))
                    If idDT.Rows.Count > 1 Then Throw New Exception(String.Format("Multiple mappings for component {0}!", ID))
                    ID = idDT.Rows(0)("ID")
                End If
                ' The hash text records the resolved ID before any swap below, so two
                ' specifications that differ only in swapped children still hash alike. With
                ' children A at 1.5 and B at 2 the text so far is "A[1.5]B[2]".
                bomHash &= prodComment & ID & "[" & Math.Round(ConcreteQty, 5).ToString(nfi2) & "]"

                drNewStruct("ParentID") = drNewComponent("ID")
                ' Single quotes are doubled so that an ID containing one cannot break the
                ' DataTable.Select filter expression.
                drSwap = dtBritetecSwap.Select("OldComponentID='" & ID.Replace("'", "''") & "'")
                If drSwap.Length > 0 Then
                    ' The stored ChildID is the replacement from BritetecSwap when one exists.
                    ' Only the first matching swap row is used.
                    ID = CommonRes.GetStr(drSwap(0)("NewComponentID"))
                End If
                drNewStruct("ChildID") = ID
                drNewStruct("IsOption") = False
                drNewStruct("Serial") = i
                drNewStruct("Quantity") = ConcreteQty
                drNewStruct("MinQuantity") = ConcreteQty
                drNewStruct("MaxQuantity") = ConcreteQty
                dtCompStructure.Rows.Add(drNewStruct)
            Next

            ' ÄÎÁÀÂËßÅÌ ÀÒÐÈÁÓÒ 13 ßÍÂÀÐß
            drNewAttr = dtCompAttr.NewRow

            drNewAttr("ComponentID") = drNewComponent("ID")
            drNewAttr("AttrID") = "LION_PRCOM"
            ' Takes whichever LION_PRCOM value set the server returns first; the query has no
            ' ORDER BY.
            drNewAttr("AttrValueSetID") = CommonRes.GetInt(GlobalMSSqlHelper.ExecuteScalar("select top 1 ID from AttrValueSets where AttrID='LION_PRCOM'"))

            Dim valValue As String
            ' The value is trimmed and then cut to 50 characters, so "  abc " is stored as "abc".
            ' The same text goes into the hash.
            If (Production_comment.Trim.Length > 50) Then
                valValue = Production_comment.Trim.Substring(0, 50)
            Else
                valValue = Production_comment.Trim
            End If
            drNewAttr("Value") = valValue

            drNewAttr("Serial") = 3
            drNewAttr("IncludeInCode") = 1
            dtCompAttr.Rows.Add(drNewAttr)

            ' Continuing the example with comment "x", the hashed text becomes
            ' "A[1.5]B[2](LION_PRCOM|x)".
            bomHash = String.Format("{0}(LION_PRCOM|{1})", bomHash, valValue)

            ' получаем хэш
            Dim hash As Byte() = sha.ComputeHash(ue.GetBytes(bomHash))

            ' The duplicate search is limited to the same ClassID. Equal hashes under different
            ' ClassIDs are not treated as duplicates.
            Dim existingID As String = CStr(GlobalMSSqlHelper.ExecuteScalar(
                "SELECT ID FROM Component WHERE ClassID=@PARAM0 and CompHash=@PARAM1",
                ClassID, hash))

            ' проверяем на дубль
            If Not String.IsNullOrEmpty(existingID) Then
                ' Nothing has been sent with Update yet; the rollback undoes only work done
                ' earlier in the transaction, such as a created folder. The caller receives the
                ' existing component's ID.
                GlobalMSSqlHelper.RollbackTransaction()
                Return existingID
            Else
                drNewComponent("CompHash") = hash
            End If

            ' The component row is written before the structure and attribute rows that carry its
            ' ID.
            GlobalMSSqlHelper.Update(dtComponent)
            GlobalMSSqlHelper.Update(dtCompStructure)
            GlobalMSSqlHelper.Update(dtCompAttr)

            ' The route is created inside the same transaction, so a route failure also removes
            ' the component.
            CreateRoute(ClassID, drNewComponent("ID"))

            GlobalMSSqlHelper.CommitTransaction()

            Return drNewComponent("ID")
        Catch ex As Exception
            ' Undoes every write since BeginTransaction, then passes the exception on to the
            ' caller.
            GlobalMSSqlHelper.RollbackTransaction()
            Throw ex
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Получение фолдера для компонентов 
    ''' </summary>
    Private Function GetComponentFolderID() As Integer
        ' Reuses the folder of the lowest-counter component already in this class. If there is
        ' none, or its FolderID reads as 0, a subfolder named after the ClassID is found or
        ' created.
        Dim res = CommonRes.GetInt(GlobalMSSqlHelper.ExecuteScalar(
            "SELECT top 1 FolderID from Component WHERE ClassID=@PARAM0 order by ClassCounter", ClassID))
        If res = 0 Then
            ' The parent is the folder of the component whose ID equals the ClassID, or folder 3
            ' when that lookup gives 0.
            Dim parentFolderID = CommonRes.GetInt(GlobalMSSqlHelper.ExecuteScalar(
                "SELECT FolderID from Component WHERE ID=@PARAM0", ClassID))
            If parentFolderID = 0 Then parentFolderID = 3

            res = CommonRes.GetInt(GlobalMSSqlHelper.ExecuteScalar(
                "SELECT ID FROM ComponentFolder WHERE ParentID=@PARAM0 and  Name=@PARAM1", parentFolderID, ClassID))

            If res = 0 Then
                ' The new folder's identity from @@IDENTITY becomes the result, so later calls
                ' find it through the select above.
                res = CommonRes.GetInt(GlobalMSSqlHelper.ExecuteScalar(
                    "insert into ComponentFolder(ParentID, Type, Name) VALUES(@PARAM0,-1,@PARAM1);SELECT @@IDENTITY", parentFolderID, ClassID))
            End If
        End If
        Return res
    End Function

    ''' <summary>
    ''' Builds an operation list from the six phases plus a fixed leading operation, inserts a
    ''' RouteDef named after the component, and chains its RouteDefToOperDef rows in sequence
    ''' through RouteDefStructure. It runs inside GetComponentID's transaction.
    ''' </summary>
    Private Sub CreateRoute(routeClassID As String, componentID As String)
        Dim operations As New List(Of VeltatroOperation)
        Dim operation As VeltatroOperation

        ' Number -1 sorts this operation ahead of every phase operation with a non-negative
        ' number. Its ID also blocks the same operation from being added again by a phase.
        operation.ID = 65874 ' nulOperation
        operation.Number = -1
        operations.Add(operation)

        ' Duplicates across phases are dropped by operation ID, and the first phase that lists an
        ' operation wins.
        FillOperationsList(operations, Phase01)
        FillOperationsList(operations, Phase02)
        FillOperationsList(operations, Phase03)
        FillOperationsList(operations, Phase04)
        FillOperationsList(operations, Phase05)
        FillOperationsList(operations, Phase06)

        Dim rfID = GetRouteFolder(routeClassID)
        Dim rdType = "A"
        Dim rdSql = "INSERT INTO RouteDef(FolderID, Name, RouteType, IsLion, MoveToWrhID, Status)" & vbCrLf &
            "VALUES(@PARAM0, @PARAM1, @PARAM2, 1, 34, 'A');SELECT @@IDENTITY"
        ' The route takes the component ID as its name. Its ID comes back through @@IDENTITY.
        Dim routeDefID = CommonRes.GetInt(GlobalMSSqlHelper.ExecuteScalar(rdSql, rfID, componentID, rdType))

        Dim routedef2operdefID As New List(Of Integer)
        Dim rd2odSql = "insert into RouteDefToOperDef(RouteDefID,Type) VALUES(@PARAM0, -1);SELECT @@IDENTITY"
        ' A row with Type -1 and no OperDefID is always first in the chain, and the Type 1 row
        ' added after the loop is always last.
        routedef2operdefID.Add(CommonRes.GetInt(GlobalMSSqlHelper.ExecuteScalar(rd2odSql, routeDefID)))

        ' LINQ OrderBy is stable, so operations with equal Number keep the order in which the
        ' phases added them.
        operations = operations.OrderBy(Function(x) x.Number).ToList
        For i As Integer = 0 To operations.Count - 1
            rd2odSql = "insert into RouteDefToOperDef(RouteDefID, OperDefID, Type) VALUES(@PARAM0, @PARAM1, 0);SELECT @@IDENTITY"
            routedef2operdefID.Add(CommonRes.GetInt(GlobalMSSqlHelper.ExecuteScalar(rd2odSql, routeDefID, operations(i).ID)))
        Next

        rd2odSql = "insert into RouteDefToOperDef(RouteDefID,Type) VALUES(@PARAM0, 1);SELECT @@IDENTITY"
        routedef2operdefID.Add(CommonRes.GetInt(GlobalMSSqlHelper.ExecuteScalar(rd2odSql, routeDefID)))

        ' Links each entry to the next one, so n entries give n - 1 structure rows. The fixed
        ' operation plus two phase operations make 5 entries and 4 links.
        For i As Integer = 0 To routedef2operdefID.Count - 2
            Dim structSql = "insert into RouteDefStructure(RouteID, RouteDefOper1ID, RouteDefOper2ID) VALUES (@PARAM0, @PARAM1, @PARAM2)"
            GlobalMSSqlHelper.ExecuteNonQuery(structSql, routeDefID, routedef2operdefID(i), routedef2operdefID(i + 1))
        Next

        Dim rd2ocSql = "insert into RouteDef2OutComponent(RouteDefID, ComponentID) VALUES(@PARAM0, @PARAM1)"
        ' The output-component link is written only when CommonDAL.IsComponentExist reports the
        ' component.
        If CommonDAL.IsComponentExist(componentID) Then GlobalMSSqlHelper.ExecuteNonQuery(rd2ocSql, routeDefID, componentID)
    End Sub

    ''' <summary>
    ''' Получение папки маршрута
    ''' </summary>
    Private Function GetRouteFolder(folderClassID As String) As Integer
        ' Route folders live under the fixed parent 3581, one per ClassID, created on first use.
        ' Later calls find the folder by name.
        Dim folderID As Integer = 3581
        Dim Sql = "SELECT FolderID FROM RouteDefFolder WHERE FolderName=@PARAM0 and ParentFolderID=@PARAM1"
        Dim res = CommonRes.GetInt(GlobalMSSqlHelper.ExecuteScalar(Sql, folderClassID, folderID))

        If res = 0 Then
            Sql = "INSERT INTO RouteDefFolder(ParentFolderID, FolderName) VALUES(@PARAM0, @PARAM1);SELECT @@IDENTITY"
            res = CommonRes.GetInt(GlobalMSSqlHelper.ExecuteScalar(Sql, folderID, folderClassID))
        End If
        Return res
    End Function

    ''' <summary>
    ''' Заполнение списка операций для Veltatro
    ''' </summary>
    ''' <param name="operations">список операций</param>
    ''' <param name="phase">значение типа DIVxx</param>
    Private Sub FillOperationsList(ByVal operations As List(Of VeltatroOperation), phase As String)
        ' A blank phase adds nothing. The phase text is trimmed before it is matched against
        ' LION_Route.
        If String.IsNullOrEmpty(phase.Trim) Then
            Exit Sub
        End If
        ' Casting Number to int sorts "10" after "9"; string order would put it before.
        Dim sql = "select OperationID, Number FROM OperationDef where LION_Route=@PARAM0 ORDER BY convert(int, Number)"
        If Not String.IsNullOrEmpty(phase) Then
            Dim dt = GlobalMSSqlHelper.LoadDataTable(sql, False, phase.Trim)
            For Each dr As DataRow In dt.Rows
                ' An operation already in the list, including the leading fixed one, is not added
                ' again.
                If operations.Where(Function(x) x.ID = CommonRes.GetInt(dr("OperationID"))).Count = 0 Then
                    Dim veltatroOperation As New VeltatroOperation
                    veltatroOperation.ID = CommonRes.GetInt(dr("OperationID"))
                    ' A Number that is not an integer leaves 0, because a failed TryParse sets its
                    ' result to 0, so such operations sort right after the -1 entry.
                    Integer.TryParse(CommonRes.GetStr(dr("Number")), veltatroOperation.Number)
                    operations.Add(veltatroOperation)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads a public instance property by exact, case-sensitive name and casts it to T. A name
    ''' with no matching property leaves pinfo as Nothing and fails on the GetValue call.
    ''' </summary>
    Public Function GetPropertyValue(Of T)(PropName As String) As T
        Dim t1 As Type = Me.[GetType]()
        Dim pinfo As PropertyInfo = t1.GetProperty(PropName)
        Dim value As T = pinfo.GetValue(Me, BindingFlags.GetProperty, Nothing, Nothing, Nothing)
        Return value
    End Function

#End Region

End Class
