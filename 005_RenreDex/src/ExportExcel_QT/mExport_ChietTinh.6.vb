' Writes the closing formulas for one item row of a worksheet: columns K to S of the row after
' CVRow get formulas built from group subtotals in column J and coefficients in the row after
' HSCPRow. The row arguments are zero-based, and each one gets +1 to form an A1 reference. The
' strings stored in CVDataRow decide which base column M uses and whether S is rewritten. In VB, +
' binds tighter than &, so "J" & 4 + 1 gives "J5".
Option Explicit On

Imports BrameNix
Imports MiraLio
Imports ElriNia

Imports SpreadsheetGear
Imports SpreadsheetGear.Shapes

Namespace ExportExcel_QT
    Partial Module mExport_ChietTinh


        Friend Sub EndCV_Of_ChietTinhNgang_HSDCDoc(ByRef WS As IWorksheet, ByVal CVDataRow As DataRow, ByVal CVRow As Integer, ByVal HSCPRow As Integer, ByVal RowNhomVLC As Integer, ByVal RowNhomVLP As Integer, ByVal RowNhomNC As Integer, ByVal RowNhomM As Integer)
            Try
                ' A CVRow of zero or less means there is no item row, so nothing is written.
                If CVRow <= 0 Then Exit Sub

                With WS
                    'Ghi CT chi phi truc tiep khac = (tong cac nhom)*HS
                    Dim formula_str As String = ""
                    ' A group row of zero or less is skipped. For example, RowNhomVLC=4 and
                    ' RowNhomNC=9 build "+J5+J10".
                    If RowNhomVLC > 0 Then
                        formula_str = formula_str & "+J" & RowNhomVLC + 1
                    End If
                    If RowNhomVLP > 0 Then
                        formula_str = formula_str & "+J" & RowNhomVLP + 1
                    End If
                    If RowNhomNC > 0 Then
                        formula_str = formula_str & "+J" & RowNhomNC + 1
                    End If
                    If RowNhomM > 0 Then
                        formula_str = formula_str & "+J" & RowNhomM + 1
                    End If
                    If formula_str <> "" Then
                        ' Drops the leading "+". With HSCPRow=2, the example above becomes
                        ' "=(J5+J10)*K3".
                        formula_str = formula_str.Substring(1)
                        formula_str = "=(" & formula_str & ")*K" & HSCPRow + 1
                    Else
                        ' With no groups, K still gets a formula that points at the coefficient
                        ' cell, but its value is 0.
                        formula_str = "=0" & "*K" & HSCPRow + 1
                    End If
                    .Cells("K" & CVRow + 1).Formula = formula_str

                    'Truc tiep = tong cac nhom + CP truc tiep khac
                    formula_str = ""
                    If RowNhomVLC > 0 Then
                        formula_str = formula_str & "+J" & RowNhomVLC + 1
                    End If
                    If RowNhomVLP > 0 Then
                        formula_str = formula_str & "+J" & RowNhomVLP + 1
                    End If
                    If RowNhomNC > 0 Then
                        formula_str = formula_str & "+J" & RowNhomNC + 1
                    End If
                    If RowNhomM > 0 Then
                        formula_str = formula_str & "+J" & RowNhomM + 1
                    End If
                    ' Column K is always appended, so the string is never empty and its first "+"
                    ' can always be dropped.
                    formula_str = formula_str & "+K" & CVRow + 1
                    formula_str = "=" & formula_str.Substring(1)
                    .Cells("L" & CVRow + 1).Formula = formula_str

                    'CP Chung
                    formula_str = CVDataRow("CPChung")
                    ' Only the part after the sp_iCell separator is read. Its prefix chooses the
                    ' base for M: "=L" uses this row's L, and "=J" uses the labour group's J. Any
                    ' other prefix, or no separator, leaves M as it was.
                    Dim CommandParas As String() = Split(formula_str, ConstDefinition.sp_iCell)
                    If CommandParas.Length > 1 Then
                        formula_str = CommandParas(1)
                        If formula_str.StartsWith("=L") Then
                            formula_str = "=L" & CVRow + 1 & "*M" & HSCPRow + 1
                            .Cells("M" & CVRow + 1).Formula = formula_str
                        ElseIf formula_str.StartsWith("=J") Then
                            formula_str = "=0"
                            If RowNhomNC > 0 Then formula_str = "=J" & RowNhomNC + 1 & "*M" & HSCPRow + 1
                            .Cells("M" & CVRow + 1).Formula = formula_str
                        End If
                    End If

                    'T.Gian TH
                    .Cells("N" & CVRow + 1).Formula = ("=(Lz+Mz)*N" & HSCPRow + 1).Replace("z", CVRow + 1)
                    'Gia TH
                    .Cells("O" & CVRow + 1).Formula = "=Lz+Mz+Nz".Replace("z", CVRow + 1)

                    ' P and R each multiply the running total by the coefficient in the same
                    ' column of the coefficient row.
                    .Cells("P" & CVRow + 1).Formula = "=O" & CVRow + 1 & "*P" & HSCPRow + 1
                    .Cells("Q" & CVRow + 1).Formula = "=Oz+Pz".Replace("z", CVRow + 1)

                    .Cells("R" & CVRow + 1).Formula = "=Q" & CVRow + 1 & "*R" & HSCPRow + 1
                    'DG Tong Hop
                    .Cells("S" & CVRow + 1).Formula = "=Qz+Rz".Replace("z", CVRow + 1)

                    ' If the stored formula starts with "=O" and contains "+P", S is rewritten as
                    ' O+P in place of Q+R.
                    formula_str = CVDataRow("DGTongHop")
                    CommandParas = Split(formula_str, ConstDefinition.sp_iCell)
                    If CommandParas.Length > 1 Then
                        formula_str = CommandParas(1)
                        If formula_str.StartsWith("=O") And formula_str.Contains("+P") Then
                            'DG Tong Hop
                            .Cells("S" & CVRow + 1).Formula = "=Oz+Pz".Replace("z", CVRow + 1)
                        End If
                    End If
                End With
            Catch ex As Exception
                ' The error is reported instead of raised, so cells written before the failure
                ' keep their formulas.
                BrameNix.mEEr.Report(ex, "EndCV_Of_ChietTinhNgang_HSDCDoc", "", Nothing)
            End Try
        End Sub

    End Module

End Namespace
