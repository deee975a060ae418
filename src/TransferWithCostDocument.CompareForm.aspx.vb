' Builds the compare view of a transfer-with-cost document. Each detail line is set beside the
' compare entry at the same position and written as HTML rows into two literal blocks, with an
' inline edit row between them. The edit row, or the add row, is then filled and totalled. The
' partial class's docTransferCompareData holds both the document and the compare list.
' Query-string keys (selMaterial, ModeEdit, DocDetailID, MaterialCode, Action) and the
' FocusControl value passed in decide which line is edited, where the boxes are loaded from, and
' which control gets focus next. Totals come from objInv.CalculateMaterialTotalPrice, unit lists
' from UnitName, and material lookups from SearchMaterialByCodeAndName.
Imports System.Data.SqlClient
Imports System.Text
Imports System.Math
Imports POSConfig
Imports POSUtil
Imports DorveNia
Imports POSInventoryModule
Imports ClsReportINV
Imports POSINV = POSInventoryPOROModule

Partial Class Inventory_TransferWithCostDocument
    Inherits System.Web.UI.Page

#Region " Compare Condition "
    ''' <summary>
    ''' แสดง Report ค้นหาการจ่ายสินค้า (AMS) FormatThemesClass.Normal และ FormatThemesClass.Compare
    ''' </summary>
    ''' <param name="actionBy">ให้ Focus Control ในกรณี Normal Form เท่านั้น</param>
    Public Sub ShowReport_CompareDocument(ByVal actionBy As FocusControl)
        ' Alternates between 0 and 1 to pick the row1 and row0 classes. Both builders share it, so
        ' the shading keeps alternating across the edit row that sits between tr1 and tr2.
        Dim iRowCounter As Integer = 0

        ' Set to True only when a line's DocDetailID equals iDocDetailID. After the loop it
        ' decides whether the edit row is filled from that line or the add-row path is taken.
        Dim bolDocDetailEdit As Boolean = False
        Dim strSearchResult As String = ""

        ' Values captured from the edited line in the loop, and used after it to fill the edit
        ' row's boxes and labels and to compute its total.
        Dim strCode As String = ""
        Dim iUnitID As Integer = 0
        Dim decAmount As Decimal
        Dim decOriginalRequestAmount As Decimal
        Dim decRequestAmount As Decimal
        Dim decTotalRequestAmount As Decimal
        Dim decDisc As Decimal
        Dim decPricePerUnit As Decimal
        Dim decTotalPrice As Decimal
        Dim iVAT As Integer
        Dim bDiscount As Boolean = False
        ' Stays 0 unless the query string asks for edit mode. It is the ID the loop compares each
        ' line against.
        Dim iDocDetailID As Integer = 0

        ' 0 until the edited line is reached in the loop and -1 from then on. It routes the later
        ' rows to the second builder.
        Dim intEditMode As Integer = 0
        Dim decDefaultUnitRatio As Decimal

        ' The loop below sets ddlDiscount back to 1 for every line, so the posted discount type
        ' has to be read here first, and the edit row's type is set again after the loop. Value 2
        ' is the one the code pairs with DiscountPercent, so bDiscount is True for a percent
        ' discount and False otherwise.
        If ddlDiscount.SelectedValue = 2 Then
            bDiscount = True
        End If

        ' Header and summary are drawn before the lines, whether or not the document has any.
        DisplayDocumentHeaderAndSummary(docTransferCompareData.MainDocument)

        Dim trBuilderMat As New StringBuilder
        Dim trBuilderDoc As New StringBuilder
        Dim sErrColor As String = ""

        ' Delete is offered only when the document has at least one detail line.
        If docTransferCompareData.MainDocument.DocDetailList.Count > 0 Then
            btnDelete.Disabled = False
        Else
            btnDelete.Disabled = True
        End If

        If docTransferCompareData.MainDocument.DocDetailList.Count > 0 Then
            ' While a material is being picked for the add row, an initial load edits no line. A
            ' later postback that still carries ModeEdit goes back to editing the line named by
            ' DocDetailID.
            If Not Request.QueryString("selMaterial") Is Nothing Then
                Select Case actionBy
                    Case FocusControl.Initail
                        ' -1 is the value used to mark that no existing line is being edited while
                        ' the picked material is loaded into the add row.
                        iDocDetailID = -1
                    Case Else
                        If Not Request.QueryString("ModeEdit") Is Nothing Then
                            iDocDetailID = CInt(Request.QueryString("DocDetailID"))
                        End If
                End Select
            Else
                If Not Request.QueryString("ModeEdit") Is Nothing Then
                    iDocDetailID = CInt(Request.QueryString("DocDetailID"))
                End If
            End If
            ' The extra column is shown only for reference status 3 or 4 with more than one
            ' compare count. The row cells written further down follow the same test, so header
            ' and body column counts stay in step.
            Select Case docTransferCompareData.MainDocument.DocumentRefStatus
                Case 3, 4
                    Select Case docTransferCompareData.MainDocument.CountNoForCompare
                        Case Is > 1
                            SetDisplayLastRequestAmountColumn(True)
                        Case Else
                            SetDisplayLastRequestAmountColumn(False)
                    End Select
                Case Else
                    SetDisplayLastRequestAmountColumn(False)
            End Select
            ' The loop runs over the compare list but reads DocDetailList at the same index i.
            ' Both lists must line up position by position, and DocDetailList must be at least as
            ' long as the compare list.
            For i As Integer = 0 To docTransferCompareData.CompareWithMaterialList.Count - 1
                decDefaultUnitRatio = docTransferCompareData.CompareWithMaterialList(i).MainMaterialData.UnitRatio
                If docTransferCompareData.MainDocument.DocumentRefStatus = 3 Or docTransferCompareData.MainDocument.DocumentRefStatus = 4 Then
                    ' For reference status 3 or 4, the compare amount is the small-unit amount
                    ' times the unit ratio, rounded through the quantity format. Example:
                    ' UnitSmallAmount 12 and UnitRatio 0.5 give 6. Other statuses use
                    ' OriginalDisplayAmount, rounded the same way.
                    decRequestAmount = CDec((docTransferCompareData.CompareWithMaterialList(i).MainMaterialData.UnitSmallAmount * decDefaultUnitRatio).ToString(formatObject.MaterialQtyFormat, InvC))
                Else
                    decRequestAmount = CDec(docTransferCompareData.CompareWithMaterialList(i).OriginalDisplayAmount.ToString(formatObject.MaterialQtyFormat, InvC))
                End If
                ' Only the line whose ID matches becomes the edit row. Every other line is
                ' rendered into one of the two tables.
                If iDocDetailID = docTransferCompareData.MainDocument.DocDetailList(i).DocDetailID Then
                    bolDocDetailEdit = True
                    strCode = docTransferCompareData.MainDocument.DocDetailList(i).MaterialCode
                    iUnitID = docTransferCompareData.MainDocument.DocDetailList(i).UnitID
                    iVAT = docTransferCompareData.MainDocument.DocDetailList(i).MaterialVATType
                    ' Each product is rounded through the quantity format before one is subtracted
                    ' from the other. Example: OriginalSmallAmount 10, RequestSmallAmount 4 and
                    ' UnitRatio 1 give 10 − 4 = 6.
                    decOriginalRequestAmount = CDec((docTransferCompareData.CompareWithMaterialList(i).OriginalSmallAmount * docTransferCompareData.CompareWithMaterialList(i).MainMaterialData.UnitRatio).ToString(formatObject.MaterialQtyFormat, InvC) - (docTransferCompareData.CompareWithMaterialList(i).RequestSmallAmount * docTransferCompareData.CompareWithMaterialList(i).MainMaterialData.UnitRatio).ToString(formatObject.MaterialQtyFormat, InvC))
                    ' Example: a compare amount of 6 plus the difference of 6 gives a total of 12
                    ' for the edit row's label.
                    decTotalRequestAmount = decRequestAmount + decOriginalRequestAmount
                    ' Keeps the edited line's compare amount in a hidden field so it survives to
                    ' the next postback.
                    hdfCompareRequestAmount.Value = decRequestAmount

                    decAmount = docTransferCompareData.MainDocument.DocDetailList(i).Amount
                    decPricePerUnit = docTransferCompareData.MainDocument.DocDetailList(i).PricePerUnit
                    ' An amount discount takes priority over a percent discount. If both are 0,
                    ' decDisc stays 0 and ddlDiscount keeps its posted value.
                    If docTransferCompareData.MainDocument.DocDetailList(i).DiscountAmount > 0 Then
                        decDisc = docTransferCompareData.MainDocument.DocDetailList(i).DiscountAmount
                        ddlDiscount.SelectedValue = 1
                    ElseIf docTransferCompareData.MainDocument.DocDetailList(i).DiscountPercent > 0 Then
                        decDisc = docTransferCompareData.MainDocument.DocDetailList(i).DiscountPercent
                        ddlDiscount.SelectedValue = 2
                    End If

                    ' VAT type 2 shows the net price with VAT added. Example: net 100 plus VAT 7
                    ' gives 107. Any other type shows the net price alone.
                    If docTransferCompareData.MainDocument.DocDetailList(i).MaterialVATType = 2 Then
                        decTotalPrice = CDec((docTransferCompareData.MainDocument.DocDetailList(i).MaterialVAT + docTransferCompareData.MainDocument.DocDetailList(i).MaterialNetPrice).ToString(formatObject.CurrencyFormat, InvC))
                    Else
                        decTotalPrice = CDec(docTransferCompareData.MainDocument.DocDetailList(i).MaterialNetPrice.ToString(formatObject.CurrencyFormat, InvC))
                    End If
                    ' A postback from a field of the edit row keeps what was typed there; a box that
                    ' does not hold a number counts as 0, as in the add row.
                    If actionBy <> FocusControl.Initail Then
                        If IsNumeric(txtAmount.Text) Then decAmount = CDec(txtAmount.Text) Else decAmount = 0
                        If IsNumeric(txtDiscount.Text) Then decDisc = CDec(txtDiscount.Text) Else decDisc = 0
                        ' The VAT type and unit are also taken from the posted dropdowns. The unit
                        ' value goes through RetrieveUnitLargeIDFromUnitCombo before it is used as
                        ' a unit ID.
                        iVAT = ddlVAT.SelectedValue
                        iUnitID = RetrieveUnitLargeIDFromUnitCombo(ddlUnit.SelectedValue)
                    End If
                    intEditMode = -1

                    ' Keeps the edited line's position so the next postback can find it again by
                    ' index.
                    hdfIndexList.Value = i

                    ' On the first load the edited line's own discount type counts.
                    If actionBy = FocusControl.Initail Then bDiscount = (ddlDiscount.SelectedValue = 2)
                Else
                    ' Every rendered line resets the dropdown to 1. This is why the posted
                    ' discount type is read before the loop and set again after it.
                    ddlDiscount.SelectedValue = 1
                    sErrColor = ""

                    ' intEditMode becomes -1 once the edited line has been passed. Lines
                    ' before it go to tr1 and lines after it go to tr2, with the edit row rendered
                    ' between them. When no line is being edited, every line goes to tr1. The
                    ' edited line itself is written to neither table.
                    If intEditMode > -1 Then
                        ' A line whose stored Amount differs from its compare amount is shown in
                        ' red. Example: compare amount 6 against Amount 5 gives a red row with the
                        ' cross image.
                        If decRequestAmount <> docTransferCompareData.MainDocument.DocDetailList(i).Amount Then
                            sErrColor = " style=""color:red;"""
                        End If

                        If iRowCounter = 0 Then
                            trBuilderMat.Append("<tr class=""row1""" & sErrColor & ">")
                            iRowCounter = 1
                        Else
                            trBuilderMat.Append("<tr class=""row0""" & sErrColor & ">")
                            iRowCounter = 0
                        End If

                        ' Row numbers are i + 1 over every position, so the edited line's number
                        ' is missing from the rendered sequence.
                        trBuilderMat.Append("<td style=""text-align:center;"">" & (i + 1) & "</td>")

                        If decRequestAmount <> docTransferCompareData.MainDocument.DocDetailList(i).Amount Then
                            trBuilderMat.Append("<td style=""text-align:center;""><img src=""../Images/crossbl.gif"" /></td>")
                        Else
                            trBuilderMat.Append("<td style=""text-align:center;""><img src=""../Images/checkbl.gif"" /></td>")
                        End If
                        ' Only a temporary document gets a link on the material code. Other states
                        ' show plain encoded text.
                        If docTransferCompareData.MainDocument.DocumentStatus = POSINV.DataControl.TransferDocument_State.Temporary Then
                            ' The link sends Action=3, ModeEdit=1 and the line's DocDetailID. On
                            ' the next request the top of this method reads these to choose the
                            ' line to edit.
                            trBuilderMat.Append("<td style=""text-align:left;""><a href=""TransferWithCostDocument.aspx?Action=3&ModeEdit=1&DocDetailID=" & docTransferCompareData.MainDocument.DocDetailList(i).DocDetailID & "&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & """>" & Server.HtmlEncode(docTransferCompareData.MainDocument.DocDetailList(i).MaterialCode) & "</a></td>")
                        Else
                            trBuilderMat.Append(" <td style=""text-align:left;"">" & Server.HtmlEncode(docTransferCompareData.MainDocument.DocDetailList(i).MaterialCode) & "</td>")
                        End If
                        trBuilderMat.Append(" <td style=""text-align:left;"">" & Server.HtmlEncode(docTransferCompareData.MainDocument.DocDetailList(i).MaterialName) & "</td>")
                        ' With the extra column shown, two cells are written: the original amount
                        ' and the original minus the requested amount. Example: 10 and 4 at ratio
                        ' 1 give the cells 10 and 6. Otherwise one cell holds the compare amount.
                        Select Case docTransferCompareData.MainDocument.DocumentRefStatus
                            Case 3, 4
                                Select Case docTransferCompareData.MainDocument.CountNoForCompare
                                    Case Is > 1
                                        trBuilderMat.Append(" <td style=""text-align:center;"">" & (docTransferCompareData.CompareWithMaterialList(i).OriginalSmallAmount * docTransferCompareData.CompareWithMaterialList(i).MainMaterialData.UnitRatio).ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                                        trBuilderMat.Append(" <td style=""text-align:center;"">" & ((docTransferCompareData.CompareWithMaterialList(i).OriginalSmallAmount * docTransferCompareData.CompareWithMaterialList(i).MainMaterialData.UnitRatio).ToString(formatObject.MaterialQtyFormat, InvC) - (docTransferCompareData.CompareWithMaterialList(i).RequestSmallAmount * docTransferCompareData.CompareWithMaterialList(i).MainMaterialData.UnitRatio).ToString(formatObject.MaterialQtyFormat, InvC)) & "</td>")
                                    Case Else
                                        trBuilderMat.Append(" <td style=""text-align:center;"">" & decRequestAmount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                                End Select
                            Case Else
                                trBuilderMat.Append(" <td style=""text-align:center;"">" & decRequestAmount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                        End Select
                        ' ExtraText1 is written as it is, without HtmlEncode, unlike the code,
                        ' name and unit cells.
                        trBuilderMat.Append("<td>" & docTransferCompareData.MainDocument.DocDetailList(i).ExtraText1 & "</td>")
                        ' The hidden inputs are named by the position i. Each position is rendered
                        ' at most once across both tables, so the names do not clash.
                        trBuilderMat.Append("<td style=""text-align:center;"">" & docTransferCompareData.MainDocument.DocDetailList(i).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & "<input name=""hdf_m_" & i & """ type=""hidden"" id=""hdf_m_" & i & """ value=""" & docTransferCompareData.MainDocument.DocDetailList(i).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & """></td>")

                        trBuilderMat.Append("<td style=""text-align:left;"">" & Server.HtmlEncode(docTransferCompareData.MainDocument.DocDetailList(i).UnitName) & "</td>")
                        trBuilderMat.Append("<td style=""text-align:right;"">" & docTransferCompareData.MainDocument.DocDetailList(i).PricePerUnit.ToString(formatObject.CurrencyFormat, InvC) & "<input name=""hdf_p_" & i & """ type=""hidden"" id=""hdf_p_" & i & """ value=""" & docTransferCompareData.MainDocument.DocDetailList(i).PricePerUnit.ToString(formatObject.CurrencyFormat, InvC) & """></td>")

                        ' The cell shows the computed MaterialDiscount. The two hidden inputs
                        ' carry the raw discount amount and percent separately, both in currency
                        ' format.
                        trBuilderMat.Append("<td style=""text-align:right;"">" & docTransferCompareData.MainDocument.DocDetailList(i).MaterialDiscount.ToString(formatObject.CurrencyFormat, InvC) _
                                            & "<input name=""hdf_d_b_" & i & """ type=""hidden"" id=""hdf_d_b_" & i & """ value=""" & docTransferCompareData.MainDocument.DocDetailList(i).DiscountAmount.ToString(formatObject.CurrencyFormat, InvC) & """>" _
                                            & "<input name=""hdf_d_p_" & i & """ type=""hidden"" id=""hdf_d_p_" & i & """ value=""" & docTransferCompareData.MainDocument.DocDetailList(i).DiscountPercent.ToString(formatObject.CurrencyFormat, InvC) & """></td>")

                        ' Types 0, 1 and 2 show N, E and V. Any other value writes no cell for
                        ' this column.
                        Select Case docTransferCompareData.MainDocument.DocDetailList(i).MaterialVATType
                            Case 0
                                trBuilderMat.Append("<td style=""text-align:center;"">N</td>")
                            Case 1
                                trBuilderMat.Append("<td style=""text-align:center;"">E</td>")
                            Case 2
                                trBuilderMat.Append("<td style=""text-align:center;"">V</td>")
                        End Select

                        ' Same VAT rule as for the edit row: type 2 adds MaterialVAT to the net
                        ' price.
                        If docTransferCompareData.MainDocument.DocDetailList(i).MaterialVATType = 2 Then
                            trBuilderMat.Append("<td style=""text-align:right;"">" & (docTransferCompareData.MainDocument.DocDetailList(i).MaterialVAT + docTransferCompareData.MainDocument.DocDetailList(i).MaterialNetPrice).ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        Else
                            trBuilderMat.Append("<td style=""text-align:right;"">" & docTransferCompareData.MainDocument.DocDetailList(i).MaterialNetPrice.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        End If
                        ' An empty last cell keeps the row as wide as the table's final column.
                        trBuilderMat.Append("<td>")
                        trBuilderMat.Append("</td>")
                        trBuilderMat.Append("</tr>")
                    Else
                        ' Rows after the edited line go to trBuilderDoc, so they land in tr2 below
                        ' the edit row.
                        ddlDiscount.SelectedValue = 1
                        sErrColor = ""
                        If decRequestAmount <> docTransferCompareData.MainDocument.DocDetailList(i).Amount Then
                            sErrColor = " style=""color:red;"""
                        End If

                        ' The counter carries on from the rows above, so the shading does not
                        ' restart after the edit row.
                        If iRowCounter = 0 Then
                            trBuilderDoc.Append("<tr class=""row1""" & sErrColor & ">")
                            iRowCounter = 1
                        Else
                            trBuilderDoc.Append("<tr class=""row0""" & sErrColor & ">")
                            iRowCounter = 0
                        End If

                        trBuilderDoc.Append("<td style=""text-align:center;"">" & (i + 1) & "</td>")

                        If decRequestAmount <> docTransferCompareData.MainDocument.DocDetailList(i).Amount Then
                            trBuilderDoc.Append("<td style=""text-align:center;""><img src=""../Images/crossbl.gif"" /></td>")
                        Else
                            trBuilderDoc.Append("<td style=""text-align:center;""><img src=""../Images/checkbl.gif"" /></td>")
                        End If
                        If docTransferCompareData.MainDocument.DocumentStatus = POSINV.DataControl.TransferDocument_State.Temporary Then
                            ' Same edit link as in the first table. Only a temporary document gets
                            ' it.
                            trBuilderDoc.Append("<td style=""text-align:left;""><a href=""TransferWithCostDocument.aspx?Action=3&ModeEdit=1&DocDetailID=" & docTransferCompareData.MainDocument.DocDetailList(i).DocDetailID & "&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & """>" & Server.HtmlEncode(docTransferCompareData.MainDocument.DocDetailList(i).MaterialCode) & "</a></td>")
                        Else
                            trBuilderDoc.Append(" <td style=""text-align:left;"">" & Server.HtmlEncode(docTransferCompareData.MainDocument.DocDetailList(i).MaterialCode) & "</td>")
                        End If
                        trBuilderDoc.Append(" <td style=""text-align:left;"">" & Server.HtmlEncode(docTransferCompareData.MainDocument.DocDetailList(i).MaterialName) & "</td>")
                        ' The same amount cells as the rows before the edited line.
                        Select Case docTransferCompareData.MainDocument.DocumentRefStatus
                            Case 3, 4
                                Select Case docTransferCompareData.MainDocument.CountNoForCompare
                                    Case Is > 1
                                        trBuilderDoc.Append(" <td style=""text-align:center;"">" & (docTransferCompareData.CompareWithMaterialList(i).OriginalSmallAmount * docTransferCompareData.CompareWithMaterialList(i).MainMaterialData.UnitRatio).ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                                        trBuilderDoc.Append(" <td style=""text-align:center;"">" & ((docTransferCompareData.CompareWithMaterialList(i).OriginalSmallAmount * docTransferCompareData.CompareWithMaterialList(i).MainMaterialData.UnitRatio).ToString(formatObject.MaterialQtyFormat, InvC) - (docTransferCompareData.CompareWithMaterialList(i).RequestSmallAmount * docTransferCompareData.CompareWithMaterialList(i).MainMaterialData.UnitRatio).ToString(formatObject.MaterialQtyFormat, InvC)) & "</td>")
                                    Case Else
                                        trBuilderDoc.Append(" <td style=""text-align:center;"">" & decRequestAmount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                                End Select
                            Case Else
                                trBuilderDoc.Append(" <td style=""text-align:center;"">" & decRequestAmount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                        End Select
                        ' ExtraText1 again goes in without encoding.
                        trBuilderDoc.Append("<td>" & docTransferCompareData.MainDocument.DocDetailList(i).ExtraText1 & "</td>")
                        ' These hidden inputs use the same per-position names as in the first
                        ' table.
                        trBuilderDoc.Append("<td style=""text-align:center;"">" & docTransferCompareData.MainDocument.DocDetailList(i).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & "<input name=""hdf_m_" & i & """ type=""hidden"" id=""hdf_m_" & i & """ value=""" & docTransferCompareData.MainDocument.DocDetailList(i).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & """></td>")

                        trBuilderDoc.Append("<td style=""text-align:left;"">" & Server.HtmlEncode(docTransferCompareData.MainDocument.DocDetailList(i).UnitName) & "</td>")
                        trBuilderDoc.Append("<td style=""text-align:right;"">" & docTransferCompareData.MainDocument.DocDetailList(i).PricePerUnit.ToString(formatObject.CurrencyFormat, InvC) & "<input name=""hdf_p_" & i & """ type=""hidden"" id=""hdf_p_" & i & """ value=""" & docTransferCompareData.MainDocument.DocDetailList(i).PricePerUnit.ToString(formatObject.CurrencyFormat, InvC) & """></td>")

                        trBuilderDoc.Append("<td style=""text-align:right;"">" & docTransferCompareData.MainDocument.DocDetailList(i).MaterialDiscount.ToString(formatObject.CurrencyFormat, InvC) _
                                            & "<input name=""hdf_d_b_" & i & """ type=""hidden"" id=""hdf_d_b_" & i & """ value=""" & docTransferCompareData.MainDocument.DocDetailList(i).DiscountAmount.ToString(formatObject.CurrencyFormat, InvC) & """>" _
                                            & "<input name=""hdf_d_p_" & i & """ type=""hidden"" id=""hdf_d_p_" & i & """ value=""" & docTransferCompareData.MainDocument.DocDetailList(i).DiscountPercent.ToString(formatObject.CurrencyFormat, InvC) & """></td>")

                        ' The same N/E/V mapping as above. Any other type writes no cell.
                        Select Case docTransferCompareData.MainDocument.DocDetailList(i).MaterialVATType
                            Case 0
                                trBuilderDoc.Append("<td style=""text-align:center;"">N</td>")
                            Case 1
                                trBuilderDoc.Append("<td style=""text-align:center;"">E</td>")
                            Case 2
                                trBuilderDoc.Append("<td style=""text-align:center;"">V</td>")
                        End Select

                        If docTransferCompareData.MainDocument.DocDetailList(i).MaterialVATType = 2 Then
                            trBuilderDoc.Append("<td style=""text-align:right;"">" & (docTransferCompareData.MainDocument.DocDetailList(i).MaterialVAT + docTransferCompareData.MainDocument.DocDetailList(i).MaterialNetPrice).ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        Else
                            trBuilderDoc.Append("<td style=""text-align:right;"">" & docTransferCompareData.MainDocument.DocDetailList(i).MaterialNetPrice.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        End If
                        ' Empty trailing cell, matching the first table's rows.
                        trBuilderDoc.Append("<td>")
                        trBuilderDoc.Append("</td>")
                        trBuilderDoc.Append("</tr>")
                    End If
                End If
            Next
        End If

        Select Case Request.QueryString("action")
            Case 3
        End Select

        'ตรวจสอบ Stataus และ Edit Mode ของ Document เพื่อเปิดหรือปิด Form

        If docTransferCompareData.MainDocument.DocumentStatus <> POSINV.DataControl.TransferDocument_State.Temporary Then
            ' A document that is no longer temporary hides the edit row here. The edit-line branch
            ' below sets display again, and that replaces this value.
            trEdit.Style.Add("display", "none")
        End If

        ' tr1 receives the rows before the edited line, or all rows when none is edited. tr2
        ' receives the rows after it.
        tr1.Text = trBuilderMat.ToString
        tr2.Text = trBuilderDoc.ToString

        'FocusControl.Initail --> เฉพาะตอนโหลด form จะเอา Index ของ Material ที่กำลังแก้ไขอยู่ เพื่อใช้ในการ query ต่อไป
        '--> ตอนแก้เเต่ละ row ต้องส่ง FocusControl.Initail เสมอ ก่อน action ที่เเท้จริง
        If bolDocDetailEdit = True Then
            ' Adding the display key again replaces any earlier "none", so the edit row shows
            ' whenever a line matched.
            trEdit.Style.Add("display", "")
            ' Puts back the discount type that counts for the edit row after the loop reset it to
            ' 1.
            ddlDiscount.SelectedValue = If(bDiscount, 2, 1)

            Dim listMaterial As List(Of POSINV.ListMaterialDetail_Data)
            ' The edited line's material is looked up by its code. Only the first match is used.
            listMaterial = SearchMaterialByCodeAndName(strCode, strSearchResult)

            ' With no match, the edit boxes and the save button are left as they were.
            If listMaterial.Count > 0 Then
                btnSaveMaterial.Disabled = False

                txtCode.Text = strCode
                ' On a postback this writes back the posted amount (0 if it was not numeric). On
                ' the first load it writes the stored amount.
                txtAmount.Text = decAmount.ToString(formatObject.MaterialQtyFormat, InvC)
                lbMaterialName.Text = Server.HtmlEncode(listMaterial(0).MaterialName)
                lbMaterialName.ForeColor = Drawing.Color.Black

                txtDiscount.Text = decDisc.ToString(formatObject.CurrencyFormat, InvC)

                ' Loads the unit choices for the edited line's material, its unit and the shop
                ' taken from the DocumentShopID query value.
                UnitName(FocusControl.Price, iDocDetailID, listMaterial(0).MaterialID, iUnitID, CInt(Request.QueryString("DocumentShopID")))

                txtDiscount.Text = decDisc.ToString(formatObject.CurrencyFormat, InvC)

                ddlVAT.SelectedValue = iVAT

                ' The first label shows the compare amount plus the difference. The second shows
                ' only the difference between the original and requested amounts.
                lblOriginalRequestAmount.Text = decTotalRequestAmount.ToString(formatObject.CurrencyFormat, InvC)
                lbRequestAmount.Text = decOriginalRequestAmount.ToString(formatObject.CurrencyFormat, InvC)

                txtDiscount.Text = decDisc.ToString(formatObject.CurrencyFormat, InvC)

                ' After a change to Amount, Price, Discount, its type or VAT, the price typed in the
                ' box is kept and the total is recomputed from it; text that is empty or not numeric
                ' counts as 0. In every other case the stored line price is loaded into the box.
                Select Case actionBy
                    Case FocusControl.Amount, FocusControl.Price, FocusControl.Discount, FocusControl.isDiscount, FocusControl.VAT
                        If IsNumeric(txtPricePerUnit.Text) Then decPricePerUnit = CDec(txtPricePerUnit.Text) Else decPricePerUnit = 0
                        ' decDisc comes from the discount box, and bDiscount from the posted
                        ' dropdown.
                        decTotalPrice = objInv.CalculateMaterialTotalPrice(decAmount, decPricePerUnit, decDisc, bDiscount, iVAT)
                    Case Else
                        ' The stored line price goes into the box, so the next postback computes
                        ' from it.
                        txtPricePerUnit.Text = decPricePerUnit
                        decTotalPrice = objInv.CalculateMaterialTotalPrice(decAmount, decPricePerUnit, decDisc, bDiscount, iVAT)
                End Select
                ' The total shown is the freshly computed one, not the stored net price captured
                ' in the loop.
                lbTotal.Text = decTotalPrice.ToString(formatObject.CurrencyFormat, InvC)
            End If

            'ตรวจสอบ row ที่กำลังแก้ไข
            Select Case actionBy
                ' Focus moves on through the edit row: after Amount comes Price, then Discount,
                ' then the discount type, then VAT, and then the save button. After a Unit change,
                ' focus goes to Discount.
                Case FocusControl.Amount
                    txtPricePerUnit.Focus()
                Case FocusControl.Price
                    txtDiscount.Focus()
                Case FocusControl.Discount
                    ddlDiscount.Focus()
                Case FocusControl.isDiscount
                    ddlVAT.Focus()
                Case FocusControl.VAT
                    ' Focus reaches the save button after a VAT change only when Action is 2 or 3.
                    If Not Request.QueryString("Action") Is Nothing Then
                        Select Case Request.QueryString("Action")
                            Case 2
                                btnSaveMaterial.Focus()
                            Case 3
                                btnSaveMaterial.Focus()
                        End Select
                    End If
                Case FocusControl.Unit
                    txtDiscount.Focus()
            End Select
        Else
            ' No line matched, so the edit row stays hidden and the add row is used instead.
            trEdit.Style.Add("display", "none")

            ' On the first load after a material is picked, the add row is filled from the
            ' MaterialCode query value.
            If Not Request.QueryString("selMaterial") Is Nothing And actionBy = FocusControl.Initail Then 'เมื่อโหลดเเละกำลัง Query สินค้าที่กำลังเลือกอยู่

                Dim listMaterial As List(Of POSINV.ListMaterialDetail_Data)
                listMaterial = SearchMaterialByCodeAndName(Request.QueryString("MaterialCode"), strSearchResult)

                If listMaterial.Count > 0 Then
                    btnSaveMaterial.Disabled = False

                    txtCode.Text = Request.QueryString("MaterialCode")
                    lbMaterialName.Text = Server.HtmlEncode(listMaterial(0).MaterialName)
                    lbMaterialName.ForeColor = Drawing.Color.Black
                    ' The amount box starts from the material's AddAmount, and the discount from
                    ' 0.
                    txtAmount.Text = listMaterial(0).AddAmount.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtAmount.Focus()
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    ' VAT starts from the material's own tax type.
                    ddlVAT.SelectedValue = listMaterial(0).MaterialTaxType

                    ' Unit -1 asks UnitName to load units without a preselected line unit.
                    UnitName(FocusControl.Code, iDocDetailID, listMaterial(0).MaterialID, -1, CInt(Request.QueryString("DocumentShopID")))
                    ' The boxes are read back after UnitName. A box that is not numeric leaves its
                    ' value at 0, because nothing else set these variables on this path.
                    If IsNumeric(txtAmount.Text) Then
                        decAmount = CDec(txtAmount.Text)
                    End If
                    If IsNumeric(txtPricePerUnit.Text) Then
                        decPricePerUnit = CDec(txtPricePerUnit.Text)
                    End If
                    If IsNumeric(txtDiscount.Text) Then
                        decDisc = CDec(txtDiscount.Text)
                    End If

                    ' The total uses the discount type read from the posted dropdown before the
                    ' loop, and the VAT type just set from the material.
                    decTotalPrice = objInv.CalculateMaterialTotalPrice(decAmount, decPricePerUnit, decDisc, bDiscount, CInt(ddlVAT.SelectedValue))
                    lbTotal.Text = decTotalPrice.ToString(formatObject.CurrencyFormat, InvC)
                Else
                    ' The code is unknown. Save is disabled, "No Data" is shown in red, every box
                    ' is zeroed and the total label is cleared.
                    btnSaveMaterial.Disabled = True
                    lbMaterialName.Text = "No Data"
                    lbMaterialName.ForeColor = Drawing.Color.Red
                    txtAmount.Text = Zero.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtCode.Focus()
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    ' Loads units with no line, no material and no unit.
                    UnitName(FocusControl.Code, -1, 0, -1, CInt(Request.QueryString("DocumentShopID")))
                    lbTotal.Text = ""
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    txtPricePerUnit.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                End If
            Else
                ' Without a pick to load, only focus moves, following the same chain as the edit
                ' row.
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
                        If Not Request.QueryString("Action") Is Nothing Then
                            Select Case Request.QueryString("Action")
                                Case 2
                                    btnSaveMaterial.Focus()
                                Case 3
                                    btnSaveMaterial.Focus()
                            End Select
                        End If
                    Case FocusControl.Unit
                        txtDiscount.Focus()
                End Select
            End If
        End If
    End Sub
#End Region

End Class
