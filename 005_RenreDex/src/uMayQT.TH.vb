' Written for the build: the rest of the settlement's machines screen uMayQT that cGiaiDoan reads: its fuel summary
' (GridTHNL1) and machine operators' wage summary (GridTHTL1), on two more tabs (AddTHSheets, called by uGDEditor),
' showing the phase's kept copies.
Imports System.Windows.Forms

Partial Public Class uMayQT

    Friend WithEvents GridTHNL1 As GridTHNLQT
    Friend WithEvents GridTHTL1 As GridTHTLQT

    Friend Sub AddTHSheets()
        If GridTHNL1 IsNot Nothing Then Exit Sub
        GridTHNL1 = New GridTHNLQT
        GridTHTL1 = New GridTHTLQT
        GridTHNL1.SavedData = Function() If(MyGD Is Nothing, Nothing, MyGD.GridData_THNL)
        GridTHTL1.SavedData = Function() If(MyGD Is Nothing, Nothing, MyGD.GridData_THTL)
        uMainContentsQT.AddPage(InvTabControl1, "Tổng hợp nhiên liệu", GridTHNL1)
        uMainContentsQT.AddPage(InvTabControl1, "Tổng hợp tiền lương thợ lái", GridTHTL1)
    End Sub
End Class
