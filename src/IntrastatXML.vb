' Builds Intrastat-style XML files by joining tag strings with values read from the rows of an
' ActionData grid and a Company record, then saves the result to a path the user picks in a save
' dialog. ConvertToXMLSends and ConvertToXMLReceives both go through ConvertToXML. It writes an
' envelope stamped with the server time, then the party block from GetPartyXML, then the
' declaration header from GetDeclarationXML, then the item lines from GetItemsXML, and then closes
' every open element in order. ConvertToXMLTrans writes only the item lines, wrapped in INTRANS.
' Option Compare Text makes string comparisons here case-insensitive, so a declType of "s" is
' treated the same as "S".
Option Compare Text

''' <summary>
''' Every member is Shared and the class keeps no fields, so each export builds its whole document
''' in a local StringBuilder and calls do not depend on one another.
''' </summary>
Public Class IntrastatXML

#Region "Constants"
    ''' <summary>
    ''' Each constant ending in S is an opening tag and its partner ending in E is the closing tag.
    ''' The builders below use only TransNameE, DeclarationE and totalNumberDetailedLinesE and write
    ''' the other tags as inline literals, so changing a tag name means editing the literal text as
    ''' well.
    ''' </summary>
    Public Const MessNameS As String = "<INSTAT>"
    Public Const MessNameE As String = "</INSTAT>"

    Public Const TransNameS As String = "<INTRANS>"
    Public Const TransNameE As String = "</INTRANS>"

    Public Const EnvelopeS As String = "<Envelope>"
    Public Const EnvelopeE As String = "</Envelope>"

    Public Const DatetimeS As String = "<DateTime>"
    Public Const DatetimeE As String = "</DateTime>"

    Public Const DateS As String = "<date>"
    Public Const DateE As String = "</date>"

    Public Const timeS As String = "<time>"
    Public Const timeE As String = "</time>"

    Public Const PartyS As String = "<Party>"
    Public Const PartyE As String = "</Party>"

    Public Const partyIdS As String = "<partyId>"
    Public Const partyIdE As String = "</partyId>"

    Public Const partyIdTypeS As String = "<partyIdType>"
    Public Const partyIdTypeE As String = "</partyIdType>"

    Public Const AddressS As String = "<Address>"
    Public Const AddressE As String = "</Address>"

    Public Const streetNuberS As String = "<streetNuber>"
    Public Const streetNuberE As String = "</streetNuber>"

    Public Const cityS As String = "<city>"
    Public Const cityE As String = "</city>"

    Public Const postalCodeS As String = "<postalCode>"
    Public Const postalCodeE As String = "</postalCode>"

    Public Const phoneNumberS As String = "<phoneNumber>"
    Public Const phoneNumberE As String = "</phoneNumber>"

    Public Const faxNumberS As String = "<faxNumber>"
    Public Const faxNumberE As String = "</faxNumber>"

    Public Const ContactPersonS As String = "<ContactPerson>"
    Public Const ContactPersonE As String = "</ContactPerson>"

    Public Const contactPersonNameS As String = "<contactPersonName>"
    Public Const contactPersonNameE As String = "</contactPersonName>"

    Public Const ContactPersonAddressS As String = "<ContactPersonAddress>"
    Public Const ContactPersonAddressE As String = "</ContactPersonAddress>"

    Public Const contactStreetNumberS As String = "<contactStreetNumber>"
    Public Const contactStreetNumberE As String = "</contactStreetNumber>"

    Public Const contactCityS As String = "<contactCity>"
    Public Const contactCityE As String = "</contactCity>"

    Public Const contactPostalCodeS As String = "<contactPostalCode>"
    Public Const contactPostalCodeE As String = "</contactPostalCode>"

    Public Const mobilePhoneNumberS As String = "<mobilePhoneNumber>"
    Public Const mobilePhoneNumberE As String = "</mobilePhoneNumber>"

    Public Const emailS As String = "<e-mail>"
    Public Const emailE As String = "</e-mail>"

    Public Const DeclarationS As String = "<Declaration>"
    Public Const DeclarationE As String = "</Declaration>"

    Public Const declarationIdS As String = "<declarationId>"
    Public Const declarationIdE As String = "</declarationId>"

    Public Const referencePeriodS As String = "<referencePeriod>"
    Public Const referencePeriodE As String = "</referencePeriod>"

    Public Const PSIIdS As String = "<PSIId>"
    Public Const PSIIdE As String = "</PSIId>"

    Public Const PSIIdTypeS As String = "<PSIIdType>"
    Public Const PSIIdTypeE As String = "</PSIIdType>"

    Public Const FunctionS As String = "<Function>"
    Public Const FunctionE As String = "</Function>"

    Public Const flowCodeS As String = "<flowCode>"
    Public Const flowCodeE As String = "</flowCode>"

    Public Const numberOfDeclarationsS As String = "<numberOfDeclarations>"
    Public Const numberOfDeclarationsE As String = "</numberOfDeclarations>"

    Public Const totalNetMassS As String = "<totalNetMass>"
    Public Const totalNetMassE As String = "</totalNetMass>"

    Public Const totalInvoicedAmountS As String = "<totalInvoicedAmount>"
    Public Const totalInvoicedAmountE As String = "</totalInvoicedAmount>"

    Public Const totalStatisticalValueS As String = "<totalStatisticalValue>"
    Public Const totalStatisticalValueE As String = "</totalStatisticalValue>"

    Public Const totalNumberDetailedLinesS As String = "<totalNumberDetailedLines>"
    Public Const totalNumberDetailedLinesE As String = "</totalNumberDetailedLines>"

    Public Const ItemS As String = "<Item>"
    Public Const ItemE As String = "</Item>"

    Public Const itemNumberS As String = "<itemNumber>"
    Public Const itemNumberE As String = "</itemNumber>"

    Public Const GoodsDescS As String = "<goodsDescription>"
    Public Const GoodsDescE As String = "</goodsDescription>"

    Public Const CN8S As String = "<CN8>"
    Public Const CN8E As String = "</CN8>"

    Public Const CN8CodeS As String = "<CN8Code>"
    Public Const CN8CodeE As String = "</CN8Code>"

    Public Const vinNumberS As String = "<vinNumber>"
    Public Const vinNumberE As String = "</vinNumber>"

    Public Const countryOfOriginCodeS As String = "<countryOfOriginCode>"
    Public Const countryOfOriginCodeE As String = "</countryOfOriginCode>"

    Public Const MSConsDestCodeS As String = "<MSConsDestCode>"
    Public Const MSConsDestCodeE As String = "</MSConsDestCode>"

    Public Const nationalityOfTransportVehicleS As String = "<nationalityOfTransportVehicle>"
    Public Const nationalityOfTransportVehicleE As String = "</nationalityOfTransportVehicle>"

    Public Const netMassS As String = "<netMass>"
    Public Const netMassE As String = "</netMass>"

    Public Const invoicedAmountS As String = "<invoicedAmount>"
    Public Const invoicedAmountE As String = "</invoicedAmount>"

    Public Const statisticalValueS As String = "<statisticalValue>"
    Public Const statisticalValueE As String = "</statisticalValue>"

    Public Const supplementaryUnitS As String = "<supplementaryUnit>"
    Public Const supplementaryUnitE As String = "</supplementaryUnit>"

    Public Const NatureOfTransactionS As String = "<NatureOfTransaction>"
    Public Const NatureOfTransactionE As String = "</NatureOfTransaction>"

    Public Const natureOfTransactionACodeS As String = "<natureOfTransactionACode>"
    Public Const natureOfTransactionACodeE As String = "</natureOfTransactionACode>"

    Public Const natureOfTransactionBCodeS As String = "<natureOfTransactionBCode>"
    Public Const natureOfTransactionBCodeE As String = "</natureOfTransactionBCode>"

    Public Const modeOfTransportCodeS As String = "<modeOfTransportCode>"
    Public Const modeOfTransportCodeE As String = "</modeOfTransportCode>"

    Public Const regionCodeS As String = "<regionCode>"
    Public Const regionCodeE As String = "</regionCode>"

    Public Const DeliveryTermsS As String = "<DeliveryTerms>"
    Public Const DeliveryTermsE As String = "</DeliveryTerms>"

    Public Const TODCodeS As String = "<TODCode>"
    Public Const TODCodeE As String = "</TODCode>"
