' Builds a filled print report for one IPO, chosen by date, series, number, store code and mode.
' Callers set the properties first and then call CreatePrint. CreatePrint opens the shared
' connection and fetches header and detail XML through IPOPrintHelper. It loads that XML into two
' DataSets and fills the warehouse and store address blocks from ssp_GetStoreDetails4PrintOut. It
' then binds the product rows, writes the totals and loads an RTF terms file, and the Finally
' block closes the connection.
Imports System.Xml
Imports Fennoren.Shopaid.Interfaces
Imports Fennoren.Web.Util4POPrint
Imports Fennoren.Web.Util4IPOPrint


Public Class BrasaRo
    Implements IPOPrint

    Dim m_FilePath As String
    Dim m_ImagePath As String

    ''' <summary>
    ''' m_Mode is passed through CInt as the RCode parameter, so it must hold text that converts to
    ''' an integer, such as "3".
    ''' </summary>
    Dim m_Mode, m_IPOSeries, m_Type As String
    ''' <summary>
    ''' Set through TransactionDate and formatted into m_date before either helper call.
    ''' </summary>
    Dim m_IPODate As Date
    ''' <summary>
    ''' m_IPONumber is appended to m_IPOSeries for the printed number, so series "A" and number 12
    ''' print as "A12". m_StoreCode picks the customer store block and the terms file name.
    ''' </summary>
    Dim m_IPONumber, m_TerminalNumber, m_StoreCode As Integer
    ''' <summary>
    ''' Passed unchanged to both the header and the detail helper calls.
    ''' </summary>
    Dim m_isPending As Boolean

    ''' <summary>
    ''' Held as a field so the Finally block in CreatePrint can close whichever connection the Try
    ''' block opened.
    ''' </summary>
    Dim Con As Common.DbConnection

    Dim m_date As String

    ''' <summary>
    ''' Queries the header first and the details second. When the header names a record, it fills
    ''' the report's cells and bindings in place. The same report object is returned whether or not
    ''' it was filled.
    ''' </summary>
    Public Function CreatePrint() As Object Implements Shopaid.Interfaces.IPOPrint.CreatePrint


        Dim SLANo As String = ""
        Dim PercentValue As Double = 0
        Dim strDocType As String
        Dim SaleReturnPrint As Object
        Dim cusReader As XmlReader
        Dim CusDoc As XmlDocument
        Dim CusNode As XmlNode
        Dim strReturn As String
        Dim strResult As String
        Dim CusName As String
        Dim dsProducts As DataSet
        Dim dsMaster As DataSet

        Dim TransferStoreName As String
        Dim StrCSTNo As String
        Dim StrTinNo As String
        Dim strPrecision As String
        Dim strPrecision1 As String
        Dim StrIPONo As String
        Dim StoreName As String
        Dim drProduct As DataRow

        Dim IntHeight As Integer

        Dim objPO As RIPO4IxviBex
        Dim RptPath As String
        Dim hsh As Hashtable

        Dim strNumber As String
        Dim qty As Double = 0
        Dim intMaxRows As Integer
        Dim objCusAdd As System.Text.StringBuilder = New System.Text.StringBuilder
        Dim cusElement As XmlNode
        Dim strAddress As System.Text.StringBuilder = New System.Text.StringBuilder
        Dim strConvertedToPo As String
        Dim objHeaderMessage As String
        Dim sbIPoSeries As New System.Text.StringBuilder
        Dim sbPrintPage As New System.Text.StringBuilder
        Dim strCus As System.IO.StringReader

        Dim totalAmount As Double = 0
        Dim totalQty As Double
        Try

            ' Only the presence of a non-empty EnableIPOConnection setting matters, not its value:
            ' a setting of "0" still selects the carry-bag connection.
            Dim isEnableIPOConnection As String = "0"
            If (System.Configuration.ConfigurationManager.AppSettings("EnableIPOConnection") IsNot Nothing) AndAlso System.Configuration.ConfigurationManager.AppSettings.Item("EnableIPOConnection") <> "" Then
                isEnableIPOConnection = "1"
            End If

            If isEnableIPOConnection = "1" Then
                Con = Web.Help.Helper.GetCarryBagConnection()
            Else
                Con = Web.Help.Helper.GetConnection()
            End If
            ' The connection is opened only if the helper returned it unopened. Every later query
            ' in this method uses it.
            If Con.State <> ConnectionState.Open Then Con.Open()

            objPO = New RIPO4IxviBex()
            hsh = New Hashtable()

            ' Gives the date as a four-digit year, two-digit month and two-digit day joined by
            ' hyphens, and both hashtables send it as gDate.
            m_date = Format(m_IPODate, "yyyy-MM-dd")

            'Get IPO Number
            hsh.Add("gDate", m_date)
            ' The header lookup also receives TransID 61. The detail lookup below receives the
            ' same keys without it.
            hsh.Add("gSeries", m_IPOSeries)
            hsh.Add("gNumber", m_IPONumber)
            hsh.Add("SCode", m_StoreCode)

            ' A Mode that is not numeric throws here. The Catch block rethrows the error, and
            ' Finally still closes the connection.
            hsh.Add("RCode", CInt(m_Mode))
            hsh.Add("TransID", 61)

            ' Returns header XML, or the text "No Record Found", which is tested after the detail
            ' call.
            strConvertedToPo = Web.Util4IPOPrint.IPOPrintHelper.GetInternalPOCopyHeader4Print(Con, hsh, m_isPending)

            StrIPONo = m_IPOSeries & m_IPONumber

            'Get  Details
            hsh = New Hashtable()
            hsh.Add("gDate", m_date)
            hsh.Add("gSeries", m_IPOSeries)
            hsh.Add("gNumber", m_IPONumber)
            hsh.Add("SCode", m_StoreCode)

            hsh.Add("RCode", CInt(m_Mode))

            ' The last argument, 0, is passed as-is to the detail helper.
            strReturn = Web.Util4IPOPrint.IPOPrintHelper.GetInternalPOCopyDetail4Print(Con, hsh, m_isPending, 0)

            ' When the header reports no record, all filling is skipped and the report comes back
            ' with only its design-time content.
            If strConvertedToPo <> "No Record Found" Then
                strCus = New System.IO.StringReader(strConvertedToPo)


                dsMaster = New DataSet
                ' ReadXml infers the tables from the XML. Row 0 of the first table is read below
                ' as the single header row.
                dsMaster.ReadXml(strCus)

                strCus = New System.IO.StringReader(strReturn)


                dsProducts = New DataSet
                dsProducts.ReadXml(strCus)
                ' The rename lets the report's DataMember and the "Product.column" binding paths
                ' below find this table.
                dsProducts.Tables(0).TableName = "Product"

                ' The warehouse block runs only for a nonzero WarehouseCode. With zero, the
                ' warehouse name and address cells keep their design-time text. A reply without
                ' a StoreDetails element stops the print, with the header XML and the procedure
                ' name in the message.
                If dsMaster.Tables(0).Rows(0)("WarehouseCode") <> 0 Then
                    strResult = Web.Util4POPrint.POPrintHelper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", dsMaster.Tables(0).Rows(0)("WarehouseCode"))

                    ' The reply is checked for a StoreDetails element before LoadXml, so an
                    ' unexpected reply becomes an ApplicationException instead of an XML parse
                    ' error.
                    If strResult.Contains("<StoreDetails>") Then
                        CusDoc = New XmlDocument
                        CusDoc.LoadXml(strResult)


                    Else
                        Throw New ApplicationException(strConvertedToPo & " - ssp_GetStoreDetails4PrintOut")
                    End If

                    ' The XPath returns the first Store element under StoreDetails. Every
                    ' attribute read below comes from that one element.
                    cusElement = CusDoc.DocumentElement.SelectSingleNode("//StoreDetails/Store")

                    ' A non-empty brand name is preferred over the plain store name. The chosen
                    ' value is reused in the "For" label near the end.
                    If cusElement.Attributes("StoreBrandName").Value <> "" Then
                        TransferStoreName = cusElement.Attributes("StoreBrandName").Value

                    Else
                        TransferStoreName = cusElement.Attributes("StoreName").Value
                    End If


                    objPO.cellStoreBrandName.Text = TransferStoreName

                    ' Each non-empty address line ends with a comma and CRLF. The city line
                    ' becomes "City - Pincode." when both are present and "City." otherwise, so
                    ' city "X" with an empty pincode gives "X.".
                    If cusElement.Attributes("Address1").Value <> "" Then
                        objCusAdd.Append(cusElement.Attributes("Address1").Value & "," & vbCrLf)
                    End If
                    If cusElement.Attributes("Address2").Value <> "" Then
                        objCusAdd.Append(cusElement.Attributes("Address2").Value & "," & vbCrLf)
                    End If
                    If cusElement.Attributes("Address3").Value <> "" Then
                        objCusAdd.Append(cusElement.Attributes("Address3").Value & "," & vbCrLf)
                    End If
                    If cusElement.Attributes("CityName").Value <> "" And cusElement.Attributes("Pincode").Value <> "" Then
                        objCusAdd.Append(cusElement.Attributes("CityName").Value & " - " & cusElement.Attributes("Pincode").Value & "." & vbCrLf)
                    Else
                        objCusAdd.Append(cusElement.Attributes("CityName").Value & "." & vbCrLf)
                    End If
                    ' Both numbers share one line. With only one, that one is written. With
                    ' neither, only the CRLF that follows is added, which leaves an empty line.
                    If cusElement.Attributes("Mobile").Value <> "" And cusElement.Attributes("LandLine").Value <> "" Then
                        objCusAdd.Append("Mobile : " & cusElement.Attributes("Mobile").Value & " , Telephone No : " & cusElement.Attributes("LandLine").Value)
                    Else
                        If cusElement.Attributes("Mobile").Value <> "" Then
                            objCusAdd.Append("Mobile : " & cusElement.Attributes("Mobile").Value & " ")
                        ElseIf cusElement.Attributes("LandLine").Value <> "" Then
                            objCusAdd.Append("Telephone No : " & cusElement.Attributes("LandLine").Value & " ")
                        End If
                    End If
                    objCusAdd.Append(vbCrLf)
                    ' Fax and email follow the same one-line, either-one or blank-line pattern as
                    ' the phone numbers.
                    If cusElement.Attributes("Fax").Value <> "" And cusElement.Attributes("Email").Value <> "" Then
                        objCusAdd.Append("Fax : " & cusElement.Attributes("Fax").Value & " , Email : " & cusElement.Attributes("Email").Value)
                    Else
                        If cusElement.Attributes("Fax").Value <> "" Then
                            objCusAdd.Append("Fax : " & cusElement.Attributes("Fax").Value & " ")
                        ElseIf cusElement.Attributes("Email").Value <> "" Then
                            objCusAdd.Append("Email :  " & cusElement.Attributes("Email").Value & " ")
                        End If
                    End If

                    objCusAdd.Append(vbCrLf)
                    ' The TIN and CST lines are added only when their values are non-empty, each
                    ' ending in its own CRLF.
                    If cusElement.Attributes("TINNumber").Value <> "" Then
                        objCusAdd.Append("TIN : " & cusElement.Attributes("TINNumber").Value & vbCrLf)
                    End If

                    If cusElement.Attributes("CSTNumber").Value <> "" Then
                        objCusAdd.Append("CST : " & cusElement.Attributes("CSTNumber").Value & vbCrLf)
                    End If
                    objPO.CellStoreAddress.Text = objCusAdd.ToString()
                End If

                ' A per-store option overrides the heading. An empty result falls back to the
                ' fixed invoice heading.
                objHeaderMessage = Web.Help.Helper.GetOptionValue4ParamKey("IPOHeaderMessage", m_StoreCode, Con, Nothing)
                If objHeaderMessage <> "" Then
                    objPO.lblHeaderMsg.Text = objHeaderMessage
                Else
                    objPO.lblHeaderMsg.Text = "TAX / CST INVOICE"
                End If

                ' A new builder keeps the warehouse address text out of the customer address.
                objCusAdd = New System.Text.StringBuilder()
                ' Same procedure and reply check as the warehouse lookup, but keyed by
                ' m_StoreCode. The result fills the customer name and address cells.
                If m_StoreCode <> 0 Then
                    strResult = Web.Util4POPrint.POPrintHelper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", m_StoreCode)

                    If strResult.Contains("<StoreDetails>") Then
                        CusDoc = New XmlDocument
                        CusDoc.LoadXml(strResult)


                    Else
                        Throw New ApplicationException(strConvertedToPo & " - ssp_GetStoreDetails4PrintOut")
                    End If
                    cusElement = CusDoc.DocumentElement.SelectSingleNode("//StoreDetails/Store")
                End If

                ' Formats the address exactly as the warehouse block does, but writes to the
                ' customer cells.
                If m_StoreCode <> 0 Then
                    If cusElement.Attributes("StoreBrandName").Value <> "" Then
                        CusName = cusElement.Attributes("StoreBrandName").Value

                    Else
                        CusName = cusElement.Attributes("StoreName").Value
                    End If


                    objPO.cellCustomerName.Text = CusName


                    If cusElement.Attributes("Address1").Value <> "" Then
                        objCusAdd.Append(cusElement.Attributes("Address1").Value & "," & vbCrLf)
                    End If
                    If cusElement.Attributes("Address2").Value <> "" Then
                        objCusAdd.Append(cusElement.Attributes("Address2").Value & "," & vbCrLf)
                    End If
                    If cusElement.Attributes("Address3").Value <> "" Then
                        objCusAdd.Append(cusElement.Attributes("Address3").Value & "," & vbCrLf)
                    End If
                    If cusElement.Attributes("CityName").Value <> "" And cusElement.Attributes("Pincode").Value <> "" Then
                        objCusAdd.Append(cusElement.Attributes("CityName").Value & " - " & cusElement.Attributes("Pincode").Value & "." & vbCrLf)
                    Else
                        objCusAdd.Append(cusElement.Attributes("CityName").Value & "." & vbCrLf)
                    End If
                    If cusElement.Attributes("Mobile").Value <> "" And cusElement.Attributes("LandLine").Value <> "" Then
                        objCusAdd.Append("Mobile : " & cusElement.Attributes("Mobile").Value & " , Telephone No : " & cusElement.Attributes("LandLine").Value)
                    Else
                        If cusElement.Attributes("Mobile").Value <> "" Then
                            objCusAdd.Append("Mobile : " & cusElement.Attributes("Mobile").Value & " ")
                        ElseIf cusElement.Attributes("LandLine").Value <> "" Then
                            objCusAdd.Append("Telephone No : " & cusElement.Attributes("LandLine").Value & " ")
                        End If
                    End If

                    objCusAdd.Append(vbCrLf)
                    If cusElement.Attributes("Fax").Value <> "" And cusElement.Attributes("Email").Value <> "" Then
                        objCusAdd.Append("Fax : " & cusElement.Attributes("Fax").Value & " , Email : " & cusElement.Attributes("Email").Value)
                    Else
                        If cusElement.Attributes("Fax").Value <> "" Then
                            objCusAdd.Append("Fax : " & cusElement.Attributes("Fax").Value & " ")
                        ElseIf cusElement.Attributes("Email").Value <> "" Then
                            objCusAdd.Append("Email :  " & cusElement.Attributes("Email").Value & " ")
                        End If
                    End If
                    objCusAdd.Append(vbCrLf)
                    If cusElement.Attributes("TINNumber").Value <> "" Then
                        objCusAdd.Append("TIN : " & cusElement.Attributes("TINNumber").Value & vbCrLf)
                    End If

                    If cusElement.Attributes("CSTNumber").Value <> "" Then
                        objCusAdd.Append("CST : " & cusElement.Attributes("CSTNumber").Value & vbCrLf)
                    End If
                    objPO.cellCusAddress.Text = objCusAdd.ToString()
                End If

                objPO.CellIPONo.Text = "IPO NO : " & StrIPONo

                ' IPoDateNew is printed as the header XML supplies it, not from m_date.
                objPO.CellDate.Text = "IPO Date : " & dsMaster.Tables(0).Rows(0)("IPoDateNew")


                strPrecision = Web.Help.Helper.GetPrecision4Trans()

                ' The report precision string is the format argument of the Rate and Amount
                ' bindings below.
                strPrecision1 = Web.Help.Helper.GetPrecision4Reports()

                objPO.cellrod.Text = Format((qty), "FIXED")
                ' Val turns the column text into a Double, and "Fixed" prints at least one digit
                ' before the point and two after, so 1234.5 shows as "1234.50".
                objPO.cellTotal.Text = Format(Val(dsMaster.Tables(0).Rows(0)("TotalAmount")), "FIXED")
                objPO.CellTaxAmt1.Text = Format(Val(dsMaster.Tables(0).Rows(0)("TotalVat")), "FIXED")
                ' The amount in words comes from the header TotalAmount, not from the row sum
                ' computed below.
                objPO.CellAmountInWords.Text = Web.Help.Helper.AmountInWords(Val(dsMaster.Tables(0).Rows(0)("TotalAmount")))

                ' The real row count is captured before padding and later printed as the item
                ' count.
                intMaxRows = dsProducts.Tables(0).Rows.Count

                ' Pads the table to five rows with blank rows so the grid has a minimum height.
                ' Two real rows get three blanks, and seven real rows get none.
                If intMaxRows < 5 Then
                    For intI As Integer = 1 To 5 - intMaxRows
                        drProduct = dsProducts.Tables(0).NewRow()
                        dsProducts.Tables(0).Rows.Add(drProduct)
                    Next
                End If

                ' AcceptChanges marks the padded rows as unchanged, like the loaded rows, before
                ' the table is bound.
                dsProducts.Tables(0).AcceptChanges()
                dsProducts.AcceptChanges()
                objPO.DataSource = dsProducts
                objPO.DataMember = "Product"

                ' Each binding path is "table.column", which resolves against the table renamed to
                ' Product above.
                objPO.cellSno.DataBindings.Add("Text", dsProducts, "Product.Sno")
                objPO.CellPCode.DataBindings.Add("Text", dsProducts, "Product.ProductCode")

                objPO.cellProductName.DataBindings.Add("Text", dsProducts, "Product.ProductName")
                objPO.cellQty.DataBindings.Add("Text", dsProducts, "Product.QuantityWithSaleUnit")
                objPO.cellUnit.DataBindings.Add("Text", dsProducts, "Product.UOMUnit")
                objPO.celltax.DataBindings.Add("Text", dsProducts, "Product.TaxDescription")
                objPO.cellRate.DataBindings.Add("Text", dsProducts, "Product.PurchasePrice", strPrecision1)
                objPO.cellAmount.DataBindings.Add("Text", dsProducts, "Product.TotalPrice", strPrecision1)

                ' Sums the detail rows, skipping DBNull values, which the blank padded rows hold.
                ' Rows of 100 and 50.5 plus three blanks total 150.5 and print as "150.50".
                totalAmount = 0
                totalQty = 0
                For Each crow As DataRow In dsProducts.Tables(0).Rows

                    totalAmount = totalAmount + IIf(IsDBNull(crow("TotalPrice")), 0, crow("TotalPrice"))
                    totalQty = totalQty + IIf(IsDBNull(crow("QuantityWithSaleUnit")), 0, crow("QuantityWithSaleUnit"))
                Next

                objPO.CellTotalAmount.Text = Format((totalAmount), "FIXED")
                ' Uses the count taken before padding, so the padded blank rows are not counted as
                ' items.
                objPO.celltotItems.Text = intMaxRows
                objPO.cellTotalQty.Text = Format((totalQty), "FIXED")
                ' TransferStoreName is set only in the warehouse block. With a zero WarehouseCode
                ' it stays Nothing, and the label reads just "For ".
                objPO.lblForStoreBrand.Text = "For " & TransferStoreName

                ' A store-specific RTF named after the store code, such as Terms/12.rtf under the
                ' client folder with spaces removed, wins over the shared Terms.rtf. If neither
                ' exists, no terms are loaded.
                If System.IO.File.Exists(System.Web.HttpContext.Current.Request.MapPath("/shopaid/internalpopages/" & Replace(Shopaid.Data4Sql.Setup.GetClientName(Con), " ", "") & "/Terms/" & m_StoreCode & ".rtf")) Then
                    objPO.XrRTFTerms.LoadFile(System.Web.HttpContext.Current.Server.MapPath("/shopaid/internalpopages/" & Replace(Shopaid.Data4Sql.Setup.GetClientName(Con), " ", "") & "/Terms/" & m_StoreCode & ".rtf"))

                ElseIf System.IO.File.Exists(System.Web.HttpContext.Current.Request.MapPath("/shopaid/internalpopages/" & Replace(Shopaid.Data4Sql.Setup.GetClientName(Con), " ", "") & "/Terms/Terms.rtf")) Then
                    objPO.XrRTFTerms.LoadFile(System.Web.HttpContext.Current.Server.MapPath("/shopaid/internalpopages/" & Replace(Shopaid.Data4Sql.Setup.GetClientName(Con), " ", "") & "/Terms/Terms.rtf"))
                End If

                ' Remarks are prefixed with a fixed label and printed as stored in the header row.
                objPO.lblRemarks.Text = "Remarks : " & dsMaster.Tables(0).Rows(0)("Remarks")
            End If
            ' The report object is returned even when the header reported no record.
            Return objPO
        Catch ex As Exception
            ' Errors go back to the caller, and Finally closes the connection on both the success
            ' and the error paths.
            Throw ex
        Finally
            ' Checks the state first so that a connection that is already closed is not closed
            ' again.
            If Con.State <> ConnectionState.Closed Then Con.Close()
        End Try
    End Function
    Public Property FilePath() As String Implements Shopaid.Interfaces.IPOPrint.FilePath
        Get
            Return m_FilePath
        End Get
        Set(ByVal Value As String)
            m_FilePath = Value
        End Set
    End Property

    Public Property ImagePath() As String Implements Shopaid.Interfaces.IPOPrint.ImagePath
        Get
            Return m_ImagePath
        End Get
        Set(ByVal Value As String)
            m_ImagePath = Value
        End Set
    End Property

    ''' <summary>
    ''' CreatePrint passes this flag to both the header and the detail helpers, so it must be set
    ''' before CreatePrint is called.
    ''' </summary>
    Public Property IsPending() As Boolean Implements Shopaid.Interfaces.IPOPrint.IsPending
        Get
            Return m_isPending
        End Get
        Set(ByVal Value As Boolean)
            m_isPending = Value
        End Set
    End Property

    ''' <summary>
    ''' Read by CreatePrint through CInt, so a non-numeric value makes the print throw.
    ''' </summary>
    Public Property Mode() As String Implements Shopaid.Interfaces.IPOPrint.Mode
        Get
            Return m_Mode
        End Get
        Set(ByVal Value As String)
            m_Mode = Value
        End Set
    End Property

    ''' <summary>
    ''' A nonzero code fills the customer block and picks the store-specific terms file. Zero skips
    ''' the customer block.
    ''' </summary>
    Public Property StoreCode() As Integer Implements Shopaid.Interfaces.IPOPrint.StoreCode
        Get
            Return m_StoreCode
        End Get
        Set(ByVal Value As Integer)
            m_StoreCode = Value
        End Set
    End Property

    Public Property TerminalNumber() As Integer Implements Shopaid.Interfaces.IPOPrint.TerminalNumber
        Get
            Return m_TerminalNumber
        End Get
        Set(ByVal Value As Integer)
            m_TerminalNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Backs m_IPODate, which CreatePrint formats into the gDate parameter.
    ''' </summary>
    Public Property TransactionDate() As Date Implements Shopaid.Interfaces.IPOPrint.TransactionDate
        Get
            Return m_IPODate
        End Get
        Set(ByVal Value As Date)
            m_IPODate = Value
        End Set
    End Property

    ''' <summary>
    ''' Used both as the gNumber parameter and as the number part of the printed IPO number.
    ''' </summary>
    Public Property TransactionNumber() As Integer Implements Shopaid.Interfaces.IPOPrint.TransactionNumber
        Get
            Return m_IPONumber
        End Get
        Set(ByVal Value As Integer)
            m_IPONumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Used both as the gSeries parameter and as the prefix of the printed IPO number.
    ''' </summary>
    Public Property TransactionSeries() As String Implements Shopaid.Interfaces.IPOPrint.TransactionSeries
        Get
            Return m_IPOSeries
        End Get
        Set(ByVal Value As String)
            m_IPOSeries = Value
        End Set
    End Property

    Public Property Type() As String Implements Shopaid.Interfaces.IPOPrint.Type
        Get
            Return m_Type
        End Get
        Set(ByVal Value As String)
            m_Type = Value
        End Set
    End Property
End Class
