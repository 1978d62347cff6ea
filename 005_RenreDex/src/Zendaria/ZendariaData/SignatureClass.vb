' Holds a printable signature block and a named collection of such blocks. Each cSignature carries
' five strings (a lookup name, a date line, a title, a person's name and a note). It can be
' flattened to a separator-joined string and rebuilt from one, measured, and drawn onto a Graphics
' surface. cSignatureCollection keys the blocks by Name in a Hashtable and joins their strings
' with a second, outer separator, so the whole set round-trips through one string. Drawing and
' measuring both fill the #TinhTP, #Day, #Month and #Year placeholders from the current date and a
' toolbar combo box on Form1; drawing turns <B>, <I>, <U> and <S> tags into font styles, while
' measuring strips them.
Imports System.Drawing.Font
Imports BrameNix.ConstDefinition
Imports MiraLio.mFonts
Imports MiraLio.mStringFormats
Imports RenreDex.Zendaria.ZendariaData.DGCollection
Namespace Zendaria.ZendariaData
<Serializable()> _
Friend Class cSignature
    ''' <summary>
    ''' Lookup key used by cSignatureCollection; a block whose name is empty is never stored there.
    ''' </summary>
    Private _Name As String 'Ten khung ky ten ma trong do se luu toan bo cac doi tuong khac
    ' Ten khung ky ten de truy hoi du lieu khi in ra
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property
    ''' <summary>
    ''' Template for the first printed line; the placeholders are only replaced at measure and draw
    ''' time, so the stored text keeps them.
    ''' </summary>
    Private _txtNgayThang As String 'Ngay thang
    ' Ngay thang - Co the chia thanh cac Word (#GiaTriGhiSo) hoan toan va lan luot duoc truyen het vao, bao gom: #TinhTP #Day #Month #Year
    ' Vi du Nhap noi dung la "/#tinhtp ngay #Day thang #Month nam #Year" thi sau khi in se la /TP. Ho Chi Minh ... neu in ngay luc do rang 2 thi se la thang 10 nam 2007
    Public Property txtNgayThang() As String
        Get
            Return _txtNgayThang
        End Get
        Set(ByVal Value As String)
            _txtNgayThang = Value
        End Set
    End Property
    Private _txtChucDanh As String 'Chuc danh
    ' Chuc danh
    Public Property txtChucDanh() As String
        Get
            Return _txtChucDanh
        End Get
        Set(ByVal Value As String)
            _txtChucDanh = Value
        End Set
    End Property
    Private _txtHoTen As String 'Ho Ten
    ' Ho va Ten nguoi
    Public Property txtHoTen() As String
        Get
            Return _txtHoTen
        End Get
        Set(ByVal Value As String)
            _txtHoTen = Value
        End Set
    End Property
    Private _txtGhiChu As String 'Ghi chu
    ' Ghi chu ..
    Public Property txtGhiChu() As String
        Get
            Return _txtGhiChu
        End Get
        Set(ByVal Value As String)
            _txtGhiChu = Value
        End Set
    End Property

    ''' <summary>
    ''' Resets every field to an empty string rather than Nothing, so ToStrX and the empty-string
    ''' checks in the other methods see a uniform value.
    ''' </summary>
    Private Sub Clear()
        _Name = ""
        _txtNgayThang = ""
        _txtChucDanh = ""
        _txtHoTen = ""
        _txtGhiChu = ""
    End Sub
    Public Sub New()
        Clear()
    End Sub
    Public Sub New(ByVal iName As String, ByVal itxtNgayThang As String, ByVal itxtChucDanh As String, ByVal itxtHoTen As String, ByVal itxtGhiChu As String)
        _Name = iName
        _txtNgayThang = itxtNgayThang
        _txtChucDanh = itxtChucDanh
        _txtHoTen = itxtHoTen
        _txtGhiChu = itxtGhiChu
    End Sub

    '------------------------------------------------------------------------------------
    ' Doc du lieu từ String
    '------------------------------------------------------------------------------------
    Public Sub New(ByVal str As String)
        Clear()
        ' An empty input leaves all five fields empty, which gives an empty Name that the
        ' collection skips.
        If str = "" Then Exit Sub
        Dim II() As String = Split(str, sp_iDataRow)
        ' Any piece count other than exactly five is rejected whole, leaving the fields as Clear
        ' set them; field text must therefore not contain sp_iDataRow.
        If II.Length <> 5 Then Exit Sub
        _Name = II(0)
        _txtNgayThang = II(1)
        _txtChucDanh = II(2)
        _txtHoTen = II(3)
        _txtGhiChu = II(4)
    End Sub

    '------------------------------------------------------------------------------------
    ' Ghi du lieu vao String
    '------------------------------------------------------------------------------------
    Public Function ToStrX() As String
        ' The field order here must match the index order read by New(str), or a round trip would
        ' shift values between fields.
        Return _Name & sp_iDataRow & _
               _txtNgayThang & sp_iDataRow & _
               _txtChucDanh & sp_iDataRow & _
               _txtHoTen & sp_iDataRow & _
               _txtGhiChu
    End Function
    '------------------------------------------------------------------------------------
    ' Lay kich thuoc Khung ky
    '------------------------------------------------------------------------------------
    Public Function MeasureWidth(ByRef gr As Graphics) As Integer
        ' Finds the widest of the four printed lines after placeholder replacement and tag
        ' removal. Each line is measured in the same base font that _Draw starts from for it, and
        ' empty lines are skipped.
        Dim aTxt As String
        Dim aWidth As Integer
        Dim aMaxWidth As Integer = 0

        With Me
            '--------------------------------------------------------------------------------
            ' Chuoi 1: va phan 2: _txtChucDanh , phan 3: _txtHoTen , phan 4: _txtGhiChu
            '--------------------------------------------------------------------------------
            aTxt = ._txtNgayThang
            If aTxt <> "" Then
                '----------------------------------------------------------------
                ' Thay the lai nhung gia tri #ABC
                '----------------------------------------------------------------
                aTxt = aTxt.Replace("#TinhTP", Form1.UToolBar1.cb_TinhTP.Text)
                ' Day and month are zero-padded to two digits, e.g. day 5 becomes "05" while 12
                ' stays "12".
                Dim aDayMonth As String = Now.Day
                If aDayMonth.Length = 1 Then aDayMonth = "0" & aDayMonth
                aTxt = aTxt.Replace("#Day", aDayMonth)
                aDayMonth = Now.Month
                If aDayMonth.Length = 1 Then aDayMonth = "0" & aDayMonth
                aTxt = aTxt.Replace("#Month", aDayMonth)
                aTxt = aTxt.Replace("#Year", Now.Year)

                ' Only the tag markers are removed here, so the measured text matches what GetFont
                ' leaves for drawing; extra widths from bold or italic added by tags are not
                ' reflected.
                aTxt = aTxt.Replace("<B>", "").Replace("</B>", "")
                aTxt = aTxt.Replace("<I>", "").Replace("</I>", "")
                aTxt = aTxt.Replace("<U>", "").Replace("</U>", "")
                aTxt = aTxt.Replace("<S>", "").Replace("</S>", "")

                aWidth = gr.MeasureString(aTxt, BaseFonts_BaseItalic).Width
                aMaxWidth = Math.Max(aMaxWidth, aWidth)
            End If
            aTxt = ._txtChucDanh
            If aTxt <> "" Then
                aTxt = aTxt.Replace("<B>", "").Replace("</B>", "")
                aTxt = aTxt.Replace("<I>", "").Replace("</I>", "")
                aTxt = aTxt.Replace("<U>", "").Replace("</U>", "")
                aTxt = aTxt.Replace("<S>", "").Replace("</S>", "")

                aWidth = gr.MeasureString(aTxt, BaseFonts_BaseBold).Width
                aMaxWidth = Math.Max(aMaxWidth, aWidth)
            End If
            aTxt = ._txtHoTen
            If aTxt <> "" Then
                aTxt = aTxt.Replace("<B>", "").Replace("</B>", "")
                aTxt = aTxt.Replace("<I>", "").Replace("</I>", "")
                aTxt = aTxt.Replace("<U>", "").Replace("</U>", "")
                aTxt = aTxt.Replace("<S>", "").Replace("</S>", "")

                aWidth = gr.MeasureString(aTxt, BaseFonts_Base).Width
                aMaxWidth = Math.Max(aMaxWidth, aWidth)
            End If
            aTxt = ._txtGhiChu
            If aTxt <> "" Then
                aTxt = aTxt.Replace("<B>", "").Replace("</B>", "")
                aTxt = aTxt.Replace("<I>", "").Replace("</I>", "")
                aTxt = aTxt.Replace("<U>", "").Replace("</U>", "")
                aTxt = aTxt.Replace("<S>", "").Replace("</S>", "")

                aWidth = gr.MeasureString(aTxt, BaseFonts_Base).Width
                aMaxWidth = Math.Max(aMaxWidth, aWidth)
            End If
        End With
        ' Adds 20 pixels of margin to the widest line, e.g. widths 150, 180 and 120 give 200.
        Return aMaxWidth + 20
    End Function
    '------------------------------------------------------------------------------------
    ' Ve Khung ky ten
    '------------------------------------------------------------------------------------
    Public Sub Draw(ByRef gr As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal AreaWidth As Integer, Optional ByVal VungKyTenHeight As Integer = 100)
        _Draw(gr, x, y, AreaWidth, VungKyTenHeight)
    End Sub
    Private Sub _Draw(ByRef gr As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal AreaWidth As Integer, Optional ByVal VungKyTenHeight As Integer = 100)
        Dim aTxt As String
        Dim aW As Integer
        Dim aF As Font

        '--------------------------------------------------------------------------------
        ' Chuoi 1
        '--------------------------------------------------------------------------------
        With Me
            If ._txtNgayThang <> "" Then
                aTxt = ._txtNgayThang
                '----------------------------------------------------------------
                ' Thay the lai nhung gia tri #ABC
                '----------------------------------------------------------------
                Dim TenTinhX = ""
                ' Because TenTinhX starts empty, the province text always comes from the toolbar
                ' combo box at draw time.
                If TenTinhX.Trim = "" Then TenTinhX = Form1.UToolBar1.cb_TinhTP.Text
                aTxt = aTxt.Replace("#TinhTP", TenTinhX)
                Dim aDayMonth As String = Now.Day
                If aDayMonth.Length = 1 Then aDayMonth = "0" & aDayMonth
                aTxt = aTxt.Replace("#Day", aDayMonth)
                aDayMonth = Now.Month
                If aDayMonth.Length = 1 Then aDayMonth = "0" & aDayMonth
                aTxt = aTxt.Replace("#Month", aDayMonth)
                aTxt = aTxt.Replace("#Year", Now.Year)

                ' GetFont receives aTxt ByRef and strips the tags from it, so the string drawn
                ' next no longer contains them.
                aF = GetFont(aTxt, BaseFonts_BaseItalic)
                gr.DrawString(aTxt, aF, Brushes.Black, New Rectangle(x, y, AreaWidth, 17), StrFormatMiddleCenter)
                ' GetFont returns the shared base font when no style was added, so only a newly
                ' built font is disposed.
                If aF IsNot BaseFonts_BaseItalic Then aF.Dispose()
            End If
        End With
        ' Advances even when the date line is empty, keeping every later line at the same
        ' position.
        y += 17
        '--------------------------------------------------------------------------------
        ' Chuoi 2
        '--------------------------------------------------------------------------------
        With Me
            If ._txtChucDanh <> "" Then
                ' A backslash in the title becomes a line break, letting a title span several
                ' centred lines.
                aTxt = ._txtChucDanh.Replace("\", vbCrLf)
                aF = GetFont(aTxt, BaseFonts_BaseBold)
                ' Height of the title wrapped to AreaWidth, used as its box height; the stored
                ' integer is truncated from the measured float.
                aW = gr.MeasureString(aTxt, aF, AreaWidth).Height
                gr.DrawString(aTxt, aF, Brushes.Black, New Rectangle(x, y, AreaWidth, aW), StrFormatMiddleCenter)
                If aF IsNot BaseFonts_BaseBold Then aF.Dispose()
            End If
        End With
        ' Advances by the signing area only, so a multi-line title draws inside the top of that
        ' space rather than pushing the name down.
        y += VungKyTenHeight

        '--------------------------------------------------------------------------------
        ' Chuoi 3
        '--------------------------------------------------------------------------------
        With Me
            If ._txtHoTen <> "" Then
                aTxt = ._txtHoTen
                aF = GetFont(aTxt, BaseFonts_Base)
                gr.DrawString(aTxt, aF, Brushes.Black, New Rectangle(x, y, AreaWidth, 20), StrFormatMiddleCenter)
                If aF IsNot BaseFonts_Base Then aF.Dispose()
            End If
        End With
        y += 20

        '--------------------------------------------------------------------------------
        ' Chuoi 4
        '--------------------------------------------------------------------------------
        With Me
            If ._txtGhiChu <> "" Then
                aTxt = ._txtGhiChu
                aF = GetFont(aTxt, BaseFonts_Base)
                gr.DrawString(aTxt, aF, Brushes.Black, New Rectangle(x, y, AreaWidth, 17), StrFormatMiddleCenter)
                If aF IsNot BaseFonts_Base Then aF.Dispose()
            End If
        End With
    End Sub
    ''' <summary>
    ''' Applies each tag found anywhere in txt to the whole string, not to a span, and removes that
    ''' tag pair from txt. Example: "&lt;B&gt;X&lt;/B&gt;" with an italic base returns a new Bold
    ''' Italic font and leaves txt as "X". A closing tag without its opening tag stays in the text.
    ''' </summary>
    Private Function GetFont(ByRef txt As String, ByVal FO As Font) As Font
        Dim aBase As Font = FO
        If txt.Contains("<B>") Then
            txt = txt.Replace("<B>", "").Replace("</B>", "")
            ' Adding a style the font already has is skipped, which keeps the += on the flags
            ' equivalent to setting one bit.
            If Not FO.Bold Then
                Dim S = FO.Style
                S += FontStyle.Bold
                FO = NewStyle(FO, S, aBase)
            End If
        End If
        If txt.Contains("<I>") Then
            txt = txt.Replace("<I>", "").Replace("</I>", "")
            If Not FO.Italic Then
                Dim S = FO.Style
                S += FontStyle.Italic
                FO = NewStyle(FO, S, aBase)
            End If
        End If
        If txt.Contains("<U>") Then
            txt = txt.Replace("<U>", "").Replace("</U>", "")
            If Not FO.Underline Then
                Dim S = FO.Style
                S += FontStyle.Underline
                FO = NewStyle(FO, S, aBase)
            End If
        End If
        If txt.Contains("<S>") Then
            txt = txt.Replace("<S>", "").Replace("</S>", "")
            If Not FO.Strikeout Then
                Dim S = FO.Style
                S += FontStyle.Strikeout
                FO = NewStyle(FO, S, aBase)
            End If
        End If
        Return FO
    End Function
    ''' <summary>
    ''' Builds a font with the new style. The font it replaces is disposed unless it is the caller's
    ''' base, so a chain of tags leaves at most one newly built font alive.
    ''' </summary>
    Private Function NewStyle(ByVal FO As Font, ByVal S As FontStyle, ByVal Base As Font) As Font
        Dim NF As New Font(FO.FontFamily, FO.Size, S)
        If FO IsNot Base Then FO.Dispose()
        Return NF
    End Function