#End Region

    ''' <summary>
    ''' Passes "S", which ConvertToXML turns into flow code "D" in the declaration header.
    ''' </summary>
    Public Shared Function ConvertToXMLSends(ByVal data As RKbaseCommon.ActionData) As Boolean
        Return ConvertToXML(data, "S")
    End Function

    ''' <summary>
    ''' Passes "R", which ConvertToXML turns into flow code "A", because any declType other than "S"
    ''' gives "A".
    ''' </summary>
    Public Shared Function ConvertToXMLReceives(ByVal data As RKbaseCommon.ActionData) As Boolean
        Return ConvertToXML(data, "R")
    End Function

    ''' <summary>
    ''' Writes the item lines without an envelope, party block or declaration totals. Unlike
    ''' ConvertToXML it does not check for empty data first, so zero rows still produce a file that
    ''' holds only the INTRANS wrapper.
    ''' </summary>
    Public Shared Function ConvertToXMLTrans(ByVal data As RKbaseCommon.ActionData) As Boolean
        Dim ln, fName As String
        Dim fDialog As New SaveFileDialog

        fDialog.Filter = "XML (*.xml)|*.xml"
        ' If the dialog is cancelled, fName stays Nothing and the If block below skips all
        ' writing.
        If fDialog.ShowDialog = DialogResult.OK Then fName = fDialog.FileName


        Dim file As New System.Text.StringBuilder()

        ' In VB, comparing a String with Nothing treats Nothing as an empty string, so both a
        ' cancelled dialog and an empty file name skip the export.
        If fName <> Nothing Then
            ln = "<?xml version=" & Chr(34) & "1.0" &
                  Chr(34) & " encoding=" & Chr(34) & "UTF-8" & Chr(34) & "?>" & vbNewLine &
                  "<INTRANS>"
            file.AppendLine(ln)

            ln = GetItemsXML(data)
            file.AppendLine(ln)

            ln = TransNameE
            file.AppendLine(ln)

            ' WriteAllText with no encoding argument writes UTF-8, which matches the encoding
            ' named in the prolog. It replaces any existing file at that path.
            System.IO.File.WriteAllText(fName, file.ToString)

            MsgBox("Файла е създаден успешно и записан като: " & fName, MsgBoxStyle.OkOnly, "DraroVo")
        End If

        ' Returns False whether or not a file was written, so a caller cannot use the result to
        ' tell success from cancellation.
        Return False
    End Function


    ''' <summary>
    ''' declType is expected to be "S" or "R". It only selects the flow code, and the rest of the
    ''' output is the same for both.
    ''' </summary>
    Private Shared Function ConvertToXML(ByVal data As RKbaseCommon.ActionData, ByVal declType As String) As Boolean
        Dim ln, fName As String

        ' Returns before the dialog opens when the grid has no rows, so no empty declaration file
        ' is ever created.
        If data.Data.Count = 0 Then Return False

        Dim fDialog As New SaveFileDialog

        fDialog.Filter = "XML (*.xml)|*.xml"
        If fDialog.ShowDialog = DialogResult.OK Then fName = fDialog.FileName


        Dim file As New System.Text.StringBuilder()

        If fName <> Nothing Then
            ' The timestamp comes from the server, not the local clock. "HH" gives 24-hour time,
            ' for example 14:05:09.
            Dim currDate As Date = RKbaseCommon.CommonRes.GetServerDate
            ln = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "UTF-8" & Chr(34) & "?>" & vbNewLine &
                  "<INSTAT><Envelope><DateTime><date>" &
                  currDate.ToString("yyyy-MM-dd") & "</date>" &
                  "<time>" & currDate.ToString("HH:mm:ss") & "</time></DateTime>"
            file.AppendLine(ln)

            ' Parameters.Item(1) supplies the CompanyID. Rows(0) below needs the query to return a
            ' row, so an unknown ID raises an exception before anything is written.
            Dim rPartner = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(
                    "SELECT * FROM Company WHERE CompanyID=@PARAM0", False, RKbaseCommon.CommonRes.GetInt(data.Parameters.Item(1).GetValue()))

            ln = GetPartyXML(rPartner.Rows(0))
            file.AppendLine(ln)

            ' Parameters.Item(0) supplies the reference date, and only its year and month are
            ' used.
            ln = GetDeclarationXML(rPartner.Rows(0),
                                       RKbaseCommon.CommonRes.GetDate(data.Parameters.Item(0).GetValue()),
                                   If(declType = "S", "D", "A"),
                                   data)
            file.AppendLine(ln)

            ' The items go inside the still-open Declaration element, which is closed only after
            ' them by DeclarationE.
            ln = GetItemsXML(data)
            file.AppendLine(ln)

            ln = DeclarationE
            file.AppendLine(ln)

            ' The fixed count of 1 matches the single declaration, whose declarationId is also
            ' "1". It sits after the Declaration closes, directly inside Envelope.
            ln = "<numberOfDeclarations>1</numberOfDeclarations>"
            file.AppendLine(ln)

            ln = "</Envelope></INSTAT>"
            file.AppendLine(ln)


            System.IO.File.WriteAllText(fName, file.ToString)

            MsgBox("Файла е създаден успешно и записан като: " & fName, MsgBoxStyle.OkOnly, "DraroVo")
        End If

        Return False

    End Function

    ''' <summary>
    ''' Emits one Item element per row of data.Data, in the order the rows are enumerated. Columns
    ''' are read by name, so a missing required column such as TariffCode raises an exception, while
    ''' EIK_DDS and AmountBGNCorr are optional.
    ''' </summary>
    Private Shared Function GetItemsXML(ByVal data As RKbaseCommon.ActionData) As String
        Dim ln, eCode, vati, cntyDeliv,
            cntyOrig, deliv, incot, transp, cntyVeh,
            weight, SecondUnitQty, InvoiceAmount,
            StatisticalAmount, region As String
        ' itemNumber is written as idx - 1, so the first row is numbered 1 and each later row adds
        ' 1.
        Dim idx As Integer = 2
        Dim file As New System.Text.StringBuilder

        For Each rwv As DataRowView In data.Data
            eCode = RKbaseCommon.CommonRes.GetStr(rwv.Item("TariffCode"))

            ' When there is no EIK_DDS column, vinNumber is written as an empty element.
            If rwv.Row.Table.Columns.Contains("EIK_DDS") Then
                vati = RKbaseCommon.CommonRes.GetStr(rwv.Item("EIK_DDS"))
            Else
                vati = ""
            End If
            cntyDeliv = RKbaseCommon.CommonRes.GetStr(rwv.Item("DeliveryCountryCode"))
            cntyOrig = RKbaseCommon.CommonRes.GetStr(rwv.Item("OriginCountryCode"))
            deliv = RKbaseCommon.CommonRes.GetStr(rwv.Item("DealType"))
            incot = RKbaseCommon.CommonRes.GetStr(rwv.Item("IncotermsCode"))
            transp = RKbaseCommon.CommonRes.GetStr(rwv.Item("TransportID"))
            cntyVeh = RKbaseCommon.CommonRes.GetStr(rwv.Item("VehicleCountryCode"))
            region = RKbaseCommon.CommonRes.GetStr(rwv.Item("AreaCode"))

            ' The rounded Double is turned into a string using the current culture, so the comma
            ' replacement makes sure a period is the decimal separator. For example 12.34567
            ' rounds to 12.346 and becomes "12.346" even where the culture shows "12,346".
            ' Trailing zeros drop out, so 5.0 is written as "5".
            weight = Math.Round(RKbaseCommon.CommonRes.GetDbl(rwv.Item("NetWeight")), 3)
            weight = Replace(weight, ",", ".")

            ' A value below 0.001 after rounding leaves supplementaryUnit empty. This covers zero
            ' and negative quantities, and 0.0004 too, since it rounds to 0.
            If Math.Round(RKbaseCommon.CommonRes.GetDbl(rwv.Item("SecondUnitQty")), 3) < 0.001 Then
                SecondUnitQty = ""
            Else
                SecondUnitQty = Math.Round(RKbaseCommon.CommonRes.GetDbl(rwv.Item("SecondUnitQty")), 3)
                SecondUnitQty = Replace(SecondUnitQty, ",", ".")
            End If

            ' AmountBGNCorr is used when that column exists and AmountBGN otherwise. Math.Round to
            ' 0 digits rounds halves to even, so 1234.5 gives 1234 and 1235.5 gives 1236.
            If rwv.Row.Table.Columns.Contains("AmountBGNCorr") Then
                InvoiceAmount = Math.Round(RKbaseCommon.CommonRes.GetDbl(rwv.Item("AmountBGNCorr")), 0)
            Else
                InvoiceAmount = Math.Round(RKbaseCommon.CommonRes.GetDbl(rwv.Item("AmountBGN")), 0)
            End If
            ' An amount that rounds to zero, for example 0.4, leaves statisticalValue empty
            ' instead of writing 0.
            If Math.Round(RKbaseCommon.CommonRes.GetDbl(rwv.Item("StatisticalAmt")), 0) = 0.0 Then
                StatisticalAmount = ""
            Else
                StatisticalAmount = Math.Round(RKbaseCommon.CommonRes.GetDbl(rwv.Item("StatisticalAmt")), 0)
            End If
            ' DealType is split by character position. The first character becomes the A code and
            ' the second the B code, so "11" gives 1 and 1. A one-character or empty DealType
            ' gives an empty B code, because Left and Mid return "" past the end of the string.
            ln = "<Item><itemNumber>" & idx - 1 & "</itemNumber><CN8><CN8Code>" & eCode & "</CN8Code></CN8><vinNumber>" & vati &
                  "</vinNumber><countryOfOriginCode>" & cntyOrig &
                  "</countryOfOriginCode><MSConsDestCode>" & cntyDeliv &
                  "</MSConsDestCode><nationalityOfTransportVehicle>" & cntyVeh &
                  "</nationalityOfTransportVehicle><netMass>" & weight &
                  "</netMass><invoicedAmount>" & InvoiceAmount &
                  "</invoicedAmount><statisticalValue>" & StatisticalAmount &
                  "</statisticalValue><supplementaryUnit>" & SecondUnitQty &
                  "</supplementaryUnit><NatureOfTransaction><natureOfTransactionACode>" & Left(deliv, 1) &
                  "</natureOfTransactionACode><natureOfTransactionBCode>" & Mid(deliv, 2, 1) &
                  "</natureOfTransactionBCode></NatureOfTransaction><modeOfTransportCode>" & transp &
                  "</modeOfTransportCode><regionCode>" & region &
                  "</regionCode><DeliveryTerms><TODCode>" & incot &
                  "</TODCode></DeliveryTerms></Item>"
            file.AppendLine(ln)

            idx += 1

        Next rwv

        Return file.ToString

    End Function


    ''' <summary>
    ''' Builds the opening of the Declaration element and its totals. The element is left open on
    ''' purpose, because ConvertToXML appends the items and the closing tag after this call.
    ''' </summary>
    Private Shared Function GetDeclarationXML(ByVal rCompany As DataRow, ByVal refPeriod As Date, ByVal declType As String, ByVal data As RKbaseCommon.ActionData) As String
        Dim dN, rP, PSI, flowCode, totalNetMass, totalSts, totalStV, totalLns As String
        dN = "1"
        rP = refPeriod.ToString("yyyy-MM")
        PSI = RKbaseCommon.CommonRes.GetStr(rCompany.Item("EIK"))
        flowCode = declType

        ' Compute with an empty filter sums every row of data.Data.Table. The invoiced total
        ' always sums AmountBGN, even when the item lines take AmountBGNCorr.
        Dim netW As Double = RKbaseCommon.CommonRes.GetDbl(data.Data.Table.Compute("SUM(NetWeight)", ""))
        Dim invVal As Double = RKbaseCommon.CommonRes.GetDbl(data.Data.Table.Compute("SUM(AmountBGN)", ""))
        Dim statVal As Double = RKbaseCommon.CommonRes.GetDbl(data.Data.Table.Compute("SUM(StatisticalAmt)", ""))

        ' "0.000" always gives three decimals, so 12.3 is written as "12.300", while item netMass
        ' values drop trailing zeros. The "0" formats give whole numbers with no decimal part.
        totalNetMass = netW.ToString("0.000").Replace(",", ".")
        totalSts = invVal.ToString("0")
        totalStV = statVal.ToString("0")

        ' The line count is the number of rows in data.Data, converted implicitly to a string.
        totalLns = data.Data.Count

        ' PSIIdType is fixed at 0 and Function at REGULAR, and PSIId takes the company's EIK
        ' value.
        Dim ln = "<Declaration><declarationId>" & dN &
             "</declarationId><referencePeriod>" & rP &
             "</referencePeriod><PSIId>" & PSI &
             "</PSIId><PSIIdType>0</PSIIdType><Function>REGULAR</Function><flowCode>" & flowCode &
             "</flowCode><totalNetMass>" & totalNetMass &
             "</totalNetMass><totalInvoicedAmount>" & totalSts &
             "</totalInvoicedAmount><totalStatisticalValue>" & totalStV &
             "</totalStatisticalValue><totalNumberDetailedLines>" & totalLns & totalNumberDetailedLinesE

        Return ln

    End Function

    ''' <summary>
    ''' Reads the Company row loaded by ConvertToXML. The same address, city, postal code and Phone1
    ''' values fill both the Address block and ContactPersonAddress, and Phone2 becomes the mobile
    ''' number.
    ''' </summary>
    Private Shared Function GetPartyXML(ByVal r As DataRow) As String
        Dim eik, phone, adress, cPerson, city, Zip,
            mob, email As String

        ' Every field passes through GetStr before it is joined into the markup, and the result is
        ' inserted as it stands.
        eik = RKbaseCommon.CommonRes.GetStr(r.Item("EIK"))
        phone = RKbaseCommon.CommonRes.GetStr(r.Item("Phone1"))
        adress = RKbaseCommon.CommonRes.GetStr(r.Item("Address"))
        cPerson = RKbaseCommon.CommonRes.GetStr(r.Item("ContactPerson"))
        city = RKbaseCommon.CommonRes.GetStr(r.Item("City"))
        Zip = RKbaseCommon.CommonRes.GetStr(r.Item("ZIP"))

        mob = RKbaseCommon.CommonRes.GetStr(r.Item("Phone2"))
        email = RKbaseCommon.CommonRes.GetStr(r.Item("Email"))

        Dim ln As String
        ln = "<Party><partyId>" & eik & "</partyId><partyIdType>0</partyIdType>" &
         "<Address><streetNuber>" & adress & "</streetNuber><city>" & city & "</city><postalCode>" &
              Zip & "</postalCode><phoneNumber>" & phone &
              "</phoneNumber></Address><ContactPerson><contactPersonName>" &
              cPerson & "</contactPersonName><ContactPersonAddress>" &
              "<contactStreetNumber>" & adress & "</contactStreetNumber>" &
              "<contactCity>" & city & "</contactCity>" &
              "<contactPostalCode>" & Zip & "</contactPostalCode>" &
              "<phoneNumber>" & phone & "</phoneNumber><mobilePhoneNumber>" & mob & "</mobilePhoneNumber>" &
              "<e-mail>" & email & "</e-mail>" &
              "</ContactPersonAddress></ContactPerson></Party>"

        Return ln
    End Function
End Class
