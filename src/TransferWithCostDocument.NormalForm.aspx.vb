' Renders a transfer document's detail lines as HTML table rows and fills the single edit row from
' either a stored line picked for editing or a material picked from a search.
' ShowReport_NormalDocument reads the query string to find the line being edited, then writes the
' rows before it into tr1 and the rows after it into tr2, so the edit row takes that line's place
' in the table. It then loads the edit row's boxes and recalculates the line total through
' objInv.CalculateMaterialTotalPrice. Last, it moves focus to the field after the one whose
' postback caused the call. The actionBy argument decides whether values come from the stored line
' or from the posted boxes.
Imports POSInventoryPOROModule
Imports System.Globalization
Imports POSMySQL
Imports System.Drawing

Partial Class Inventory_TransferWithCostDocument
    Inherits System.Web.UI.Page



    ''' <summary>
    ''' Holds the position in DocDetailList of the line shown in the edit row; it is set only when a
    ''' line matches the requested DocDetailID.
    ''' </summary>
    Protected WithEvents hdfIndexList As System.Web.UI.WebControls.HiddenField

    ''' <summary>
    ''' Builds the detail table and the edit row for docTransferData. actionBy is
    ''' FocusControl.Initail on a plain load and names the edited field on a field postback; it
    ''' selects both where values come from and where focus goes.
    ''' </summary>
    Private Sub ShowReport_NormalDocument(ByVal actionBy As FocusControl)
        ' Stays 0 until the edited line is found, then becomes -1, which sends every later row
        ' into sb_row2 instead of sb.
        Dim EditMode As Integer = 0
        Dim DocDetailID As Integer = 0
      
        Dim DocDetailEdit As Boolean = False

        Dim MaterialCode As String = ""

        Dim UnitID As Integer = 0
        Dim Amount As Decimal = 0
        Dim DiscountValue As Decimal = 0
        Dim UnitPrice As Decimal = 0
        Dim MaterialVATType As Integer = 0
        Dim isDiscount As Boolean = False
        Dim MaterialNetPrice As Decimal = 0
        ' One counter shared by both builders, so the row0/row1 striping carries on across the gap
        ' left by the edit row.
        Dim RowCount As Integer = 0
        ' The discount type posted from the edit row, read before the lines below reset the list.
        Dim postedPercent As Boolean = (ddlDiscount.SelectedValue = 2)

        ' The header and summary are drawn from the same docTransferData as the rows below.
        DisplayDocumentHeaderAndSummary(docTransferData)
        chk.InnerHtml = " <input type=""checkbox"" id=""chks_11"" type=""checkbox"" class=""chks_11"">"
        Dim sb As New System.Text.StringBuilder

        Dim sb_row2 As New System.Text.StringBuilder

        ' Delete is enabled only while the document has at least one detail line.
        If docTransferData.DocDetailList.Count > 0 Then
            btnDelete.Disabled = False
        Else
            btnDelete.Disabled = True
        End If


        If docTransferData.DocDetailList.Count > 0 Then
            ' After a material is picked from the search on the initial load, DocDetailID is -1.
            ' With -1, the selected-material branch further down fills the edit row, as long as no
            ' line carries that ID. On any other call, the ID comes from the query string when
            ' ModeEdit is present; otherwise it stays 0.
            If Request.QueryString("selMaterial") IsNot Nothing Then
                Select Case actionBy
                    Case FocusControl.Initail
                        DocDetailID = -1
                    Case Else
                        If Request.QueryString("ModeEdit") IsNot Nothing Then
                            DocDetailID = Request.QueryString("DocDetailID")
                        End If
                End Select
            Else
                If Request.QueryString("ModeEdit") IsNot Nothing Then
                    DocDetailID = Request.QueryString("DocDetailID")
                End If
            End If
            ' Resets the discount type to amount, so a line with no discount shows the amount
            ' type; the posted choice was already saved in postedPercent.
            ddlDiscount.SelectedValue = 1
            For i As Integer = 0 To docTransferData.DocDetailList.Count - 1
                ' The matching line is not written as a table row; its values are kept to fill the
                ' edit row further down.
                If DocDetailID = docTransferData.DocDetailList(i).DocDetailID Then
                    DocDetailEdit = True
                    MaterialCode = docTransferData.DocDetailList(i).MaterialCode

                    UnitID = docTransferData.DocDetailList(i).UnitID
                    MaterialVATType = docTransferData.DocDetailList(i).MaterialVATType
                    Amount = docTransferData.DocDetailList(i).Amount
                    UnitPrice = docTransferData.DocDetailList(i).PricePerUnit
                    ' An amount discount wins when both are above 0. When both are 0,
                    ' DiscountValue stays 0 and the type stays amount.
                    If docTransferData.DocDetailList(i).DiscountAmount > 0 Then
                        DiscountValue = docTransferData.DocDetailList(i).DiscountAmount
                        ddlDiscount.SelectedValue = 1
                    ElseIf (docTransferData.DocDetailList(i).DiscountPercent > 0) Then
                        DiscountValue = docTransferData.DocDetailList(i).DiscountPercent
                        ddlDiscount.SelectedValue = 2
                    End If
                    MaterialNetPrice = docTransferData.DocDetailList(i).MaterialNetPrice
                    ' A postback from a field of the edit row keeps what was typed there; a box that
                    ' does not hold a number counts as 0, as in the add row.
                    If actionBy <> FocusControl.Initail Then
                        If IsNumeric(txtAmount.Text) Then Amount = CDec(txtAmount.Text) Else Amount = 0
                        If IsNumeric(txtDiscount.Text) Then DiscountValue = CDec(txtDiscount.Text) Else DiscountValue = 0
                        ddlDiscount.SelectedValue = If(postedPercent, 2, 1)
                        MaterialVATType = ddlVAT.SelectedValue
                        UnitID = RetrieveUnitLargeIDFromUnitCombo(ddlUnit.SelectedValue)
                    End If
                    ' True only for a percent discount; it is the flag passed to
                    ' CalculateMaterialTotalPrice.
                    isDiscount = (ddlDiscount.SelectedValue = 2)

                    EditMode = -1
                    hdfIndexList.Value = i

                Else
                    ' Example with four lines where index 1 is edited: index 0 goes to sb as row1
                    ' numbered 1, index 1 fills the edit row, and indexes 2 and 3 go to sb_row2 as
                    ' row0 and row1, numbered 3 and 4.
                    If EditMode > -1 Then
                        If RowCount = 0 Then
                            sb.Append("<tr class=""row1"">")
                            RowCount = 1
                        Else
                            sb.Append("<tr class=""row0"">")
                            RowCount = 0
                        End If

                        sb.Append("<td style=""text-align:center;"">" & (i + 1) & "</td>")
                        ' Each row's checkbox carries the line's DocDetailID as its value, under
                        ' the shared name chk.
                        sb.Append("<td style=""text-align:center;""><input type=""checkbox"" id=""cb" & i & """ class=""chks_12"" name=""chk"" value=""" & docTransferData.DocDetailList(i).DocDetailID & """></td>")
                        ' Only a Temporary document links the material code to its edit URL. The
                        ' URL has Action=3, ModeEdit=1 and the line's DocDetailID, and that
                        ' request is read back at the top of this method.
                        If docTransferData.DocumentStatus = DataControl.TransferDocument_State.Temporary Then
                            sb.Append("<td style=""text-align:left;""><a href=""TransferWithCostDocument.aspx?Action=3&ModeEdit=1" & "&DocDetailID=" & docTransferData.DocDetailList(i).DocDetailID & "&DocumentID=" & System.Web.HttpUtility.UrlEncode(hdfDocumentID.Value) & "&DocumentShopID=" & System.Web.HttpUtility.UrlEncode(hdfDocumentShopID.Value) & pms_url & """>" & System.Web.HttpUtility.HtmlEncode(docTransferData.DocDetailList(i).MaterialCode) & "</a></td>")
                        Else
                            sb.Append("<td style=""text-align:left;"">" & System.Web.HttpUtility.HtmlEncode(docTransferData.DocDetailList(i).MaterialCode) & "</td>")
                        End If

                        sb.Append(" <td style=""text-align:left;"">" & System.Web.HttpUtility.HtmlEncode(docTransferData.DocDetailList(i).MaterialName) & "</td>")
                        sb.Append("<td>" & docTransferData.DocDetailList(i).ExtraText1 & "</td>")
                        sb.Append("<td style=""text-align:center;"">" & docTransferData.DocDetailList(i).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                        sb.Append("<td style=""text-align:left;"">" & System.Web.HttpUtility.HtmlEncode(docTransferData.DocDetailList(i).UnitName) & "</td>")
                        sb.Append("<td style=""text-align:right;"">" & docTransferData.DocDetailList(i).PricePerUnit.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        sb.Append("<td style=""text-align:right;"">" & docTransferData.DocDetailList(i).MaterialDiscount.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        ' Maps the VAT type to its letter: 0 is N, 1 is E and 2 is V.
                        Select Case docTransferData.DocDetailList(i).MaterialVATType
                            Case 0
                                sb.Append("<td style=""text-align:center;"">N</td>")
                            Case 1
                                sb.Append("<td style=""text-align:center;"">E</td>")
                            Case 2
                                sb.Append("<td style=""text-align:center;"">V</td>")

                        End Select
                        ' Only for VAT type 2 does the shown total add MaterialVAT to
                        ' MaterialNetPrice; the other types show the net price alone.
                        If docTransferData.DocDetailList(i).MaterialVATType = 2 Then
                            sb.Append("<td style=""text-align:right;"">" & (docTransferData.DocDetailList(i).MaterialVAT + docTransferData.DocDetailList(i).MaterialNetPrice).ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        Else
                            sb.Append("<td style=""text-align:right;"">" & docTransferData.DocDetailList(i).MaterialNetPrice.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        End If
                        sb.Append("<td>")
                        sb.Append("</td>")
                        sb.Append("</tr>")

                    Else

                        ' Same cells as the block above, written to sb_row2 for lines after the
                        ' edited one.
                        If RowCount = 0 Then
                            sb_row2.Append("<tr class=""row1"">")
                            RowCount = 1
                        Else
                            sb_row2.Append("<tr class=""row0"">")
                            RowCount = 0
                        End If

                        sb_row2.Append("<td style=""text-align:center;"">" & (i + 1) & "</td>")
                        sb_row2.Append("<td style=""text-align:center;""><input type=""checkbox"" id=""cb" & i & """ class=""chks_12"" name=""chk"" value=""" & docTransferData.DocDetailList(i).DocDetailID & """></td>")
                        If docTransferData.DocumentStatus = DataControl.TransferDocument_State.Temporary Then
                            sb_row2.Append("<td style=""text-align:left;""><a href=""TransferWithCostDocument.aspx?Action=3&ModeEdit=1" & "&DocDetailID=" & docTransferData.DocDetailList(i).DocDetailID & "&DocumentID=" & System.Web.HttpUtility.UrlEncode(hdfDocumentID.Value) & "&DocumentShopID=" & System.Web.HttpUtility.UrlEncode(hdfDocumentShopID.Value) & pms_url & """>" & System.Web.HttpUtility.HtmlEncode(docTransferData.DocDetailList(i).MaterialCode) & "</a></td>")
                        Else
                            sb_row2.Append("<td style=""text-align:left;"">" & System.Web.HttpUtility.HtmlEncode(docTransferData.DocDetailList(i).MaterialCode) & "</td>")
                        End If

                        sb_row2.Append(" <td style=""text-align:left;"">" & System.Web.HttpUtility.HtmlEncode(docTransferData.DocDetailList(i).MaterialName) & "</td>")
                        sb_row2.Append("<td>" & docTransferData.DocDetailList(i).ExtraText1 & "</td>")
                        sb_row2.Append("<td style=""text-align:center;"">" & docTransferData.DocDetailList(i).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                        sb_row2.Append("<td style=""text-align:left;"">" & System.Web.HttpUtility.HtmlEncode(docTransferData.DocDetailList(i).UnitName) & "</td>")
                        sb_row2.Append("<td style=""text-align:right;"">" & docTransferData.DocDetailList(i).PricePerUnit.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        sb_row2.Append("<td style=""text-align:right;"">" & docTransferData.DocDetailList(i).MaterialDiscount.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        Select Case docTransferData.DocDetailList(i).MaterialVATType
                            Case 0
                                sb_row2.Append("<td style=""text-align:center;"">N</td>")
                            Case 1
                                sb_row2.Append("<td style=""text-align:center;"">E</td>")
                            Case 2
                                sb_row2.Append("<td style=""text-align:center;"">V</td>")

                        End Select
                        If docTransferData.DocDetailList(i).MaterialVATType = 2 Then
                            sb_row2.Append("<td style=""text-align:right;"">" & (docTransferData.DocDetailList(i).MaterialVAT + docTransferData.DocDetailList(i).MaterialNetPrice).ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        Else
                            sb_row2.Append("<td style=""text-align:right;"">" & docTransferData.DocDetailList(i).MaterialNetPrice.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        End If
                        sb_row2.Append("<td>")
                        sb_row2.Append("</td>")
                        sb_row2.Append("</tr>")
                    End If

                End If
            Next
        End If
        ' The edit row is hidden unless the document is still Temporary, which matches the edit
        ' links appearing only in that state.
        If docTransferData.DocumentStatus <> DataControl.TransferDocument_State.Temporary Then
            trEdit.Style.Add("display", "none")
        End If
        tr1.Text = sb.ToString
        tr2.Text = sb_row2.ToString

        Dim dtListEditMaterial As New List(Of ListMaterialDetail_Data)
        Dim SearchResultText As String = ""
        Dim QueryDocumentShopID As String = Document_ShopType.Center
        ' The shop ID passed on to UnitName is the one in the query string, which replaces the
        ' initial value.
        QueryDocumentShopID = Request.QueryString("DocumentShopID")
        ' The edit row is filled only when the material code of the edited line is still found by
        ' SearchMaterialByCodeAndName; otherwise its boxes are left as posted.
        If DocDetailEdit Then
            dtListEditMaterial = SearchMaterialByCodeAndName(MaterialCode, SearchResultText)

            If dtListEditMaterial.Count > 0 Then
                btnSaveMaterial.Disabled = False
                txtCode.Text = MaterialCode
                txtAmount.Text = Amount.ToString(formatObject.MaterialQtyFormat, InvC)
                lbMaterialName.Text = System.Web.HttpUtility.HtmlEncode(dtListEditMaterial(0).MaterialName)
                lbMaterialName.ForeColor = Drawing.Color.Black


                ' Set again after UnitName below, so the box always ends up holding the line's
                ' discount.
                txtDiscount.Text = DiscountValue.ToString(formatObject.CurrencyFormat, InvC)
                ' FocusControl.Price, the edited line's ID and its stored UnitID are passed, so
                ' the unit list is built for this line and unit.
                UnitName(FocusControl.Price, DocDetailID, dtListEditMaterial(0).MaterialID, UnitID, QueryDocumentShopID)
                txtDiscount.Text = DiscountValue.ToString(formatObject.CurrencyFormat, InvC)
                ' Takes the stored VAT type, or the posted one on a field postback, since
                ' MaterialVATType was overwritten from ddlVAT in that case.
                ddlVAT.SelectedValue = MaterialVATType
                Select Case actionBy
                    ' When the postback came from one of these fields, the price is taken from the
                    ' price box, as the other values were taken from theirs; text that is not
                    ' numeric counts as 0.
                    Case FocusControl.Amount, FocusControl.Price, FocusControl.Discount, FocusControl.isDiscount, FocusControl.VAT
                        If IsNumeric(txtPricePerUnit.Text) Then UnitPrice = CDec(txtPricePerUnit.Text) Else UnitPrice = 0
                        MaterialNetPrice = objInv.CalculateMaterialTotalPrice(Amount, UnitPrice, DiscountValue, isDiscount, MaterialVATType)


                    Case Else
                        ' On the initial load the price box is set to the stored PricePerUnit,
                        ' whatever UnitName put there. The total is then worked out from the
                        ' stored amount, discount and VAT type.
                        txtPricePerUnit.Text = UnitPrice
                        MaterialNetPrice = objInv.CalculateMaterialTotalPrice(Amount, UnitPrice, DiscountValue, isDiscount, MaterialVATType)
                End Select

                lbTotal.Text = MaterialNetPrice.ToString(formatObject.CurrencyFormat, InvC)
            End If
            ' Focus moves to the next field in the entry order: amount, price, discount, discount
            ' type, VAT, then the save button. A unit change moves focus to the discount box.
            Select Case actionBy
                Case FocusControl.Amount
                    txtPricePerUnit.Focus()
                Case FocusControl.Price
                    txtDiscount.Focus()
                Case FocusControl.Discount
                    ddlDiscount.Focus()
                Case FocusControl.isDiscount
                    ddlVAT.Focus()
                Case FocusControl.VAT
                    ' Action 2 and Action 3 both send focus to the save button; any other Action
                    ' leaves focus where it was.
                    If Request.QueryString("Action") IsNot Nothing Then
                        If (Request.QueryString("Action") = 2) Then
                            btnSaveMaterial.Focus()
                        ElseIf Request.QueryString("Action") = 3 Then
                            btnSaveMaterial.Focus()
                        End If
                    End If


                Case FocusControl.Unit
                    txtDiscount.Focus()
            End Select

        ElseIf Request.QueryString("selMaterial") IsNot Nothing And actionBy = FocusControl.Initail Then
            ' A material newly picked from the search is looked up by the MaterialCode in the
            ' query string and fills the add row.
            dtListEditMaterial = SearchMaterialByCodeAndName(Request.QueryString("MaterialCode"), SearchResultText)
            If dtListEditMaterial.Count > 0 Then
                btnSaveMaterial.Disabled = False

                txtCode.Text = Request.QueryString("MaterialCode")
                lbMaterialName.Text = System.Web.HttpUtility.HtmlEncode(dtListEditMaterial(0).MaterialName)
                lbMaterialName.ForeColor = Drawing.Color.Black
                ' The quantity starts at the material's AddAmount and the discount at zero.
                txtAmount.Text = dtListEditMaterial(0).AddAmount.ToString(formatObject.MaterialQtyFormat, InvC)
                txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)

                ' The VAT type comes from the material's own tax type rather than from a stored
                ' line.
                ddlVAT.SelectedValue = dtListEditMaterial(0).MaterialTaxType
                ' The unit is -1 here, so no stored unit is preselected for the new material.
                UnitName(FocusControl.Code, DocDetailID, dtListEditMaterial(0).MaterialID, -1, QueryDocumentShopID)

                ' The boxes are read back after UnitName has run, so the price used is whatever
                ' UnitName left in the price box. Boxes that are not numeric leave the value at 0.
                If IsNumeric(txtAmount.Text) Then
                    Amount = CDec(txtAmount.Text)
                End If
                If IsNumeric(txtPricePerUnit.Text) Then
                    UnitPrice = CDec(txtPricePerUnit.Text)
                End If
                If IsNumeric(txtDiscount.Text) Then
                    DiscountValue = CDec(txtDiscount.Text)
                End If
                ' isDiscount is still False on this path, so the zero discount is taken as an
                ' amount.
                MaterialNetPrice = objInv.CalculateMaterialTotalPrice(Amount, UnitPrice, DiscountValue, isDiscount, dtListEditMaterial(0).MaterialTaxType)
                lbTotal.Text = MaterialNetPrice.ToString(formatObject.CurrencyFormat, InvC)
            Else
                ' If the code matches no material, saving is blocked, "No Data" shows in red and
                ' the boxes are zeroed.
                btnSaveMaterial.Disabled = True
                lbMaterialName.Text = "No Data"
                lbMaterialName.ForeColor = Drawing.Color.Red
                txtAmount.Text = Zero.ToString(formatObject.MaterialQtyFormat, InvC)
                txtCode.Focus()
                txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)

                ' Passing -1, 0 and -1 builds the unit list with no line, material or unit
                ' selected.
                UnitName(FocusControl.Code, -1, 0, -1, QueryDocumentShopID)

                lbTotal.Text = ""
                txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                txtPricePerUnit.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
            End If
        Else
            ' With no edited line and no newly picked material, only focus moves, using the same
            ' order as above.
            Select Case actionBy
                Case FocusControl.Amount
                    txtPricePerUnit.Focus()
                Case FocusControl.Price
                    txtDiscount.Focus()
                Case FocusControl.Discount
                    ddlDiscount.Focus()
                Case FocusControl.isDiscount
                    ddlVAT.Focus()
                Case FocusControl.VAT
                    If Request.QueryString("Action") IsNot Nothing Then
                        If (Request.QueryString("Action") = 2) Then
                            btnSaveMaterial.Focus()
                        ElseIf Request.QueryString("Action") = 3 Then
                            btnSaveMaterial.Focus()
                        End If
                    End If
                Case FocusControl.Unit
                    txtDiscount.Focus()
            End Select
        End If

    End Sub
End Class