End Class
''' <summary>
''' Named set of signature blocks keyed by cSignature.Name; Hashtable keys are case-sensitive
''' strings here.
''' </summary>
<Serializable()> _
Friend Class cSignatureCollection
    Private _Signatures As Collections.Hashtable
    ' Tap hop toan The Khung ky ten
    Public Property Signatures() As Collections.Hashtable
        Get
            Return _Signatures
        End Get
        Set(ByVal Value As Collections.Hashtable)
            _Signatures = Value
        End Set
    End Property
    Private Sub Clear()
        _Signatures = New Collections.Hashtable
    End Sub
    Public Sub New()
        _Signatures = New Collections.Hashtable
        Clear()
    End Sub
    '------------------------------------------------------------------------------------
    ' Doc du lieu từ String
    '------------------------------------------------------------------------------------
    Public Sub New(ByVal str As String)
        _Signatures = New Collections.Hashtable
        Clear()
        If str = "" Then Exit Sub
        ' Each outer piece is parsed by cSignature's string constructor, and pieces that fail to
        ' parse come back with an empty Name.
        Dim II() As String = Split(str, sp_oDataRow)
        Dim aSign As cSignature
        For z As Integer = 0 To II.Length - 1
            aSign = New cSignature(II(z))
            ' Hashtable.Add raises an ArgumentException if two pieces carry the same name.
            If aSign.Name <> "" Then
                _Signatures.Add(aSign.Name, aSign)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Ignores Nothing and unnamed blocks; a name already present raises an ArgumentException from
    ''' Hashtable.Add.
    ''' </summary>
    Public Sub Add(ByVal Sign As cSignature)
        If Sign Is Nothing Then Exit Sub
        If Sign.Name = "" Then Exit Sub
        _Signatures.Add(Sign.Name, Sign)
    End Sub
    Public Sub Remove(ByVal SignName As String)
        If SignName = "" Then Exit Sub
        If _Signatures.ContainsKey(SignName) Then
            _Signatures.Remove(SignName)
        End If
    End Sub
    ''' <summary>
    ''' Reading a missing name returns a fresh empty block that is not stored, so callers always get
    ''' an object to draw.
    ''' </summary>
    Default Public Property Item(ByVal SignName As String) As cSignature
        Get
            If Not ContainsKey(SignName) Then
                Return New cSignature
            End If
            Return _Signatures(SignName)
        End Get
        Set(ByVal Value As cSignature)
            If Not _Signatures.ContainsKey(SignName) Then
                ' A new entry is keyed by Value.Name, not by SignName; when that name is empty,
                ' Add stores nothing.
                Add(Value)
            Else
                _Signatures(SignName) = Value
            End If
        End Set
    End Property
    Public Function ContainsKey(ByVal SignName As String) As Boolean
        Return _Signatures.ContainsKey(SignName)
    End Function

    Public ReadOnly Property Count() As Integer
        Get
            Return _Signatures.Count
        End Get
    End Property
    '------------------------------------------------------------------------------------
    ' Ghi du lieu vao String
    '------------------------------------------------------------------------------------
    Public Function ToStrX() As String
        ' An empty collection serialises to "", which New(str) reads back as an empty collection.
        If Count = 0 Then Return ""
        Dim keys(Count - 1) As String
        _Signatures.Keys.CopyTo(keys, 0)
        ' Sorting the keys gives a stable output order, since Hashtable enumeration order is not
        ' fixed.
        Array.Sort(keys)
        Dim aSign As cSignature
        Dim Str As String

        aSign = _Signatures(keys(0))
        Str = aSign.ToStrX
        If keys.Length > 1 Then
            For z As Integer = 1 To keys.Length - 1
                aSign = _Signatures(keys(z))
                Str &= sp_oDataRow & aSign.ToStrX
            Next
        End If
        Return Str
    End Function

    ''' <summary>
    ''' Replaces the contents with five pairs of defaults, one per report name prefix. Suffix 1 is a
    ''' preparer block with no date line, and suffix 2 is a presiding block with a date template and
    ''' a certificate note.
    ''' </summary>
    Public Sub SetDefault()
        Clear()

        Dim aSign As cSignature
        aSign = New cSignature("THKPHM1", "", "NGƯỜI LẬP", "NGUYỄN VĂN A", "")
        Add(aSign)
        aSign = New cSignature("THKPHM2", "#TinhTP, ngày #Day tháng #Month năm #Year", "NGƯỜI CHỦ TRÌ", "NGUYỄN VĂN B", "Chứng chỉ KS định giá XD hạng ..., số ...")
        Add(aSign)

        aSign = New cSignature("THGiaDuThau1", "", "NGƯỜI LẬP", "NGUYỄN VĂN A", "")
        Add(aSign)
        aSign = New cSignature("THGiaDuThau2", "#TinhTP, ngày #Day tháng #Month năm #Year", "NGƯỜI CHỦ TRÌ", "NGUYỄN VĂN B", "Chứng chỉ KS định giá XD hạng ..., số ...")
        Add(aSign)

        aSign = New cSignature("THCPXD1", "", "NGƯỜI LẬP", "NGUYỄN VĂN A", "")
        Add(aSign)
        aSign = New cSignature("THCPXD2", "#TinhTP, ngày #Day tháng #Month năm #Year", "NGƯỜI CHỦ TRÌ", "NGUYỄN VĂN B", "Chứng chỉ KS định giá XD hạng ..., số ...")
        Add(aSign)

        aSign = New cSignature("THCPTB1", "", "NGƯỜI LẬP", "NGUYỄN VĂN A", "")
        Add(aSign)
        aSign = New cSignature("THCPTB2", "#TinhTP, ngày #Day tháng #Month năm #Year", "NGƯỜI CHỦ TRÌ", "NGUYỄN VĂN B", "Chứng chỉ KS định giá XD hạng ..., số ...")
        Add(aSign)

        aSign = New cSignature("THKP1", "", "NGƯỜI LẬP", "NGUYỄN VĂN A", "")
        Add(aSign)
        aSign = New cSignature("THKP2", "#TinhTP, ngày #Day tháng #Month năm #Year", "NGƯỜI CHỦ TRÌ", "(Ký, họ tên)", "Chứng chỉ KS định giá XD hạng ..., số ...")
        Add(aSign)
    End Sub
End Class
End Namespace
