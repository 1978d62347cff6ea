' Paints one data row of the quantity grid onto a Graphics surface. It works column by column from
' the row header rightwards, and sizes the row from the wrapped height of its work description.
' DrawTLDataRow reads the row's fields and its compressed info string, and hands group-marker rows
' to DrawTLDataGroupRow. For other rows it walks columns 0 to 23, advancing a shared x position By
' only for columns with positive width. Some cells are tinted to flag problems such as mismatched
' price references or zero-priced materials, and the tooltips for them are written back into the
' row's compressed Infos field after drawing. The computed height is returned through rH so the
' caller can place the next row, and FillCellColor supplies short-lived brushes for the tints.
Option Strict Off
Option Explicit On


Imports Eta.Print
Imports RenreDex.Zendaria.WelroVan
Imports RenreDex.Zendaria.EtaData
Imports MiraLio.WelroVan
Imports BrameNix.ConstDefinition
Imports MiraLio.mFonts
Imports MiraLio.mStringFormats
Imports MiraLio.mEnums
Imports FenveVia.Compression
Imports MiraLio.EtaData

Partial Public Class GridTLQT
    Inherits System.Windows.Forms.UserControl

#Region "Draw DataRow"

    ''' <summary>
    ''' Draws the row at vertical offset Top and returns its painted height in rH; gr, DR and
    ''' GotoRow are passed ByRef, but only rH is reassigned here, and GotoRow is only passed on when
    ''' the row goes to the group-row painter.
    ''' </summary>
    Public Sub DrawTLDataRow(ByRef gr As Graphics, ByRef DR As DataRow, ByVal Top As Integer, ByRef rH As Integer, ByRef GotoRow As Integer)

        ' The outer handler reports any error under the method's name; when it fires, the row's
        ' Infos field is not rewritten.
        Try
            Dim RoundK As Byte
            Dim MSCV, SttR, State As String
            Dim KL, KLPhu, DGVL, DGM, DGNC, DGVLp As Double
            Dim RowIndex As Integer
            Dim By As Integer = RowHeaderWidth
            Dim Y As Integer = Top

            ' Decimal places for the quantity-like columns (length, width, height, extra quantity,
            ' quantity); price and money columns use their own rounding settings further down.
            RoundK = DA.QuyetToans.Round_KL
            State = BrameNix.Converts.ToStr(DR("State"), "")
            ' SttR is a String holding the converted integer, so later tests such as SttR = -7 and
            ' SttR > 0 rely on Option Strict Off converting it back to a number; a missing STT
            ' becomes "0".
            SttR = BrameNix.Converts.ToInt(DR("STT"), 0)
            MSCV = DR("MSCV") 'chưa phóng tinh

            ' A row whose code equals this marker is painted entirely by DrawTLDataGroupRow with
            ' the same arguments, so none of the column logic below applies to it.
            If MSCV = "Ñ" Then
                DrawTLDataGroupRow(gr, DR, Top, rH, GotoRow)
                Exit Sub
            End If

            ' Zero-based index into RowFormats and into the Range addresses used below; the row
            ' header shows it plus one.
            RowIndex = DR("RowIndex")

            Dim Infos As String = ""
            Dim _CD As Boolean = False
            ' The norm-change check runs only when change notes are enabled; _CD later tints the
            ' code cell translucent red.
            If GhiChuDMSuaDoi Then
                _CD = NoteDM.mDMSuaDoiNote.DMThayDoi(DR)
            End If

            Dim ArrBuff() As String
            Dim Brs As SolidBrush
            Dim mBrushStruct, BrushGray, mBrushRed As SolidBrush
            Dim BrushBG As SolidBrush
            Dim ChuThichNote As String
            Dim tmpDG As cDienGiaiKL
            Dim Rng As Range

            Brs = Brushes.Black

            mBrushStruct = New SolidBrush(AppMain.Color_TamTinh)
            BrushGray = Brushes.Blue
            mBrushRed = Brushes.Red

            Dim mCellFont As Font = mFonts.CellFont

            BrushBG = New SolidBrush(Color.White)


            ' The Infos column holds a compressed key/value string, which is expanded here so that
            ' flags such as VCLenCao can be read.
            Infos = FenveVia.Compression.CompressFuns.DeCompressString(BrameNix.Converts.ToStr(DR("Infos"), ""), "")
            Dim StrInfos As New StringHash(Infos)

            ' Per-column cell formats for this row, indexed by the same R used for Columns below;
            ' the group branch overwrites their colours and font.
            Dim rowF As Range() = Me.RowFormats(RowIndex)
            ' When set, column 1 gets an extra marker drawn by DrawVCLenCao after its text.
            Dim mLenCao As Boolean = BrameNix.Converts.ToBool(StrInfos.Item("VCLenCao", False, False), False)

            ' Codes starting with "#" mark group rows: they get a group background, every column
            ' format is forced to black bold on the group colour, and the price checks on columns
            ' 13 to 16 are skipped.
            Dim IsCotGroup As Boolean = MSCV.StartsWith("#")
            If IsCotGroup Then
                BrushBG.Dispose()
                BrushBG = New SolidBrush(AppMain.Color_GroupBG)
                ' MoreInfo may carry a hex colour that overrides the group background; a colour
                ' that converts to pure black counts as no override, so the default group colour
                ' stays.
                Infos = BrameNix.Converts.ToStr(DR("MoreInfo"), "")
                If Infos <> "" Then
                    Dim mColor As System.Drawing.Color = BrameNix.Converts.Hex2Color(Infos)
                    If Not (mColor.R = 0 And mColor.G = 0 And mColor.B = 0) Then
                        BrushBG.Dispose()
                        BrushBG = New SolidBrush(BrameNix.Converts.Hex2Color(Infos))
                    End If
                End If
                ' This loop changes the row's format entries themselves, so every column drawn
                ' later for this row uses black bold text on the group colour.
                Dim I As Integer
                For I = 0 To rowF.Length - 1
                    rowF(I).ForeColor = Color.Black
                    rowF(I).BackColor = Color_GroupBG
                    rowF(I).Font = MiraLio.mFonts.BaseFonts_10Bold
                Next I
            End If

            Dim DataRow As DataRow = DR
            ' A second parse of the same compressed Infos; this copy receives the tooltip updates
            ' made while drawing, and it is the copy compressed back into DR("Infos") at the end.
            Dim StrInfos1 As New StringHash(FenveVia.Compression.CompressFuns.DeCompressString(BrameNix.Converts.ToStr(DR("Infos"), ""), ""))

            'REM DrawRow Chi Tiet
            rH = DataRow("Height")

            ' A negative stored height marks a hidden row: only a line across the row header is
            ' drawn, the created brushes are released, and nothing else happens, including the
            ' Infos write-back.
            If rH < 0 Then 'xu ly khi dong bi an
                gr.DrawLine(Pens.Black, 1, Y + 1, RowHeaderWidth - 1, Y + 1)
                mBrushStruct.Dispose()
                BrushBG.Dispose()
                Return
            End If

            If MSCV <> "TT" Then

                If MSCV = "#" Then        'chưa phóng tinh

                    Brs = Brushes.Black     'chưa phóng tinh
                    mCellFont = mFonts.BaseFonts_10Bold  'chưa phóng tinh

                ElseIf MSCV.StartsWith("@") Then       'chưa phóng tinh

                    Brs = Brushes.DarkViolet       'chưa phóng tinh

                End If          'chưa phóng tinh

            End If 'chưa phóng tinh

            If SttR = -7 Then       'chưa phóng tinh
                mCellFont = mFonts.BaseFonts_BaseItalic      'chưa phóng tinh
                Brs = Brushes.DimGray       'chưa phóng tinh
            End If       'chưa phóng tinh

            If State.Trim.ToUpper = "TH" Then        'chưa phóng tinh
                Brs = Brushes.DarkViolet       'chưa phóng tinh
            End If       'chưa phóng tinh


            ' Always true here, because negative heights returned above. The stored height is
            ' replaced by the height the description needs when wrapped to column 3's width inside
            ' a 300-pixel-tall layout box. For example, text measuring 37.4 gives rH 37, while
            ' text measuring 12 with DefaultRowHeight 20 gives 20.
            If rH >= 0 Then

                Rng = New Range(1, 1, BrameNix.Converts.ToStr(DataRow("TenCV"), ""))
                Infos = Rng.Value
                ' Rows without a code hold an encoded explanation; only its display text from
                ' cDienGiaiKL is measured, so the height matches what column 3 actually draws.
                If MSCV = "" Then
                    tmpDG = New cDienGiaiKL(Infos)
                    Infos = tmpDG.DienGiaiStr
                End If
                If Infos <> "" Then
                    ' Column 3's visibility is forced on just for the measurement and then
                    ' restored, leaving the user's setting unchanged.
                    Dim HienThiDL As Boolean = Columns(3).Visible
                    Columns(3).Visible = True
                    rH = gr.MeasureString(Infos, rowF(3).Font, New SizeF(Columns(3).Width, 300)).Height
                    Columns(3).Visible = HienThiDL
                End If

                If rH < DefaultRowHeight Then rH = DefaultRowHeight

            End If

            'REM Columns
            Dim Rect As Rectangle = New Rectangle(-2, Y, RowHeaderWidth + 4, rH)
            ' The row number is RowIndex + 1, drawn bottom-centred in the header; RowIndex 0 shows
            ' "1". The rectangle extends 2 pixels past each side of the header.
            gr.DrawString(RowIndex + 1, MiraLio.mFonts.HeaderFont, Brushes.Black, Rect, mStringFormats.StrFormatBottomCenter)

            ' By is the running left edge, and each visible column adds the previous column's
            ' Rect.Width. Rect is emptied here so that a hidden column 0 adds nothing before
            ' column 1.
            By = RowHeaderWidth
            Rect = New Rectangle(0, 0, 0, 0)
            ' Breakdown of the row's resource items parsed from VTs; it feeds the survey-labour
            ' check in column 2 and the zero-price material check in column 13.
            Dim hpcv As New cHPCV(BrameNix.Converts.ToStr(DataRow("VTs"), ""))

            Dim R As Integer
            ' An error inside the column sequence is reported and painting stops at that column,
            ' but the closing grid lines and the Infos write-back below still run.
            Try
                R = 0
                ' Each column block follows the same pattern: skip when the width is not positive,
                ' fill the background inset one pixel, draw the text, draw the right border, and
                ' mark the corner when the cell format carries a comment value.
                If Columns(R).Width > 0 Then
                    ' Column 0 shows the State text; its Range is built at address 1,1 rather than
                    ' at RowIndex.
                    Rng = New Range(1, 1, BrameNix.Converts.ToStr(DataRow("State"), ""))
                    Infos = Rng.Value
                    Rect = New Rectangle(By, Y, Columns(R).Width, rH)
                    gr.FillRectangle(rowF(R).BackColorBrush, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))
                    If Infos <> "" Then gr.DrawString(Infos, rowF(R).Font, rowF(R).ForeColorBrush, Rect, rowF(R).StringFormat)
                    gr.DrawLine(Drawing.Pens.Black, Rect.Right, Rect.Top, Rect.Right, Rect.Bottom)
                    If rowF(R).Value <> "" Then gridfunctions.DrawCommentConner(gr, Rect)
                End If

                R = 1
                If Columns(R).Width > 0 Then
                    ' Column 1 shows STT; negative numbers such as -7 and the value "0" are left
                    ' blank.
                    Infos = DataRow("STT")
                    If BrameNix.Converts.ToDbl(Infos, 0) < 0 Then Infos = ""
                    ' The advance must happen before Rect is rebuilt, while Rect still holds the
                    ' previous column's full width.
                    By = By + Rect.Width
                    Rect = New Rectangle(By, Y + 1, Columns(R).Width, rH - 1)
                    gr.FillRectangle(rowF(R).BackColorBrush, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))
                    If Infos <> "0" Then gr.DrawString(Infos, rowF(R).Font, rowF(R).ForeColorBrush, Rect, mStringFormats.StrFormatTopCenter)
                    ' Rect is rebuilt at full row height and full column width after the text is
                    ' drawn; the border uses it, and the next column advances By by exactly this
                    ' width. Every column repeats this step.
                    Rect = New Rectangle(By, Y, Columns(R).Width, rH)
                    gr.DrawLine(Drawing.Pens.Black, Rect.Right, Rect.Top, Rect.Right, Rect.Bottom)
                    If rowF(R).Value <> "" Then gridfunctions.DrawCommentConner(gr, Rect)

                    If mLenCao Then
                        DrawVCLenCao(gr, Rect)
                    End If
                End If

                R = 2
                If Columns(R).Width > 0 Then
                    'muc tu
                    By = By + Rect.Width
                    ' The text rectangle is inset 3 pixels from the left so the code does not
                    ' touch the border.
                    Rect = New Rectangle(By + 3, Y + 1, Columns(R).Width - 3, rH - 1)
                    If _CD Then
                        ' Alpha 50 of 255 gives a pale translucent red in place of the format's
                        ' background.
                        FillCellColor(gr, Color.FromArgb(50, Color.Red), New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))
                    Else
                        gr.FillRectangle(rowF(R).BackColorBrush, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))
                    End If

                    ' "#" codes and "@" codes are drawn plainly. Codes accepted as standard, or
                    ' rows whose state is TH, use the cell format and may get the survey-labour
                    ' check. Any other non-empty code is drawn in red.
                    If MSCV <> "" Then     'chưa phóng tinh

                        If MSCV = "#" Then
                            gr.DrawString(MSCV, rowF(R).Font, rowF(R).ForeColorBrush, Rect, mStringFormats.StrFormatTopLeft)
                        ElseIf MSCV.StartsWith("@") Then
                            gr.DrawString(MSCV, rowF(R).Font, rowF(R).ForeColorBrush, Rect, mStringFormats.StrFormatTopLeft)
                        ElseIf AppMain.IsMSCVChuan(MSCV) _
                                Or State.Trim.ToUpper = "TH" Then
                            '20170713
                            If AppMain.IsMSCVKhaoSat(MSCV) Then
                                ' Applies only to survey codes priced under one of these two
                                ' labour-pricing documents. If the first labour item's code starts
                                ' with "N2", the cell is tinted with the error colour and a
                                ' tooltip is stored under key ToolTip_2.
                                Dim VB As String = AppMain.MyGD.VanBanTinhGiaNC
                                If VB = "TT012015" _
                                    OrElse VB = "TT052016" _
                                    Then
                                    Dim VBStr As String = "01/2015/TT-BXD"
                                    If VB = "TT052016" Then
                                        VBStr = "05/2016/TT-BXD"
                                    End If
                                    ' The check needs at least one labour item, and only the first
                                    ' item's code is examined.
                                    If hpcv.NhanCongs IsNot Nothing _
                                        AndAlso hpcv.NhanCongs.Length > 0 Then
                                        If hpcv.NhanCongs(0).MSVT.StartsWith("N2") Then
                                            Dim V As String = StrInfos1.Item("ToolTip_" & 2, "", True)
                                            ' The Contains test keeps an existing tooltip from
                                            ' being rewritten on every repaint, while the error
                                            ' fill below happens on every paint.
                                            If Not V.Contains(VBStr) Then
                                                StrInfos1.Item("ToolTip_" & 2, "", True) = "Theo Thông tư " & VBStr & ": nhân công khảo sát là nhóm 1." & vbCrLf & "Bạn vui lòng tra lại mã hiệu này để áp dụng theo Thông tư."
                                            End If


                                            FillCellColor(gr, AppMain.ErrorCellColor, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))

                                        End If
                                    End If
                                End If
                            End If
                            gr.DrawString(MSCV, rowF(R).Font, New SolidBrush(rowF(R).ForeColor), Rect, rowF(R).StringFormat)
                        Else
                            ' Red marks a code that is empty of neither meaning: not "#", not
                            ' "@"-prefixed, not accepted by IsMSCVChuan, on a row whose state is
                            ' not TH.
                            gr.DrawString(MSCV, rowF(R).Font, Brushes.Red, Rect, mStringFormats.StrFormatTopLeft)
                        End If

                    End If

                    Rect = New Rectangle(By, Y, Columns(R).Width, rH)
                    gr.DrawLine(Drawing.Pens.Black, Rect.Right, Rect.Top, Rect.Right, Rect.Bottom)
                    If rowF(R).Value <> "" Then gridfunctions.DrawCommentConner(gr, Rect)
                End If

                R = 3
                If Columns(R).Width > 0 Then
                    ' Column 3 shows the work description, with its Range addressed at this row
                    ' and column.
                    Rng = New Range(RowIndex, R, BrameNix.Converts.ToStr(DataRow("TenCV"), ""))
                    Infos = Rng.Value
                    By = By + Rect.Width
                    Rect = New Rectangle(By + 3, Y + 1, Columns(R).Width - 3, rH - 2)
                    gr.FillRectangle(rowF(R).BackColorBrush, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))

                    ' Rows without a code are rendered by cDienGiaiKL, which draws the explanation
                    ' with the column's font. Other rows draw the plain text, middle-left for
                    ' group rows and with the cell's own format otherwise.
                    If MSCV = "" Then ' Rut gon Tieu de De muc
                        tmpDG = New cDienGiaiKL(Infos)
                        Dim _NoteDG As Boolean = False

                        ' _NoteDG is set only when the item at index 5 of the data row splits on
                        ' sp_iCell into exactly two parts. The second part must also be non-empty
                        ' and end the explanation text; for example, a second part "x2" with
                        ' explanation "3*4x2" sets it.
                        If tmpDG.CoDGKL Then
                            ChuThichNote = BrameNix.Converts.ToStr(DataRow(5), "")
                            If ChuThichNote <> "" Then
                                ArrBuff = Split(ChuThichNote, sp_iCell)
                                If ArrBuff.Length = 2 Then
                                    If ArrBuff(1) <> "" Then
                                        If tmpDG.DienGiaiStr.EndsWith(ArrBuff(1)) Then
                                            _NoteDG = True
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        tmpDG.CellFont = rowF(R).Font
                        ' The fourth argument passes the inverse of the GridTL_DienGiaiColor
                        ' setting.
                        tmpDG.Draw(gr, Rect, _NoteDG, Not GridTL_DienGiaiColor, False)
                    ElseIf Infos <> "" Then
                        If IsCotGroup Then
                            gr.DrawString(Infos, rowF(R).Font, rowF(R).ForeColorBrush, Rect, mStringFormats.StrFormatMiddleLeft)
                        Else
                            gr.DrawString(Infos, rowF(R).Font, New SolidBrush(rowF(R).ForeColor), Rect, rowF(R).StringFormat)
                        End If
                    End If


                    Rect = New Rectangle(By, Y, Columns(R).Width, rH)
                    gr.DrawLine(Drawing.Pens.Black, Rect.Right, Rect.Top, Rect.Right, Rect.Bottom)
                    If rowF(R).Value <> "" Then gridfunctions.DrawCommentConner(gr, Rect)
                End If

                R = 4
                If Columns(R).Width > 0 Then
                    ' Column 4 shows the unit, centred at the top of the cell.
                    Rng = New Range(RowIndex, R, BrameNix.Converts.ToStr(DataRow("DVTinh"), ""))
                    Infos = Rng.Value
                    By = By + Rect.Width
                    Rect = New Rectangle(By, Y + 1, Columns(R).Width, rH - 1)
                    gr.FillRectangle(rowF(R).BackColorBrush, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))
                    If MSCV <> "" AndAlso Not MSCV.StartsWith("#") Then
                        gr.FillRectangle(rowF(R).BackColorBrush, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))
                    End If

                    If Infos <> "" Then gr.DrawString(Infos, rowF(R).Font, rowF(R).ForeColorBrush, Rect, mStringFormats.StrFormatTopCenter)

                    Rect = New Rectangle(By, Y, Columns(R).Width, rH)
                    gr.DrawLine(Drawing.Pens.Black, Rect.Right, Rect.Top, Rect.Right, Rect.Bottom)
                    If rowF(R).Value <> "" Then gridfunctions.DrawCommentConner(gr, Rect)
                End If

                R = 5
                If Columns(R).Width > 0 Then
                    ' Column 5 shows TenCK, drawn top-left inside a rectangle inset 3 pixels.
                    Rng = New Range(RowIndex, R, BrameNix.Converts.ToStr(DataRow("TenCK"), ""))
                    Infos = Rng.Value
                    By = By + Rect.Width
                    Rect = New Rectangle(By + 3, Y + 1, Columns(R).Width - 3, rH - 1)
                    gr.FillRectangle(rowF(R).BackColorBrush, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))

                    If Infos <> "" Then gr.DrawString(Infos, rowF(R).Font, rowF(R).ForeColorBrush, Rect, mStringFormats.StrFormatTopLeft)


                    Rect = New Rectangle(By, Y, Columns(R).Width, rH)
                    gr.DrawLine(Drawing.Pens.Black, Rect.Right, Rect.Top, Rect.Right, Rect.Bottom)
                    If rowF(R).Value <> "" Then gridfunctions.DrawCommentConner(gr, Rect)
                End If

                R = 6
                If Columns(R).Width > 0 Then
                    Rng = New Range(RowIndex, R, BrameNix.Converts.ToStr(DataRow("SoCK"), ""))
                    ' The number is assigned back into a String under Option Strict Off, any dot
                    ' becomes a comma, and zero is blanked. For example, "2.5" shows as "2,5", and
                    ' a non-numeric value becomes "0" and then blank.
                    Infos = BrameNix.Converts.ToDbl(Rng.Value, 0)
                    If Infos.Contains(".") Then Infos = Infos.Replace(".", ",")
                    If Infos = "0" Then Infos = ""
                    By = By + Rect.Width
                    Rect = New Rectangle(By, Y + 1, Columns(R).Width, rH - 1)
                    gr.FillRectangle(rowF(R).BackColorBrush, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))

                    If Infos <> "" Then gr.DrawString(Infos, rowF(R).Font, rowF(R).ForeColorBrush, Rect, mStringFormats.StrFormatTopRight)


                    Rect = New Rectangle(By, Y, Columns(R).Width, rH)
                    gr.DrawLine(Drawing.Pens.Black, Rect.Right, Rect.Top, Rect.Right, Rect.Bottom)
                    If rowF(R).Value <> "" Then gridfunctions.DrawCommentConner(gr, Rect)
                End If


                R = 7
                If Columns(R).Width > 0 Then
                    ' Columns 7 to 9 (Dai, Rong, Cao) parse the dimension through Range and format
                    ' it with the quantity rounding RoundK.
                    Rng = New Range(RowIndex, R, BrameNix.Converts.ToStr(DataRow("Dai"), ""))
                    Infos = BrameNix.Converts.FormatDouble(BrameNix.Converts.ToDbl(Rng.Value, 0), RoundK, False, True)

                    By = By + Rect.Width
                    Rect = New Rectangle(By, Y + 1, Columns(R).Width, rH - 1)
                    gr.FillRectangle(rowF(R).BackColorBrush, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))

                    If Infos <> "" Then gr.DrawString(Infos, rowF(R).Font, rowF(R).ForeColorBrush, Rect, mStringFormats.StrFormatTopRight)

                    Rect = New Rectangle(By, Y, Columns(R).Width, rH)
                    gr.DrawLine(Drawing.Pens.Black, Rect.Right, Rect.Top, Rect.Right, Rect.Bottom)
                    If rowF(R).Value <> "" Then gridfunctions.DrawCommentConner(gr, Rect)
                End If

                R = 8
                If Columns(R).Width > 0 Then
                    Rng = New Range(RowIndex, R, BrameNix.Converts.ToStr(DataRow("Rong"), ""))
                    Infos = BrameNix.Converts.FormatDouble(BrameNix.Converts.ToDbl(Rng.Value, 0), RoundK, False, True)
                    By = By + Rect.Width
                    Rect = New Rectangle(By, Y + 1, Columns(R).Width, rH - 1)
                    gr.FillRectangle(rowF(R).BackColorBrush, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))

                    If Infos <> "" Then gr.DrawString(Infos, rowF(R).Font, rowF(R).ForeColorBrush, Rect, mStringFormats.StrFormatTopRight)

                    Rect = New Rectangle(By, Y, Columns(R).Width, rH)
                    gr.DrawLine(Drawing.Pens.Black, Rect.Right, Rect.Top, Rect.Right, Rect.Bottom)
                    If rowF(R).Value <> "" Then gridfunctions.DrawCommentConner(gr, Rect)
                End If

                R = 9
                If Columns(R).Width > 0 Then
                    Rng = New Range(RowIndex, R, BrameNix.Converts.ToStr(DataRow("Cao"), ""))
                    Infos = BrameNix.Converts.FormatDouble(BrameNix.Converts.ToDbl(Rng.Value, 0), RoundK, False, True)
                    By = By + Rect.Width
                    Rect = New Rectangle(By, Y + 1, Columns(R).Width, rH - 1)
                    gr.FillRectangle(rowF(R).BackColorBrush, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))

                    If Infos <> "" Then gr.DrawString(Infos, rowF(R).Font, rowF(R).ForeColorBrush, Rect, mStringFormats.StrFormatTopRight)

                    Rect = New Rectangle(By, Y, Columns(R).Width, rH)
                    gr.DrawLine(Drawing.Pens.Black, Rect.Right, Rect.Top, Rect.Right, Rect.Bottom)
                    If rowF(R).Value <> "" Then gridfunctions.DrawCommentConner(gr, Rect)
                End If

                ' Set when the extra-factor cell holds a percentage formula; the formula text then
                ' replaces the computed value in the display.
                Dim DrawKLWarm As Boolean = False
                R = 10
                If Columns(R).Width > 0 Then
                    Rng = New Range(RowIndex, R, BrameNix.Converts.ToStr(DataRow("HSPhu"), ""))
                    Infos = BrameNix.Converts.ToDbl(Rng.Value, 0)
                    ' A formula "=15%" qualifies when "15%" converts to a non-zero number, and the
                    ' cell then shows "15%". Otherwise a value of 1 is blanked and any other value
                    ' is shown with 4 decimals.
                    If Rng.Formula.StartsWith("=") _
                        AndAlso Rng.Formula.EndsWith("%") _
                        AndAlso BrameNix.Converts.ToDbl(Rng.Formula.Substring(1), 0) <> 0 _
                        Then
                        DrawKLWarm = True
                    End If
                    If DrawKLWarm Then
                        Infos = Rng.Formula.Substring(1)
                    Else
                        If Infos = 1 Then
                            Infos = ""
                        Else
                            Infos = BrameNix.Converts.FormatDouble(BrameNix.Converts.ToDbl(Infos, 0), 4, False, True)
                        End If
                    End If


                    By = By + Rect.Width
                    Rect = New Rectangle(By, Y + 1, Columns(R).Width, rH - 1)
                    gr.FillRectangle(rowF(R).BackColorBrush, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))

                    If Infos <> "" Then gr.DrawString(Infos, rowF(R).Font, rowF(R).ForeColorBrush, Rect, mStringFormats.StrFormatTopRight)

                    Rect = New Rectangle(By, Y, Columns(R).Width, rH)
                    gr.DrawLine(Drawing.Pens.Black, Rect.Right, Rect.Top, Rect.Right, Rect.Bottom)
                    If rowF(R).Value <> "" Then gridfunctions.DrawCommentConner(gr, Rect)
                End If


                ' KLPhu and KL are read before the width check, so their values are taken even
                ' when the columns are hidden.
                R = 11
                Rng = New Range(RowIndex, R, BrameNix.Converts.ToStr(DataRow("KLPhu"), ""))
                KLPhu = BrameNix.Converts.ToDbl(Rng.Value, 0)
                If Columns(R).Width > 0 Then
                    Infos = BrameNix.Converts.FormatDouble(KLPhu, RoundK, False, True)
                    By = By + Rect.Width
                    Rect = New Rectangle(By, Y + 1, Columns(R).Width, rH - 1)
                    gr.FillRectangle(rowF(R).BackColorBrush, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))
                    If Infos <> "" Then gr.DrawString(Infos, rowF(R).Font, rowF(R).ForeColorBrush, Rect, mStringFormats.StrFormatTopRight)

                    Rect = New Rectangle(By, Y, Columns(R).Width, rH)
                    gr.DrawLine(Drawing.Pens.Black, Rect.Right, Rect.Top, Rect.Right, Rect.Bottom)
                    If rowF(R).Value <> "" Then gridfunctions.DrawCommentConner(gr, Rect)
                End If


                R = 12
                Rng = New Range(RowIndex, R, BrameNix.Converts.ToStr(DataRow("KL"), ""))
                KL = BrameNix.Converts.ToDbl(Rng.Value, 0)
                If Columns(R).Width > 0 Then
                    Infos = BrameNix.Converts.FormatDouble(KL, RoundK, False, True)
                    ' A zero quantity whose raw value begins with "#" is shown as that raw text,
                    ' and such text gets the error fill; otherwise a non-white Range colour tints
                    ' the cell.
                    If KL = 0 _
                        AndAlso BrameNix.Converts.ToStr(Rng.Value, "").StartsWith("#") _
                        Then
                        Infos = Rng.Value
                    End If
                    By = By + Rect.Width
                    Rect = New Rectangle(By, Y + 1, Columns(R).Width, rH - 1)
                    If Infos.StartsWith("#") Then
                        FillCellColor(gr, AppMain.ErrorCellColor, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))
                    ElseIf Rng.BackColor.ToKnownColor <> KnownColor.White Then
                        FillCellColor(gr, Rng.BackColor, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))
                    Else
                        gr.FillRectangle(rowF(R).BackColorBrush, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))
                    End If
                    If Infos <> "" Then
                        ' Quantities on rows with positive STT are drawn in blue, others in dark
                        ' blue.
                        If SttR > 0 Then 'la hang HaoPhi
                            gr.DrawString(Infos, rowF(R).Font, Brushes.Blue, Rect, mStringFormats.StrFormatTopRight)
                        Else
                            gr.DrawString(Infos, rowF(R).Font, Brushes.DarkBlue, Rect, mStringFormats.StrFormatTopRight)
                        End If
                    End If

                    Rect = New Rectangle(By, Y, Columns(R).Width, rH)
                    gr.DrawLine(Drawing.Pens.Black, Rect.Right, Rect.Top, Rect.Right, Rect.Bottom)
                    If rowF(R).Value <> "" Then gridfunctions.DrawCommentConner(gr, Rect)
                End If


                ' Records whether the deviation tint was applied to column 13, so the zero-price
                ' material check runs only when no deviation was shown.
                Dim _Exists_SaiLech As Boolean = False
                R = 13
                Rng = New Range(RowIndex, R, BrameNix.Converts.ToStr(DataRow("DGVL"), ""))
                ' DGVL is read before the width check, and its display uses the unit-price
                ' rounding rather than RoundK.
                DGVL = BrameNix.Converts.ToDbl(Rng.Value, 0)
                If Columns(R).Width > 0 Then
                    Infos = BrameNix.Converts.FormatDouble(DGVL, AppMain.DA.QuyetToans.Round_DonGia, False, True)
                    By = By + Rect.Width
                    Rect = New Rectangle(By, Y + 1, Columns(R).Width, rH - 1)
                    gr.FillRectangle(rowF(R).BackColorBrush, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))

                    ' Group rows skip every check on the price columns 13 to 16.
                    If Not IsCotGroup Then
                        ' RowRef is the zero-based row that a "*V" reference in the material price
                        ' formula points to, and -2 means no single reference was found. "=...*V5"
                        ' on RowIndex 4 gives RowRef 4 and no error, but on RowIndex 6 the cell
                        ' gets the error fill. A non-numeric suffix gives -1 and so also the error
                        ' fill.
                        Dim RowRef As Integer = -2
                        Dim _formula As String = Rng.Formula
                        If _formula.Contains("*V") Then
                            ArrBuff = Split(_formula, "*V")
                            If ArrBuff.Length = 2 Then
                                RowRef = BrameNix.Converts.ToInt(ArrBuff(1), 0) - 1
                            End If
                        End If

                        If RowRef > -2 And RowRef <> RowIndex Then
                            FillCellColor(gr, AppMain.ErrorCellColor, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))
                        Else
                            ' With deviation marking enabled, a non-white colour already set on
                            ' the Range is painted as the cell's tint.
                            If DanhDauSaiLechDG_Enabled _
                            AndAlso Rng.BackColor.ToKnownColor <> KnownColor.White _
                            Then
                                FillCellColor(gr, Rng.BackColor, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))
                                _Exists_SaiLech = True
                            End If

                            If Not _Exists_SaiLech Then 'Khong phat hien thay sai lech gia don gia
                                ' When any material in the breakdown has a zero price, the cell
                                ' gets the light error tint, and ToolTip_13 lists those materials
                                ' minus the last two characters of TenVTGiaBangKhong, which must
                                ' be at least two characters long. Otherwise the tooltip is
                                ' cleared.
                                If hpcv.CoGiaVTBangKhong Then
                                    FillCellColor(gr, ErrorCellColorLight, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))
                                    ChuThichNote = "Đơn giá chưa bao gồm chi phí vật liệu: " & hpcv.TenVTGiaBangKhong.Substring(0, hpcv.TenVTGiaBangKhong.Length - 2)
                                    StrInfos1.Item("ToolTip_" & R, "", True) = ChuThichNote
                                Else
                                    StrInfos1.Item("ToolTip_" & R, "", True) = ""
                                End If
                            End If
                        End If

                    End If

                    If Infos <> "" Then gr.DrawString(Infos, rowF(R).Font, rowF(R).ForeColorBrush, Rect, mStringFormats.StrFormatTopRight)

                    Rect = New Rectangle(By, Y, Columns(R).Width, rH)
                    gr.DrawLine(Drawing.Pens.Black, Rect.Right, Rect.Top, Rect.Right, Rect.Bottom)
                    If rowF(R).Value <> "" Then gridfunctions.DrawCommentConner(gr, Rect)
                End If


                'DGVLp
                R = 14
                ' Columns 14 to 16 (DGVLp, DGNC, DGM) get the error fill when their formula ends
                ' with "*V0", "*W0" or "*X0" respectively; otherwise the deviation tint applies as
                ' in column 13.
                Rng = New Range(RowIndex, R, BrameNix.Converts.ToStr(DataRow("DGVLp"), ""))
                DGVLp = BrameNix.Converts.ToDbl(Rng.Value, 0)
                If Columns(R).Width > 0 Then
                    Infos = BrameNix.Converts.FormatDouble(DGVLp, AppMain.DA.QuyetToans.Round_DonGia, False, True)
                    By = By + Rect.Width
                    Rect = New Rectangle(By, Y + 1, Columns(R).Width, rH - 1)
                    gr.FillRectangle(rowF(R).BackColorBrush, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))

                    If Not IsCotGroup Then
                        If Rng.Formula.EndsWith("*V0") Then
                            FillCellColor(gr, AppMain.ErrorCellColor, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))
                        Else
                            If DanhDauSaiLechDG_Enabled AndAlso Rng.BackColor.ToKnownColor <> KnownColor.White Then
                                FillCellColor(gr, Rng.BackColor, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))
                            End If
                        End If
                    End If

                    If Infos <> "" Then gr.DrawString(Infos, rowF(R).Font, rowF(R).ForeColorBrush, Rect, mStringFormats.StrFormatTopRight)


                    Rect = New Rectangle(By, Y, Columns(R).Width, rH)
                    gr.DrawLine(Drawing.Pens.Black, Rect.Right, Rect.Top, Rect.Right, Rect.Bottom)
                    If rowF(R).Value <> "" Then gridfunctions.DrawCommentConner(gr, Rect)
                End If

                'DGNC
                R = 15
                ' DGNC uses the "*W0" suffix as its error marker and the same unit-price rounding.
                Rng = New Range(RowIndex, R, BrameNix.Converts.ToStr(DataRow("DGNC"), ""))
                DGNC = BrameNix.Converts.ToDbl(Rng.Value, 0)
                If Columns(R).Width > 0 Then
                    Infos = BrameNix.Converts.FormatDouble(DGNC, AppMain.DA.QuyetToans.Round_DonGia, False, True)
                    By = By + Rect.Width
                    Rect = New Rectangle(By, Y + 1, Columns(R).Width, rH - 1)
                    gr.FillRectangle(rowF(R).BackColorBrush, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))

                    If Not IsCotGroup Then
                        If Rng.Formula.EndsWith("*W0") Then
                            FillCellColor(gr, AppMain.ErrorCellColor, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))
                        Else
                            If DanhDauSaiLechDG_Enabled AndAlso Rng.BackColor.ToKnownColor <> KnownColor.White Then
                                FillCellColor(gr, Rng.BackColor, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))
                            End If
                        End If
                    End If

                    If Infos <> "" Then gr.DrawString(Infos, rowF(R).Font, rowF(R).ForeColorBrush, Rect, mStringFormats.StrFormatTopRight)

                    Rect = New Rectangle(By, Y, Columns(R).Width, rH)
                    gr.DrawLine(Drawing.Pens.Black, Rect.Right, Rect.Top, Rect.Right, Rect.Bottom)
                    If rowF(R).Value <> "" Then gridfunctions.DrawCommentConner(gr, Rect)
                End If

                'DGM
                R = 16
                ' DGM uses the "*X0" suffix as its error marker and the same unit-price rounding.
                Rng = New Range(RowIndex, R, BrameNix.Converts.ToStr(DataRow("DGM"), ""))
                DGM = BrameNix.Converts.ToDbl(Rng.Value, 0)
                If Columns(R).Width > 0 Then
                    Infos = BrameNix.Converts.FormatDouble(DGM, AppMain.DA.QuyetToans.Round_DonGia, False, True)
                    By = By + Rect.Width
                    Rect = New Rectangle(By, Y + 1, Columns(R).Width, rH - 1)
                    gr.FillRectangle(rowF(R).BackColorBrush, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))

                    If Not IsCotGroup Then
                        If Rng.Formula.EndsWith("*X0") Then
                            FillCellColor(gr, AppMain.ErrorCellColor, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))
                        Else
                            If DanhDauSaiLechDG_Enabled AndAlso Rng.BackColor.ToKnownColor <> KnownColor.White Then
                                FillCellColor(gr, Rng.BackColor, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))
                            End If
                        End If
                    End If

                    If Infos <> "" Then gr.DrawString(Infos, rowF(R).Font, rowF(R).ForeColorBrush, Rect, mStringFormats.StrFormatTopRight)

                    Rect = New Rectangle(By, Y, Columns(R).Width, rH)
                    gr.DrawLine(Drawing.Pens.Black, Rect.Right, Rect.Top, Rect.Right, Rect.Bottom)
                    If rowF(R).Value <> "" Then gridfunctions.DrawCommentConner(gr, Rect)
                End If

                ' Columns 17 to 20 show money totals taken straight from the data row, rounded
                ' with Round_ThanhTien, without going through Range.
                R = 17
                If Columns(R).Width > 0 Then
                    Infos = BrameNix.Converts.FormatDouble(DataRow("GTVL"), AppMain.DA.QuyetToans.Round_ThanhTien, False, True)
                    By = By + Rect.Width
                    Rect = New Rectangle(By, Y + 1, Columns(R).Width, rH - 1)
                    gr.FillRectangle(rowF(R).BackColorBrush, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))
                    If Infos <> "" Then gr.DrawString(Infos, rowF(R).Font, rowF(R).ForeColorBrush, Rect, mStringFormats.StrFormatTopRight)


                    Rect = New Rectangle(By, Y, Columns(R).Width, rH)
                    gr.DrawLine(Drawing.Pens.Black, Rect.Right, Rect.Top, Rect.Right, Rect.Bottom)
                    If rowF(R).Value <> "" Then gridfunctions.DrawCommentConner(gr, Rect)
                End If

                R = 18
                If Columns(R).Width > 0 Then
                    Infos = BrameNix.Converts.FormatDouble(DataRow("GTVLp"), AppMain.DA.QuyetToans.Round_ThanhTien, False, True)
                    By = By + Rect.Width
                    Rect = New Rectangle(By, Y + 1, Columns(R).Width, rH - 1)
                    gr.FillRectangle(rowF(R).BackColorBrush, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))
                    If Infos <> "" Then gr.DrawString(Infos, rowF(R).Font, rowF(R).ForeColorBrush, Rect, mStringFormats.StrFormatTopRight)


                    Rect = New Rectangle(By, Y, Columns(R).Width, rH)
                    gr.DrawLine(Drawing.Pens.Black, Rect.Right, Rect.Top, Rect.Right, Rect.Bottom)
                    If rowF(R).Value <> "" Then gridfunctions.DrawCommentConner(gr, Rect)
                End If


                R = 19
                If Columns(R).Width > 0 Then
                    Infos = BrameNix.Converts.FormatDouble(DataRow("GTNC"), AppMain.DA.QuyetToans.Round_ThanhTien, False, True)
                    By = By + Rect.Width
                    Rect = New Rectangle(By, Y + 1, Columns(R).Width, rH - 1)
                    gr.FillRectangle(rowF(R).BackColorBrush, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))
                    If Infos <> "" Then gr.DrawString(Infos, rowF(R).Font, rowF(R).ForeColorBrush, Rect, mStringFormats.StrFormatTopRight)

                    Rect = New Rectangle(By, Y, Columns(R).Width, rH)
                    gr.DrawLine(Drawing.Pens.Black, Rect.Right, Rect.Top, Rect.Right, Rect.Bottom)
                    If rowF(R).Value <> "" Then gridfunctions.DrawCommentConner(gr, Rect)
                End If

                R = 20
                If Columns(R).Width > 0 Then
                    Infos = BrameNix.Converts.FormatDouble(DataRow("GTM"), AppMain.DA.QuyetToans.Round_ThanhTien, False, True)
                    By = By + Rect.Width
                    Rect = New Rectangle(By, Y + 1, Columns(R).Width, rH - 1)
                    gr.FillRectangle(rowF(R).BackColorBrush, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))
                    If Infos <> "" Then gr.DrawString(Infos, rowF(R).Font, rowF(R).ForeColorBrush, Rect, mStringFormats.StrFormatTopRight)

                    Rect = New Rectangle(By, Y, Columns(R).Width, rH)
                    gr.DrawLine(Drawing.Pens.Black, Rect.Right, Rect.Top, Rect.Right, Rect.Bottom)
                    If rowF(R).Value <> "" Then gridfunctions.DrawCommentConner(gr, Rect)
                End If

                R = 21
                If Columns(R).Width > 0 Then
                    ' Columns 21 to 23 show the coefficients HSVL, HSNC and HSM; a coefficient of
                    ' exactly 1 is left blank, and others are formatted with Round_HeSo.
                    If DataRow("HSVL") = 1 Then
                        Infos = ""
                    Else
                        Infos = BrameNix.Converts.FormatDouble(DataRow("HSVL"), AppMain.DA.QuyetToans.Round_HeSo, True, True)
                    End If

                    By = By + Rect.Width
                    Rect = New Rectangle(By, Y + 1, Columns(R).Width, rH - 1)
                    gr.FillRectangle(rowF(R).BackColorBrush, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))

                    If Infos <> "" Then gr.DrawString(Infos, rowF(R).Font, rowF(R).ForeColorBrush, Rect, mStringFormats.StrFormatTopRight)

                    Rect = New Rectangle(By, Y, Columns(R).Width, rH)
                    gr.DrawLine(Drawing.Pens.Black, Rect.Right, Rect.Top, Rect.Right, Rect.Bottom)
                    If rowF(R).Value <> "" Then gridfunctions.DrawCommentConner(gr, Rect)
                End If


                R = 22
                If Columns(R).Width > 0 Then
                    If DataRow("HSNC") = 1 Then
                        Infos = ""
                    Else
                        Infos = BrameNix.Converts.FormatDouble(DataRow("HSNC"), AppMain.DA.QuyetToans.Round_HeSo, True, True)
                    End If

                    By = By + Rect.Width
                    Rect = New Rectangle(By, Y + 1, Columns(R).Width, rH - 1)
                    gr.FillRectangle(rowF(R).BackColorBrush, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))

                    If Infos <> "" Then gr.DrawString(Infos, rowF(R).Font, rowF(R).ForeColorBrush, Rect, mStringFormats.StrFormatTopRight)

                    Rect = New Rectangle(By, Y, Columns(R).Width, rH)
                    gr.DrawLine(Drawing.Pens.Black, Rect.Right, Rect.Top, Rect.Right, Rect.Bottom)
                    If rowF(R).Value <> "" Then gridfunctions.DrawCommentConner(gr, Rect)
                End If

                R = 23
                If Columns(R).Width > 0 Then
                    If DataRow("HSM") = 1 Then
                        Infos = ""
                    Else
                        Infos = BrameNix.Converts.FormatDouble(DataRow("HSM"), AppMain.DA.QuyetToans.Round_HeSo, True, True)
                    End If

                    By = By + Rect.Width
                    Rect = New Rectangle(By, Y + 1, Columns(R).Width, rH - 1)
                    gr.FillRectangle(rowF(R).BackColorBrush, New Rectangle(By + 1, Y + 1, Columns(R).Width - 1, rH - 1))

                    If Infos <> "" Then gr.DrawString(Infos, rowF(R).Font, rowF(R).ForeColorBrush, Rect, mStringFormats.StrFormatTopRight)

                    Rect = New Rectangle(By, Y, Columns(R).Width, rH)
                    gr.DrawLine(Drawing.Pens.Black, Rect.Right, Rect.Top, Rect.Right, Rect.Bottom)
                    If rowF(R).Value <> "" Then gridfunctions.DrawCommentConner(gr, Rect)
                End If


                ' When enabled, the price table name and its applied-norm info are drawn in silver
                ' just right of the last drawn column, outside the grid, at the row's top edge.
                If ShowTenDG Then
                    Infos = BrameNix.Converts.ToStr(DataRow("TenDG"), "")
                    If Infos <> "" AndAlso DGCollection.DGCollect(Infos) IsNot Nothing Then
                        Infos &= "  " & DGCollection.DGCollect(Infos).InfoValue("DinhMucApDung")
                        gr.DrawString(Infos, mFonts.BaseFonts_Base, Brushes.Silver, By + Rect.Width, Y)
                    End If
                End If

            Catch ex As Exception
                ' A reported error here does not end the method; execution continues to the row's
                ' bottom lines and the Infos write-back.
                BrameNix.mEEr.Report(ex, "GridTLQT.DrawTLDataRow", "", Nothing)
            End Try


            ' Y becomes the row's bottom edge, and By gains the last column's width so that it
            ' equals the right edge of the drawn row.
            Y = Y + rH
            By = By + Rect.Width
            ' Separator under the row number, drawn with the header pen regardless of row type.
            gr.DrawLine(HeaderGridPen, 1, Y, RowHeaderWidth - 1, Y)

            ' Group rows get solid grid lines along both the top and bottom edges, while other
            ' rows get only a dotted line along the bottom.
            If IsCotGroup Then
                gr.DrawLine(AppMain.GridPen, 1, Y - rH, By, Y - rH)
                gr.DrawLine(AppMain.GridPen, 1, Y, By, Y)
            Else
                gr.DrawLine(GridDotPen, 1, Y, By, Y)
            End If

            ' Stores the tooltips changed during painting (ToolTip_2 and ToolTip_13) by
            ' recompressing the updated hash into the row, so drawing also modifies DR.
            DR("Infos") = FenveVia.Compression.CompressFuns.CompressString(StrInfos1.ToStrX, "")

            ' Brushes created with New are released here; the shared Brushes instances assigned
            ' earlier are not disposed.
            mBrushStruct.Dispose()
            BrushBG.Dispose()
            DataRow = Nothing

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTLQT.DrawTLDataRow", "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Fills rc using a one-off brush of colour c that Using disposes. It serves colours with no
    ''' cached brush, such as the translucent red, the error colours and Range back colours.
    ''' </summary>
    Private Sub FillCellColor(ByVal gr As Graphics, ByVal c As Color, ByVal rc As Rectangle)
        Using b As New SolidBrush(c)
            gr.FillRectangle(b, rc)
        End Using
    End Sub


#End Region


End Class
