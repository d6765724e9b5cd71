' Produces a printable transfer-in note. CreatePrint reads the transfer header and line XML
' through TIPrintHelper and fetches store details for the sending and receiving stores. It then
' fills the labels, cells and data bindings of an XtraNorneno report and returns that report. The
' properties only store values in private fields, which CreatePrint reads when it runs. A
' connection, a parameter table and an option object are held in fields and replaced on each call.
' When the header lookup finds nothing, the report comes back unfilled. When only the lines are
' missing, the header parts are filled but no rows are bound.
Imports Fennoren.Shopaid
Imports Fennoren.Shopaid.Interfaces
Imports System.Data.Common
Imports Fennoren.Web.Help
Imports Fennoren.Web.Help.Helper
Imports Fennoren.Web.Util4TIPrint
Imports Fennoren.Shopaid.Data4Sql
Imports System.Xml
Imports System.IO
Imports System.Text

''' <summary>
''' Builds the transfer-in note as an XtraNorneno report and returns it as Object. StoreCode
''' (receiving store), FromStoreCode (sending store), TransactionDate, TransactionNumber,
''' TransactionSeries and Type must all be set before CreatePrint runs.
''' </summary>
Public Class torsaLio
    Implements ITIPrint
    ''' <summary>
    ''' The Print_ fields back the public properties one to one. CreatePrint reads the store codes,
    ''' date, number, series and type from them.
    ''' </summary>
    Dim Print_StoreCode As Integer
    Dim Print_TerminalNumber As Integer
    Dim Print_TransactionDate As Date
    Dim Print_TransactionNumber As Integer
    Dim Print_TransactionSeries As String
    Dim Print_Type As String
    Dim Print_FilePath As String
    Dim Print_Mode As String
    Dim Print_ImagePath As String
    Dim Print_FromStoreCode As Integer
    ''' <summary>
    ''' Con is replaced at the start of each CreatePrint and passed to every lookup in that call, so
    ''' all the queries share one connection.
    ''' </summary>
    Dim Con As DbConnection
    Dim Cmd As DbCommand
    Dim ParamTable As Hashtable
    Dim OP As OptionParameter
    Function CreatePrint() As Object Implements Interfaces.ITIPrint.CreatePrint
        Dim ArrReportList As New ArrayList()
        Dim Total As Double = 0
        Dim al As New ArrayList
        Dim PrimaryKeysArray(1) As DataColumn
        Dim al1 As New ArrayList
        Dim strClientName As String = ""

        Try
            ' Open is called only when State is not Open, because calling Open on an already open
            ' DbConnection throws.
            Con = Helper.GetConnection
            If Con.State <> ConnectionState.Open Then
                Con.Open()
            End If

            Dim strErrorPath As String
            ' The printed transfer number is the series followed by the number with no separator.
            ' For example, series "TI" and number 42 give "TI42".
            Dim strTransferNo As String = Print_TransactionSeries & Print_TransactionNumber
            Dim strPrecisionFormat As String
            Dim strQtyFormat As String

            ' The header lookup keys on date, number, receiving store (SCode) and sending store
            ' (FSCode). The series is not passed, so it serves only for display.
            ParamTable = New Hashtable
            ParamTable.Add("fDate", Print_TransactionDate)
            ParamTable.Add("gNumber", Print_TransactionNumber)
            ParamTable.Add("SCode", Print_StoreCode)
            ParamTable.Add("FSCode", Print_FromStoreCode)
            Dim strValidationXmlString As String = TIPrintHelper.GetTransferInCopyHeader4Print(Con, ParamTable)

            ' A fresh table is built for the detail lookup, whose date key is gDate rather than
            ' the fDate used for the header.
            ParamTable = New Hashtable
            ParamTable.Add("gDate", Print_TransactionDate)
            ParamTable.Add("gNumber", Print_TransactionNumber)
            ParamTable.Add("SCode", Print_StoreCode)
            ParamTable.Add("FSCode", Print_FromStoreCode)
            Dim detailXmlString As String = TIPrintHelper.GetTransferInCopyDetail4Print(Con, ParamTable, 0, "0.00")
            ' The report is created before the header check, so it is returned even when nothing
            ' is found.
            Dim tiXtraReport As New XtraNorneno()

            ' The header helper returns the literal text "No Records" when nothing matches.
            ' Everything below runs only otherwise.
            If strValidationXmlString <> "No Records" Then
                ' Sending-store details arrive as an XML string. Only a string containing a
                ' StoreDetails element is parsed; anything else raises ApplicationException.
                Dim strFromStoreDetailsXmlString As String = GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", Print_FromStoreCode)
                Dim strFromStoreDetailsXmlDoc As XmlDocument
                If strFromStoreDetailsXmlString.Contains("<StoreDetails>") Then
                    strFromStoreDetailsXmlDoc = New XmlDocument()
                    strFromStoreDetailsXmlDoc.LoadXml(strFromStoreDetailsXmlString)
                Else
                    Throw New ApplicationException(strErrorPath & " - ssp_GetStoreDetails4PrintOut")
                End If
                Dim strFromStoreDetailsXmlNode As XmlNode = strFromStoreDetailsXmlDoc.DocumentElement.SelectSingleNode("//StoreDetails/Store")
                ' Attributes.ItemOf returns Nothing for a missing attribute, so every attribute read
                ' here must exist on the Store node or .Value throws.
                Dim strAddress1 As String = strFromStoreDetailsXmlNode.Attributes.ItemOf("Address1").Value
                Dim strAddress2 As String = strFromStoreDetailsXmlNode.Attributes.ItemOf("Address2").Value
                Dim strAddress3 As String = strFromStoreDetailsXmlNode.Attributes.ItemOf("Address3").Value
                Dim strLandline As String = strFromStoreDetailsXmlNode.Attributes.ItemOf("LandLine").Value
                strClientName = Setup.GetClientName(Con)
                Dim strFromStoreName As String = strFromStoreDetailsXmlNode.Attributes.ItemOf("StoreName").Value
                Dim strTIN As String = strFromStoreDetailsXmlNode.Attributes.ItemOf("TINNumber").Value
                Dim strCST As String = strFromStoreDetailsXmlNode.Attributes.ItemOf("CSTNumber").Value
                Dim strDL As String = strFromStoreDetailsXmlNode.Attributes.ItemOf("DLNumber").Value
                Dim strFromStoreBrandName As String = strFromStoreDetailsXmlNode.Attributes.ItemOf("StoreBrandName").Value

                ' Decimal places come from the sending store's Precision attribute. CInt throws if
                ' that value is not numeric, and the resulting format string is later placed in
                ' the report's Precision parameter.
                strPrecisionFormat = Helper.GetPrecision4FormatFnc(CInt(strFromStoreDetailsXmlNode.Attributes.ItemOf("Precision").Value))
                strQtyFormat = Helper.GetPrecision4XtraReportQty(Con, False, Print_FromStoreCode, False, Nothing, False, Nothing)
                ' The same procedure runs again for the receiving store (StoreCode). Its
                ' attributes fill the cellFrom cells and the TIN label further down.
                Dim strToStoreDetailsXmlString As String = GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", Print_StoreCode)
                Dim strStoreDetailsXmlDoc As XmlDocument
                If strToStoreDetailsXmlString.Contains("<StoreDetails>") Then
                    strStoreDetailsXmlDoc = New XmlDocument()
                    strStoreDetailsXmlDoc.LoadXml(strToStoreDetailsXmlString)
                Else
                    Throw New ApplicationException(strErrorPath & " - ssp_GetStoreDetails4PrintOut")
                End If
                Dim strStoreDetailsXmlNode As XmlNode = strStoreDetailsXmlDoc.DocumentElement.SelectSingleNode("//StoreDetails/Store")
                Dim strStoreAddress1 As String = strStoreDetailsXmlNode.Attributes.ItemOf("Address1").Value
                Dim strStoreAddress2 As String = strStoreDetailsXmlNode.Attributes.ItemOf("Address2").Value
                Dim strStoreAddress3 As String = strStoreDetailsXmlNode.Attributes.ItemOf("Address3").Value
                Dim strCustomerName As String = strStoreDetailsXmlNode.Attributes.ItemOf("StoreName").Value
                Dim strCCTIN As String = strStoreDetailsXmlNode.Attributes.ItemOf("TINNumber").Value
                Dim strCCCST As String = strStoreDetailsXmlNode.Attributes.ItemOf("CSTNumber").Value
                Dim strCCDL As String = strStoreDetailsXmlNode.Attributes.ItemOf("DLNumber").Value
                Dim strCCLand As String = strStoreDetailsXmlNode.Attributes.ItemOf("LandLine").Value
                Dim strStoreName As String = strStoreDetailsXmlNode.Attributes.ItemOf("StoreName").Value
                Dim strStoreBrandName As String = strStoreDetailsXmlNode.Attributes.ItemOf("StoreBrandName").Value
                Dim xm As XmlDocument
                xm = New XmlDocument
                xm.LoadXml(strValidationXmlString)

                Dim strerrornode As XmlNode

                ' strerrornode is the TransferIn element of the header XML. Its
                ' TransactionValidity, TransferInDate and Remarks attributes drive the title, the
                ' dates and the remarks.
                strerrornode = xm.DocumentElement.SelectSingleNode("//TransferInCopy/TransferIn")
                Dim strGreetings As String
                ' The footer text is the TOutFooterMsg option in group 1. When that option is
                ' store specific, the sending store's own value replaces it. If that store has no
                ' row (Option4StoreNotFoundException), the general value stays.
                OP = New OptionParameter("OptionGroupID=1 and ParameterKey='TOutFooterMsg'", Con)
                strGreetings = OP.ParameterValue
                If OP.IsStoreSpecific Then
                    Try
                        Dim so As New Option4Store("OptionGroupID=1 AND ParameterID=" & OP.ParameterID & " AND StoreCode=" & Print_FromStoreCode, Con)
                        strGreetings = so.StoreSpecificValue
                    Catch ex As Option4StoreNotFoundException
                        'do nothing
                    End Try
                End If
                ' The cellFrom cells are filled from the receiving store's details and the cellTo
                ' cells below from the sending store's, whatever their names suggest. Each part is
                ' appended only when non-empty, so a brand "" and name "X" leave just "X".
                If strStoreBrandName <> "" Then
                    tiXtraReport.cellFromStore.Text = strStoreBrandName & vbCrLf

                End If
                If strStoreName <> "" Then
                    tiXtraReport.cellFromStore.Text = tiXtraReport.cellFromStore.Text & strStoreName

                End If
                ' Address parts are joined with vbCrLf. Address1 starts the text, so with Address1
                ' empty the cell begins with Address2.
                If strStoreAddress1 <> "" Then
                    tiXtraReport.cellFromAddress.Text = strStoreAddress1 & vbCrLf
                End If
                If strStoreAddress2 <> "" Then
                    tiXtraReport.cellFromAddress.Text = tiXtraReport.cellFromAddress.Text & strStoreAddress2 & vbCrLf

                End If
                If strStoreAddress3 <> "" Then
                    tiXtraReport.cellFromAddress.Text = tiXtraReport.cellFromAddress.Text & strStoreAddress3
                End If
                ' Each identifier line is label plus value, trimmed and followed by vbCrLf, except
                ' DL, which ends the cell. Phone and TIN alone therefore leave a trailing line
                ' break.
                If strCCLand <> "" Then
                    tiXtraReport.cellFromPhone.Text = Trim("Phone : " & strCCLand) & vbCrLf
                End If
                If strCCTIN <> "" Then
                    tiXtraReport.cellFromPhone.Text = tiXtraReport.cellFromPhone.Text & Trim("TIN Number : " & strCCTIN & "") & vbCrLf
                End If
                If strCCCST <> "" Then
                    tiXtraReport.cellFromPhone.Text = tiXtraReport.cellFromPhone.Text & Trim("CST Number : " & strCCCST & "") & vbCrLf

                End If
                If strCCDL <> "" Then
                    tiXtraReport.cellFromPhone.Text = tiXtraReport.cellFromPhone.Text & Trim("DL Number  : " & strCCDL & "")
                End If
                Dim sbToStoreAddress As New StringBuilder
                ' This block mirrors the one above for the cellTo cells, using the sending store's
                ' brand, name, address, phone, TIN, CST and DL.
                If strFromStoreBrandName <> "" Then
                    tiXtraReport.cellToStoreName.Text = strFromStoreBrandName & vbCrLf

                End If
                If strFromStoreName <> "" Then
                    tiXtraReport.cellToStoreName.Text = tiXtraReport.cellToStoreName.Text & strFromStoreName

                End If
                If strAddress1 <> "" Then
                    tiXtraReport.cellToAddress1.Text = strAddress1 & vbCrLf
                End If
                If strAddress2 <> "" Then
                    tiXtraReport.cellToAddress1.Text = tiXtraReport.cellToAddress1.Text & strAddress2 & vbCrLf

                End If
                If strAddress3 <> "" Then
                    tiXtraReport.cellToAddress1.Text = tiXtraReport.cellToAddress1.Text & strAddress3
                End If
                If strLandline <> "" Then
                    tiXtraReport.cellToPhone.Text = Trim("Phone : " & strLandline) & vbCrLf
                End If
                If strTIN <> "" Then
                    tiXtraReport.cellToPhone.Text = tiXtraReport.cellToPhone.Text & Trim("TIN Number : " & strTIN & "") & vbCrLf
                End If
                If strCST <> "" Then
                    tiXtraReport.cellToPhone.Text = tiXtraReport.cellToPhone.Text & Trim("CST Number : " & strCST & "") & vbCrLf
                End If
                If strDL <> "" Then
                    tiXtraReport.cellToPhone.Text = tiXtraReport.cellToPhone.Text & Trim("DL Number  : " & strDL & "")
                End If

                ' TransactionValidity 0 shows the Type property after two blank lines, and 1 shows
                ' the cancelled caption. Any other value leaves CellHead as designed. The whole
                ' block is skipped when TransferIn carries no attributes.
                If strerrornode.Attributes.Count > 0 Then
                    If CDbl(strerrornode.Attributes.ItemOf("TransactionValidity").Value) = 0 Then
                        tiXtraReport.CellHead.Text = vbCrLf & vbCrLf & Type & vbCrLf
                    ElseIf CDbl(strerrornode.Attributes.ItemOf("TransactionValidity").Value) = 1 Then
                        tiXtraReport.CellHead.Text = " Transferin Copy  Cancelled"
                    End If

                    tiXtraReport.lblTONo.Text = ": " & strTransferNo
                    tiXtraReport.lblTODate.Text = " Date : " & strerrornode.Attributes.ItemOf("TransferInDate").Value
                    tiXtraReport.lblTOSeries.Text = ": " & Print_TransactionSeries
                    tiXtraReport.lblFrmStore.Text = ": " & strFromStoreName
                    tiXtraReport.lblToStore.Text = ": " & strStoreName
                End If

                Dim DSall As DataSet
                DSall = New DataSet("ProductDetail")
                ' The detail helper signals no lines with "No Record Found", a different text from
                ' the header's "No Records". In that case no data source or bindings are set.
                If detailXmlString <> "No Record Found" Then
                    Dim strReader As New StringReader(detailXmlString)
                    ' ReadXml infers the tables from the XML. A TransferinDetail table must
                    ' result, or the Tables lookup below returns Nothing and Rows throws.
                    DSall.ReadXml(strReader)

                    Dim rows As Integer
                    rows = DSall.Tables("TransferinDetail").Rows.Count
                    ' The grid is padded to five rows with blank rows. For example, 3 lines get 2
                    ' empty rows, and five or more lines get none.
                    If rows < 5 Then
                        Dim dr As DataRow
                        For n As Integer = 1 To 5 - rows
                            dr = DSall.Tables("TransferinDetail").NewRow()

                            DSall.Tables("TransferinDetail").Rows.Add(dr)

                        Next
                    End If
                    ' AcceptChanges marks the padding rows as unchanged, so they look like loaded
                    ' rows.
                    DSall.Tables("TransferinDetail").AcceptChanges()
                    DSall.AcceptChanges()
                    ' The report's DataMember and bindings below name the lines table ProductDetail.
                    DSall.Tables("TransferinDetail").TableName = "ProductDetail"

                    tiXtraReport.DataSource = DSall
                    tiXtraReport.DataMember = "ProductDetail"

                    ' Each cell binds through a "ProductDetail.Column" path, which relies on the
                    ' rename above.
                    tiXtraReport.CellSNo.DataBindings.Add("Text", DSall, "ProductDetail.SNo")

                    tiXtraReport.cellPName.DataBindings.Add("Text", DSall, "ProductDetail.ProductName")
                    ' The EAN cell shows AlphaBatchID instead of EANCode when the upper-cased
                    ' client name contains a fixed marker string.
                    If strClientName.ToUpper.Contains("DALDATRO") Then
                        tiXtraReport.CellEAN.DataBindings.Add("Text", DSall, "ProductDetail.AlphaBatchID")
                    Else
                        tiXtraReport.CellEAN.DataBindings.Add("Text", DSall, "ProductDetail.EANCode")
                    End If
                    tiXtraReport.cellArticle.DataBindings.Add("Text", DSall, "ProductDetail.Article")
                    tiXtraReport.cellColor.DataBindings.Add("Text", DSall, "ProductDetail.Color")
                    tiXtraReport.CellSize.DataBindings.Add("Text", DSall, "ProductDetail.Size")

                    tiXtraReport.cellQty.DataBindings.Add("Text", DSall, "ProductDetail.Quantity")
                    tiXtraReport.cellMRP.DataBindings.Add("Text", DSall, "ProductDetail.MRP")

                    tiXtraReport.cellAmount.DataBindings.Add("Text", DSall, "ProductDetail.GrossAmount")
                    tiXtraReport.Parameters("Precision").Value = strPrecisionFormat
                    tiXtraReport.cellTotalQty.DataBindings.Add("Text", DSall, "ProductDetail.Quantity")

                    Dim Tin As Boolean
                    Dim totamt As Double = 0
                    Dim i As Integer = 0
                    Tin = Helper.GetOptionValue(1, 20, Print_FromStoreCode, Con, Nothing)
                    ' The total sums GrossAmount over every row of the first table. Padding rows
                    ' hold DBNull, whose ToString is "", so they are skipped. For example, lines
                    ' of 120.5 and 79.5 plus three blank rows total 200.
                    For i = 0 To DSall.Tables(0).Rows.Count - 1
                        If DSall.Tables(0).Rows(i).Item("GrossAmount").ToString <> "" Then
                            totamt += DSall.Tables(0).Rows(i).Item("GrossAmount")
                        End If
                    Next
                    ' The format gives group separators and two decimals, so 12345.6 prints as
                    ' "12,345.60" under a culture using those separators.
                    tiXtraReport.cellTotalAmount.Text = Format(totamt, "##,##0.00")
                    tiXtraReport.lblCusName.Text = strFromStoreName
                    ' Trim removes only outer spaces, so empty address parts still leave their
                    ' commas. For example, "A", "" and "" give "A, ,".
                    tiXtraReport.lblCusAddress.Text = Trim(strAddress1 & ", " & strAddress2 & ", " & strAddress3)
                    ' The memo label uses the bare number without the series, unlike lblTONo
                    ' above.
                    tiXtraReport.lblTrNo.Text = "Transfer Memo No   : " & Print_TransactionNumber
                    tiXtraReport.lblTrDate.Text = "Date :" & strerrornode.Attributes.ItemOf("TransferInDate").Value
                    tiXtraReport.lblStore.Text = strStoreName
                    tiXtraReport.lblStrAddress.Text = Trim(strStoreAddress1 & ", " & strStoreAddress2 & ", " & strStoreAddress3)

                    If strCCTIN <> "" Then
                        tiXtraReport.lblDLNo.Text = Trim("TIN Number : " & strCCTIN & "")
                    End If
                    tiXtraReport.lblStatus.Text = "Goods received in good condition"
                    tiXtraReport.lblSign.Text = "Signature & Seal"

                    ' The Remarks attribute must exist on TransferIn, or Value throws. An empty
                    ' value clears the label.
                    If strerrornode.Attributes.ItemOf("Remarks").Value <> "" Then
                        tiXtraReport.lblRemarks.Text = "Remarks : " & strerrornode.Attributes.ItemOf("Remarks").Value
                    Else
                        tiXtraReport.lblRemarks.Text = ""
                    End If

                    ' MapPath goes through HttpContext.Current, so this needs a current web
                    ' request. The terms file is loaded only when it exists at that path;
                    ' otherwise the label keeps its designed content.
                    If File.Exists(System.Web.HttpContext.Current.Request.MapPath("/shopaid/transferinpages/transferins/Terms.rtf")) Then
                        tiXtraReport.lblTerms.LoadFile(System.Web.HttpContext.Current.Request.MapPath("/shopaid/transferinpages/transferins/Terms.rtf"))
                    End If
                    tiXtraReport.lblGreetings.Text = strGreetings
                End If
            End If
            ' The same report object is returned in all three outcomes: unfilled, header only, or
            ' header with lines.
            Return tiXtraReport
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' FromStoreCode has no Implements clause, so it cannot be set through ITIPrint and must be set
    ''' on torsaLio itself. It is the sending store, used as FSCode, for the cellTo details, for the
    ''' precision and for the footer option.
    ''' </summary>
    Public Property FromStoreCode() As Integer
        Get
            Return Print_FromStoreCode
        End Get
        Set(ByVal Value As Integer)
            Print_FromStoreCode = Value
        End Set
    End Property


    Public Property FilePath() As String Implements Interfaces.ITIPrint.FilePath
        Get
            Return Print_FilePath
        End Get
        Set(ByVal Value As String)
            Print_FilePath = Value
        End Set
    End Property

    Public Property ImagePath() As String Implements Interfaces.ITIPrint.ImagePath
        Get
            Return Print_ImagePath
        End Get
        Set(ByVal Value As String)
            Print_ImagePath = Value
        End Set
    End Property

    Public Property Mode() As String Implements Interfaces.ITIPrint.Mode
        Get
            Return Print_Mode
        End Get
        Set(ByVal Value As String)
            Print_Mode = Value
        End Set
    End Property

    ''' <summary>
    ''' StoreCode is the receiving store. It is sent as SCode and selects the store whose details
    ''' fill the cellFrom cells and the lblStore label.
    ''' </summary>
    Public Property StoreCode() As Integer Implements Interfaces.ITIPrint.StoreCode
        Get
            Return Print_StoreCode
        End Get
        Set(ByVal Value As Integer)
            Print_StoreCode = Value
        End Set
    End Property

    Public Property TerminalNumber() As Integer Implements Interfaces.ITIPrint.TerminalNumber
        Get
            Return Print_TerminalNumber
        End Get
        Set(ByVal Value As Integer)
            Print_TerminalNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' TransactionDate is sent as both fDate and gDate. The dates printed on the report come from
    ''' the TransferInDate attribute instead.
    ''' </summary>
    Public Property TransactionDate() As Date Implements Interfaces.ITIPrint.TransactionDate
        Get
            Return Print_TransactionDate
        End Get
        Set(ByVal Value As Date)
            Print_TransactionDate = Value
        End Set
    End Property

    ''' <summary>
    ''' TransactionNumber is a lookup key (gNumber) for both queries and is also printed in the
    ''' transfer and memo labels.
    ''' </summary>
    Public Property TransactionNumber() As Integer Implements Interfaces.ITIPrint.TransactionNumber
        Get
            Return Print_TransactionNumber
        End Get
        Set(ByVal Value As Integer)
            Print_TransactionNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' TransactionSeries takes no part in either lookup. It only appears in the printed transfer
    ''' number and the series label.
    ''' </summary>
    Public Property TransactionSeries() As String Implements Interfaces.ITIPrint.TransactionSeries
        Get
            Return Print_TransactionSeries
        End Get
        Set(ByVal Value As String)
            Print_TransactionSeries = Value
        End Set
    End Property

    ''' <summary>
    ''' Type is printed as the title only when TransactionValidity is 0.
    ''' </summary>
    Public Property Type() As String Implements Interfaces.ITIPrint.Type
        Get
            Return Print_Type
        End Get
        Set(ByVal Value As String)
            Print_Type = Value
        End Set
    End Property
End Class
