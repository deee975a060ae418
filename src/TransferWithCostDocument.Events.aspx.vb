' Handles the postback events of a page that edits an inventory transfer document carrying cost
' (price, discount and VAT per line). Document-level buttons (cancel, approve) first work out the
' document and shop IDs, call LoadNewDocument, then run the action; on success they redirect to
' the page in Action=2 mode with the IDs from the hidden fields plus pms_url, and on failure they
' show msg in msgResponse and pass it to CheckForWorkingDocument. Line editing follows the Action
' query value: 2 adds a line and 3 updates one, after stock and request-amount limits are checked.
' Input change events pass a FocusControl value to InitailMaterialInControl or
' SetMaterialInControl. The search, template, print and edit buttons open popups by registering
' startup scripts under the key "KEY".
Imports POSMySQL.POSControl
Imports POSMySQL.POSUtil
Imports POSInventoryPOROModule
Imports ClsWebInventory

Partial Class Inventory_TransferWithCostDocument
    Inherits System.Web.UI.Page

    Protected WithEvents txtInvoice As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' ddlToInv's selected value is sent to several popups as selToInvID, next to ddlInv's value as
    ''' selInvID.
    ''' </summary>
    Protected WithEvents ddlToInv As System.Web.UI.WebControls.DropDownList

    ''' <summary>
    ''' Tells InitailMaterialInControl, SetMaterialInControl and ShowReport which input triggered
    ''' the call. Initail (-1) is the value passed to ShowReport after an approval that skips the
    ''' redirect.
    ''' </summary>
    Public Enum FocusControl
        Initail = -1
        Code = 0
        Amount = 1
        Price = 2
        Unit = 3
        Discount = 4
        isDiscount = 5
        VAT = 6
    End Enum

    ''' <summary>
    ''' Loads the document and cancels it, then reloads the page in Action=2 mode on success.
    ''' </summary>
    Protected Sub btnCancelDocment_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelDocment.ServerClick
        Dim msg As String = ""
        Dim DocID As Integer = 0
        Dim DocShopID As Integer = 0

        ' With no Action, or Action=1, the IDs come from the hidden fields for the document
        ' already on the page. Any other Action reads DocumentID and DocumentShopID from the query
        ' string, and a missing one stays 0.
        If Request.QueryString.Item("Action") Is Nothing Or Request.QueryString.Item("Action") = 1 Then
            DocID = hdfDocumentID.Value
            DocShopID = hdfDocumentShopID.Value
        Else
            If Request.QueryString.Item("DocumentID") IsNot Nothing Then DocID = CInt(Request.QueryString.Item("DocumentID"))
            If Request.QueryString.Item("DocumentShopID") IsNot Nothing Then DocShopID = CInt(Request.QueryString.Item("DocumentShopID"))
        End If
        'Load New Document
        If LoadNewDocument(DocShopID, DocID, 0, 0, msg) = True Then 'no template to selected
            ' This runs only if LoadNewDocument returned True, so a failed load does nothing
            ' visible here. Its message is left in msg but not shown.
            If CancelDocment(msg) = False Then
                msgResponse.Text = msg
                CheckForWorkingDocument(staffID, msg)
            Else
                ' The redirect uses the hidden-field IDs, not the local DocID and DocShopID.
                Response.Redirect("TransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
            End If
        End If
    End Sub

    Protected Sub btnSeachDocument_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeachDocument.ServerClick
        Dim script As String = ""
        ' Each page value is URL-encoded before it goes into the JavaScript string. pms_url is
        ' appended exactly as it stands.
        script = "window.open('SearchTranferOrRequestDocument.aspx?RequestFormID=TransferWithCostDocument&DocumentID=" & System.Web.HttpUtility.UrlEncode(hdfDocumentID.Value) & "&DocumentShopID=" & System.Web.HttpUtility.UrlEncode(hdfDocumentShopID.Value) & "&selInvID=" & System.Web.HttpUtility.UrlEncode(ddlInv.SelectedValue) & "&selToInvID=" & System.Web.HttpUtility.UrlEncode(ddlToInv.SelectedValue) & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        ' ASP.NET registers only the first script for a given type and key in one request, so a
        ' second "KEY" script in the same postback would be dropped.
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", script, True)
    End Sub

    Protected Sub txtCode_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCode.TextChanged
        ' A changed material code goes through InitailMaterialInControl. The other inputs below
        ' call SetMaterialInControl with the current code and False.
        InitailMaterialInControl(FocusControl.Code)
    End Sub

    Protected Sub txtAmount_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAmount.TextChanged
        SetMaterialInControl(FocusControl.Amount, txtCode.Text, False)
    End Sub

    Protected Sub txtPricePerUnit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPricePerUnit.TextChanged
        SetMaterialInControl(FocusControl.Price, txtCode.Text, False)
    End Sub

    Protected Sub txtDiscount_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDiscount.TextChanged
        SetMaterialInControl(FocusControl.Discount, txtCode.Text, False)
    End Sub

    Protected Sub ddlDiscount_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlDiscount.SelectedIndexChanged
        SetMaterialInControl(FocusControl.isDiscount, txtCode.Text, False)
    End Sub

    Protected Sub ddlVAT_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlVAT.SelectedIndexChanged
        SetMaterialInControl(FocusControl.VAT, txtCode.Text, False)
    End Sub

    ''' <summary>
    ''' Saves the material line being edited: parses the inputs, enforces the stock and request
    ''' limits, then adds or updates the line depending on Action.
    ''' </summary>
    Protected Sub btnSaveMaterial_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveMaterial.ServerClick
        Dim msg As String = ""
        Dim Amount As Decimal = 0
        Dim Price As Decimal = 0
        Dim Discount_Percent As Decimal = 0
        Dim Discount_Baht As Decimal = 0
        Try

            ' A blank or non-numeric amount or price is kept as 0 and is not rejected.
            If IsNumeric(txtAmount.Text) Then Amount = CDec(txtAmount.Text)
            If IsNumeric(txtPricePerUnit.Text) Then Price = CDec(txtPricePerUnit.Text)

            ' Only one discount field gets a value. A selection value of 2 treats txtDiscount as a
            ' percent, and any other value treats it as baht. Example: "10" with value 2 gives
            ' Discount_Percent 10 and Discount_Baht 0.
            If ddlDiscount.SelectedValue = 2 Then
                'Discount as percent
                If IsNumeric(txtDiscount.Text) Then Discount_Percent = CDec(txtDiscount.Text)
            Else
                'Discount as baht
                If IsNumeric(txtDiscount.Text) Then Discount_Baht = CDec(txtDiscount.Text)
            End If
            Dim dtData As New DataTable
            Dim iAllowTranfer As Integer = 0
            ' The property table's flag controls whether a transfer may exceed stock on hand. With
            ' no row the flag is taken as 0, so the limit applies.
            dtData = objDB.List("SELECT AllowTranferWhenNoMaterialInStock FROM property", objCnn)
            If dtData.Rows.Count > 0 Then iAllowTranfer = dtData.Rows(0)("AllowTranferWhenNoMaterialInStock") Else iAllowTranfer = 0
            If iAllowTranfer = 0 Then 'ห้ามขายเกิน
                ' Example: hdfStockOnHand "5" and an amount of 6 show the alert and return before
                ' anything is saved. An amount of 5 passes.
                If Amount > hdfStockOnHand.Value Then
                    Page.ClientScript.RegisterStartupScript(Me.GetType(), "StockAlert", "alert('! สต๊อกสินค้าไม่เพียงพอต่อการโอนย้าย กรุณาตรวจสอบสต๊อกสินค้าอีกครั้ง');", True)
                    Return
                End If
            End If

            ' Action=2 appends a new line. Action=3 replaces the line at hdfIndexList. Any other
            ' Action value passes the checks and then saves nothing.
            If Request.QueryString.Item("Action") = 2 Then
                ' The unit combo's value is reduced to its large-unit ID. The stock shown in
                ' lbMaterialStock is passed along as text.
                If AddMaterialInDocDetial(hdfMaterialID.Value, Amount, RetrieveUnitLargeIDFromUnitCombo(ddlUnit.SelectedValue), Price, Discount_Baht, Discount_Percent, ddlVAT.SelectedValue, lbMaterialStock.Text, msg) = True Then
                    Response.Redirect("TransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                Else
                    msgResponse.Text = msg
                    CheckForWorkingDocument(staffID, msg)
                End If
            ElseIf Request.QueryString.Item("Action") = 3 Then
                If docTypeProperty.IsUseCompareForm AndAlso docTypeProperty.CanReceiveAmountUpToPercent > 0 Then
                    ' มีการตั้งค่าให้สามารถโอนย้ายได้มากกว่าวัสดุใบขอได้เป็น% เท่านี้  
                    ' ตรวจสอบเช็คว่า จำนวนที่โอนมากกว่าขอเป็น % เท่านี้ไหม
                    Dim maxAmount As Decimal = CDbl(hdfCompareRequestAmount.Value) * (100 + docTypeProperty.CanReceiveAmountUpToPercent) / 100
                    ' The cap is the requested amount raised by the allowed percent. Example:
                    ' request 10 at 20% gives 10 × 120 / 100 = 12, so 12 is accepted and 12.5 is
                    ' refused, with focus returned to the amount box.
                    If Amount > maxAmount Then
                        ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('" & msgTransferUpToAmount & "');", True)
                        txtAmount.Focus()
                        Return
                    End If
                End If
                ' On success this also returns to Action=2, so the form leaves edit mode after the
                ' update.
                If UpdateMaterialInDocDetial(hdfIndexList.Value, hdfMaterialID.Value, Amount, RetrieveUnitLargeIDFromUnitCombo(ddlUnit.SelectedValue), Price, Discount_Baht, Discount_Percent, ddlVAT.SelectedValue, lbMaterialStock.Text, msg) = True Then
                    Response.Redirect("TransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                Else
                    msgResponse.Text = msg
                    CheckForWorkingDocument(staffID, msg)
                End If
            End If
        Catch ex As Exception
            ' Response.Redirect inside the Try ends the request with ThreadAbortException. This
            ' Catch sees it, but the runtime raises it again, so the redirect still happens.
            msgResponse.Text = ex.Message
        End Try
    End Sub

    Protected Sub btnCancelMaterial_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelMaterial.ServerClick
        ' Reloads in Action=2 mode, throwing away the values typed into the line editor.
        Response.Redirect("TransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
    End Sub


    ''' <summary>
    ''' Approves the transfer. The document ID resolution is the same as in the cancel handler.
    ''' </summary>
    Protected Sub btnAppove_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAppove.ServerClick
        Dim msg As String = ""
        Dim DocID As Integer = 0
        Dim DocShopID As Integer = 0
        If Request.QueryString.Item("Action") Is Nothing Or Request.QueryString.Item("Action") = 1 Then
            DocID = hdfDocumentID.Value
            DocShopID = hdfDocumentShopID.Value
        Else
            If Request.QueryString.Item("DocumentID") IsNot Nothing Then DocID = CInt(Request.QueryString.Item("DocumentID"))
            If Request.QueryString.Item("DocumentShopID") IsNot Nothing Then DocShopID = CInt(Request.QueryString.Item("DocumentShopID"))
        End If
        ' This list is passed to the stock check and may be filled there. This handler does not
        ' read it afterwards.
        Dim materials As New List(Of MaterialTransferAndCurrentAmount_Data)
        If LoadNewDocument(DocShopID, DocID, 0, 0, msg) = True Then
            Dim documentForCheck As Document_Data
            ' Compare-form document types check the main document inside docTransferCompareData.
            ' Other types check docTransferData.
            If docTypeProperty.IsUseCompareForm = True Then
                documentForCheck = docTransferCompareData.MainDocument
            Else
                documentForCheck = docTransferData
            End If
            If documentForCheck.DocDetailList.Count > 0 Then
                ' With enough stock, the document is saved and then approved. A failed save stops
                ' before approval.
                If CheckMaterialInSockForTransfer(documentForCheck, materials) Then
                    If SaveDocument(msg) = False Then
                        msgResponse.Text = msg
                        CheckForWorkingDocument(staffID, msg)
                    Else
                        If ApproveDocument(msg) = False Then
                            msgResponse.Text = msg
                            CheckForWorkingDocument(staffID, msg)
                        Else
                            Response.Redirect("TransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                        End If
                    End If
                Else

                    ' With too little stock, the stock popup always opens. The document is
                    ' approved only when AllowTranferWhenNoMaterialInStock is nonzero, and this
                    ' path calls ApproveDocument without SaveDocument first.
                    Dim dtDataConfig As New DataTable
                    Dim iAllowTranferNoMaterialInStock As Integer = 0
                    dtDataConfig = objDB.List("SELECT AllowTranferWhenNoMaterialInStock FROM property", objCnn)
                    If dtDataConfig.Rows.Count > 0 Then iAllowTranferNoMaterialInStock = dtDataConfig.Rows(0)("AllowTranferWhenNoMaterialInStock") Else iAllowTranferNoMaterialInStock = 0
                    Dim script As String = ""

                    script = "window.open('MaterialInSockForTransfer.aspx?Action=1&DocumentID=" & System.Web.HttpUtility.UrlEncode(hdfDocumentID.Value) & "&DocumentShopID=" & System.Web.HttpUtility.UrlEncode(hdfDocumentShopID.Value) & "&selInvID=" & System.Web.HttpUtility.UrlEncode(ddlInv.SelectedValue) & "&selToInvID=" & System.Web.HttpUtility.UrlEncode(ddlToInv.SelectedValue) & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=800,height=600')"
                    Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", script, True)
                    ' When the flag is 0, only the popup appears and the document stays
                    ' unapproved.
                    If iAllowTranferNoMaterialInStock <> 0 Then 'ยืนยันเอกสาร
                        If ApproveDocument(msg) = False Then
                            msgResponse.Text = msg
                            CheckForWorkingDocument(staffID, msg)
                        Else
                            ' The approved document is shown in this response, as a redirect would drop the
                            ' stock popup script.
                            DisableButton()
                            ' The page is refreshed in place, with buttons disabled, through
                            ' ShowReport instead of a redirect.
                            ShowReport(FocusControl.Initail)
                        End If
                    End If

                End If
            Else
                ' A document with no lines is not approved. Single quotes are removed from the
                ' message so it cannot end the JavaScript string literal early.
                ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('" & msgCheckMaterial.Replace("'", "") & "');", True)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Deletes the lines whose checkboxes were ticked, then reloads in Action=2 mode.
    ''' </summary>
    Protected Sub btnDelete_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.ServerClick
        Dim lstChkItem As String = ""
        Dim docDetailIDs As Integer()
        Dim msgRes As String = ""
        ' Checked boxes named chk post their values as one comma-separated string, and each value
        ' is a line's DocDetailID.
        lstChkItem = Request.Form.Item("chk")
        Dim strSplit As String = ""
        Dim i As Integer
        ' ReDim to -1 makes an empty array, and each ReDim Preserve grows it by one element. Each
        ' string is converted to Integer when it is assigned. Example: "5,8,12" becomes {5, 8,
        ' 12}, and "7" becomes {7}.
        If lstChkItem <> "" Then
            strSplit = lstChkItem
            If strSplit.IndexOf(",") >= 0 Then
                Dim lineArr As String()

                lineArr = strSplit.Split(",")
                ReDim docDetailIDs(-1)
                For i = 0 To lineArr.Length - 1
                    ReDim Preserve docDetailIDs(docDetailIDs.Length)
                    docDetailIDs(docDetailIDs.Length - 1) = lineArr(i)
                Next
            Else
                ReDim docDetailIDs(-1)
                ReDim Preserve docDetailIDs(docDetailIDs.Length)
                docDetailIDs(docDetailIDs.Length - 1) = strSplit
            End If
        Else
            ReDim docDetailIDs(-1)
            ReDim Preserve docDetailIDs(docDetailIDs.Length)
        End If

        If docDetailIDs.Count > 0 Then
            ' The Action=2 and Action=3 branches do the same thing. Other Action values delete
            ' nothing.
            If Request.QueryString.Item("Action") = 2 Then
                If DeleteMaterialInDocDetail(docDetailIDs, msgRes) Then
                    Response.Redirect("TransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                Else
                    msgResponse.Text = msgRes
                    CheckForWorkingDocument(staffID, msgRes)
                End If
            ElseIf Request.QueryString.Item("Action") = 3 Then
                If DeleteMaterialInDocDetail(docDetailIDs, msgRes) Then
                    Response.Redirect("TransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                Else
                    msgResponse.Text = msgRes
                    CheckForWorkingDocument(staffID, msgRes)
                End If
            End If
        End If
    End Sub

    Protected Sub ddlInv_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlInv.SelectedIndexChanged
        ' A change of source inventory is passed to ToShopInfo with 0 as its first argument.
        ToShopInfo(0, ddlInv.SelectedValue)
    End Sub

    Protected Sub btnSearchRequestDocument_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSearchRequestDocument.ServerClick
        Dim script As String = ""

        ' Same search popup as btnSeachDocument, but it adds Action=4 to the query string.
        script = "window.open('SearchTranferOrRequestDocument.aspx?Action=4&RequestFormID=TransferWithCostDocument&DocumentID=" & System.Web.HttpUtility.UrlEncode(hdfDocumentID.Value) & "&DocumentShopID=" & System.Web.HttpUtility.UrlEncode(hdfDocumentShopID.Value) & "&selInvID=" & System.Web.HttpUtility.UrlEncode(ddlInv.SelectedValue) & "&selToInvID=" & System.Web.HttpUtility.UrlEncode(ddlToInv.SelectedValue) & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", script, True)
    End Sub

    ''' <summary>
    ''' Opens the print popup. The report page depends on
    ''' ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal.
    ''' </summary>
    Protected Sub btnPrint_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrint.ServerClick
        Dim script As String = ""
        Dim viewRPT As Integer = 1
        '1 = view without Invoince Report
        '2 = view with Invoince Report

        Dim useCompareForm As Integer = If(docTypeProperty.IsUseCompareForm, 1, 0)

        If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then 'Print CR Cystal
            ' The default report page gets only the document IDs and DocumentTypeID.
            ' DocumentTypeID is inserted without encoding.
            script = "window.open('Report/CrDocRequestAndTransfer.aspx?docID=" & System.Web.HttpUtility.UrlEncode(hdfDocumentID.Value) & "&docShopID=" & System.Web.HttpUtility.UrlEncode(hdfDocumentShopID.Value) & "&docTypeID=" & DocumentTypeID & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        Else 'Print other Cystal
            ' The other report gets ViewRPT 2 when an invoice number has been entered and 1 when
            ' the box is empty. It also gets UseCompareForm as 1 or 0 from the document type.
            If txtInvoice.Text = "" Then viewRPT = 1 Else viewRPT = 2
            script = "window.open('Report/CRReportTransferWithCostDocument.aspx?ViewRPT=" & viewRPT & "&DocumentID=" & System.Web.HttpUtility.UrlEncode(hdfDocumentID.Value) & "&DocumentShopID=" & System.Web.HttpUtility.UrlEncode(hdfDocumentShopID.Value) & "&selInvID=" & System.Web.HttpUtility.UrlEncode(ddlInv.SelectedValue) & "&selToInvID=" & System.Web.HttpUtility.UrlEncode(ddlToInv.SelectedValue) & pms_url & "&UseCompareForm=" & useCompareForm & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        End If

        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", script, True)
    End Sub

    Protected Sub btnSearchMaterial_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSearchMaterial.ServerClick
        ' When checkConHQ is False, the click does nothing.
        If checkConHQ = True Then
            Dim script As String = ""
            ' The current Action is passed through so the material search knows whether the page
            ' is adding or editing.
            script = "window.open('SearchMaterials.aspx?Action=" & System.Web.HttpUtility.UrlEncode(Request.QueryString.Item("Action")) & "&RequestFormID=TransferWithCostDocument&DocumentID=" & System.Web.HttpUtility.UrlEncode(hdfDocumentID.Value) & "&DocumentShopID=" & System.Web.HttpUtility.UrlEncode(hdfDocumentShopID.Value) & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", script, True)
        End If
    End Sub

    Protected Sub ddlUnit_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlUnit.SelectedIndexChanged
        Dim unitLargeID As Integer
        Dim curentStock As String = ""
        Dim priceOfUnit As String = ""
        ' RetrieveAllUnitValueFromUnitCombo fills its last three arguments from the unit value.
        ' The large-unit ID is ignored here.
        RetrieveAllUnitValueFromUnitCombo(ddlUnit.SelectedValue, unitLargeID, curentStock, priceOfUnit)
        lbMaterialStock.Text = curentStock
        ' Changing the unit overwrites any price the user typed with the price stored for that
        ' unit.
        txtPricePerUnit.Text = priceOfUnit
    End Sub

    Protected Sub btnCreateDocumentfromTemplate_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCreateDocumentfromTemplate.ServerClick
        Dim script As String = ""
        ' The template search opens with Action=5 and sends only the source inventory, not a
        ' destination.
        script = "window.open('SearchDocumentTemplate.aspx?Action=5&RequestFormID=TransferWithCostDocument&DocumentID=" & System.Web.HttpUtility.UrlEncode(hdfDocumentID.Value) & "&DocumentShopID=" & System.Web.HttpUtility.UrlEncode(hdfDocumentShopID.Value) & "&selInvID=" & System.Web.HttpUtility.UrlEncode(ddlInv.SelectedValue) & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", script, True)
    End Sub

    Protected Sub cmdEditMultipleDocDetail_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEditMultipleDocDetail.ServerClick
        Dim script As String = ""
        ' The multi-line editor opens with Action=6, with DisplayPrice and DisplayCurrentStock
        ' both fixed at 1.
        script = _
            "window.open('DocumentTemplate_EditMultiMaterials.aspx" & _
            "?Action=6" & _
            "&requestFormID=TransferWithCostDocument" & _
            "&DocumentID=" & System.Web.HttpUtility.UrlEncode(hdfDocumentID.Value) & _
            "&DocumentShopID=" & System.Web.HttpUtility.UrlEncode(hdfDocumentShopID.Value) & _
            "&DisplayPrice=" & 1 & _
            "&DisplayCurrentStock=" & 1 & _
            pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"

        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", script, True)
    End Sub

End Class
