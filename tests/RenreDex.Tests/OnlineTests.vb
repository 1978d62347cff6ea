Imports Xunit

Public Class OnlineTests
  <Fact>
  Public Sub WithNoBidPageOpenBothWaysAskForIt()
    ' With no bid page open, both the read and the write throw, but only the read's message is
    ' checked.
    Assert.Equal("Xin hãy mở trang web 'Mẫu số 18. BẢNG TỔNG HỢP GIÁ DỰ THẦU'",
                 Assert.Throws(Of Exception)(Function() VeltaRa.Online.GetCVmoiThau()).Message)
    Assert.Throws(Of Exception)(Sub() VeltaRa.Online.SetGiaThau(New Data.DataTable()))
  End Sub
End Class
