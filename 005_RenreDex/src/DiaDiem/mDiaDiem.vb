' Maps a province name and a district name to a number from 1 to 4, using a hard-coded table for
' each province. GetVung is the entry point and forwards to _GetVung. _GetVung first rewrites the
' district's prefix into a short form, then selects on the exact province string. Within each
' province, the district is matched either against literal lists of names or only by whether it
' starts with a prefix such as "tp " or "Quận ". A province that is not listed yields 3, and any
' exception is reported and yields 0.
Namespace DiaDiem
Module mDiaDiem
    ''' <summary>
    ''' Returns whatever _GetVung returns, and is the only way to reach it from outside the module
    ''' because _GetVung is Private. Both arguments are passed ByVal, so the prefix rewriting inside
    ''' _GetVung never changes the caller's strings.
    ''' </summary>
    Friend Function GetVung(ByVal TinhTP As String, ByVal QuanHuyen As String) As Integer
        Return _GetVung(TinhTP, QuanHuyen)
    End Function
    ''' <summary>
    ''' The result is 1 to 4 for a listed province and 3 for any other province string. It is 0 when
    ''' an exception occurs, because the Catch path reaches End Function without a Return, and a
    ''' Visual Basic function then yields Integer's default. A QuanHuyen of Nothing takes this 0
    ''' path, because the first Replace call throws.
    ''' </summary>
    Private Function _GetVung(ByVal TinhTP As String, ByVal QuanHuyen As String) As Integer
        Try
            'Bỏ tiền tố trước, tránh nhầm lẫn (vd. Thành phố Lạng Sơn)
            QuanHuyen = QuanHuyen.Replace("Thành phố ", "tp ")
            ' String.Replace is ordinal and case-sensitive, and it replaces every occurrence, not
            ' only a leading one. A lowercase or differently spelled prefix is left unchanged and
            ' will usually miss the literal lists below. Example: "Thị xã Từ Sơn" with province
            ' "Bắc Ninh" becomes "tx Từ Sơn" and returns 2.
            QuanHuyen = QuanHuyen.Replace("Thị xã ", "tx ")
            ' The rural prefix is removed entirely, so rural districts are matched by their bare
            ' name; for example, "Huyện Quế Võ" becomes "Quế Võ". "Quận " is not rewritten, and
            ' several provinces below rely on it staying so that StartsWith can test for it.
            QuanHuyen = QuanHuyen.Replace("Huyện ", "")
            ' The province label must match one of these literals as spelled here, including the
            ' spaced hyphen in "Bà Rịa - Vũng Tàu"; otherwise the final Case Else is used. The
            ' same district name can give different results under different provinces. For
            ' example, "Châu Thành" gives 3 in Bến Tre, Hậu Giang, Kiên Giang, Long An and Tiền
            ' Giang, but 4 in An Giang, where it is not listed.
            Select Case TinhTP
                Case "An Giang"
                    Select Case QuanHuyen
                        Case "tp Long Xuyên"
                            Return 2
                        Case "tp Châu Đốc", "tx Tân Châu"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Bà Rịa - Vũng Tàu"
                    Select Case QuanHuyen
                        Case "tp Vũng Tàu"
                            Return 1
                        ' Bare names such as "Tân Thành" match whether the input was "Huyện Tân
                        ' Thành" or had no prefix, because the prefix was stripped above. A "Thị
                        ' xã" form would have become "tx Tân Thành" and would fall to 4.
                        Case "tp Bà Rịa", "Tân Thành"
                            Return 2
                        Case "Long Điền", "Đất Đỏ", "Xuyên Mộc", "Châu Đức", "Côn Đảo"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Bình Định"
                    Select Case QuanHuyen
                        Case "tp Qui Nhơn", "tp Quy Nhơn" 'Có nguồn dữ liệu ghi tp Quy Nhơn, có nguồn ghi tp Qui Nhơn
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Bình Dương"
                    Select Case QuanHuyen
                        ' Here the fallback is 2 rather than 4. The seven names listed get 1, and
                        ' every other district string of this province gets 2, so no Bình Dương
                        ' input returns 3 or 4.
                        Case "tp Thủ Dầu Một", "tx Thuận An", "tx Dĩ An", "tx Bến Cát", "tx Tân Uyên", "Bàu Bàng", "Bắc Tân Uyên"
                            Return 1
                        Case Else
                            Return 2
                    End Select
                Case "Bình Phước"
                    Select Case QuanHuyen
                        Case "tx Đồng Xoài", "Chơn Thành"
                            Return 2
                        Case "tx Phước Long", "tx Bình Long", "Đồng Phú", "Hớn Quản"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Bình Thuận"
                    Select Case QuanHuyen
                        Case "tp Phan Thiết"
                            Return 2
                        ' Both spellings of the city are listed, and the input must still match
                        ' one of them exactly to get 3.
                        Case "tp La Gi", "tp LaGi", "Hàm Thuận Bắc", "Hàm Thuận Nam"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Bắc Giang"
                    Select Case QuanHuyen
                        Case "tp Bắc Giang", "Việt Yên", "Yên Dũng", "Hiệp Hòa", "Tân Yên", "Lạng Giang"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Bắc Kạn"
                    ' Returns 4 for every district without reading QuanHuyen at all.
                    Return 4
                Case "Bắc Ninh"
                    Select Case QuanHuyen
                        Case "tp Bắc Ninh", "tx Từ Sơn", "Quế Võ", "Tiên Du", "Yên Phong", "Thuận Thành"
                            Return 2
                        Case "Gia Bình", "Lương Tài"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Bạc Liêu"
                    Select Case QuanHuyen
                        Case "tp Bạc Liêu"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Bến Tre"
                    Select Case QuanHuyen
                        Case "tp Bến Tre", "Châu Thành"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Cà Mau"
                    Select Case QuanHuyen
                        Case "tp Cà Mau"
                            Return 2
                        Case "Năm Căn", "Cái Nước", "U Minh", "Trần Văn Thời"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Cao Bằng"
                    ' This is a prefix test, not an equality test, so any district string that
                    ' begins with "tp Cao Bằng", including one with trailing text, returns 3.
                    ' Every other form returns 4.
                    If QuanHuyen.StartsWith("tp Cao Bằng") Then
                        Return 3
                    Else
                        Return 4
                    End If
                Case "Cần Thơ"
                    ' Cần Thơ splits only on the untouched "Quận " prefix. Urban districts give 2,
                    ' and every other form, whether "tp ", "tx " or a bare rural name, gives 3.
                    If QuanHuyen.StartsWith("Quận ") Then
                        Return 2
                    Else
                        Return 3
                    End If
                Case "Đăknông"
                    ' The Select has only a Case Else, so every district of this province returns
                    ' 4 whatever QuanHuyen holds.
                    Select Case QuanHuyen
                        Case Else
                            Return 4
                    End Select
                Case "Đà Nẵng"
                    ' The Select has only a Case Else, so every district string returns 2 for this
                    ' province.
                    Select Case QuanHuyen
                        Case Else
                            Return 2
                    End Select
                Case "Đắc Lắk"
                    ' This is a prefix match on "tp Bu": any city-prefixed district that starts
                    ' with these letters returns 3. Everything else, including "tx " towns and
                    ' bare rural names, returns 4.
                    If QuanHuyen.StartsWith("tp Bu") Then
                        Return 3
                    Else
                        Return 4
                    End If
                Case "Đồng Nai"
                    Select Case QuanHuyen
                        ' Đồng Nai uses three levels with a fallback of 3, so no district of this
                        ' province can return 4.
                        Case "tp Biên Hòa", "Nhơn Trạch", "Long Thành", "Vĩnh Cửu", "Trảng Bom"
                            Return 1
                        Case "tx Long Khánh", "Định Quán", "Xuân Lộc"
                            Return 2
                        Case Else
                            Return 3
                    End Select
                Case "Đồng Tháp"
                    ' Provinces using this shape give 3 to any "tp "-prefixed district and 4 to
                    ' anything else. A "Thị xã" input has become "tx " and therefore gets 4.
                    ' Example: "Thành phố Cao Lãnh" becomes "tp Cao Lãnh" and returns 3.
                    If QuanHuyen.StartsWith("tp ") Then
                        Return 3
                    Else
                        Return 4
                    End If
                Case "Điện Biên"
                    If QuanHuyen.StartsWith("tp ") Then
                        Return 3
                    Else
                        Return 4
                    End If
                Case "Gia Lai"
                    If QuanHuyen.StartsWith("tp ") Then
                        Return 3
                    Else
                        Return 4
                    End If
                Case "Hà Giang"
                    If QuanHuyen.StartsWith("tp ") Then
                        Return 3
                    Else
                        Return 4
                    End If
                Case "Hà Nam"
                    Select Case QuanHuyen
                        Case "tp Phủ Lý", "Duy Tiên", "Kim Bảng"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Hà Nội" 'Hay bị nhầm giữa quận và huyện
                    ' This test runs before the Select, so any district beginning with "Quận "
                    ' returns 1 without being listed by name.
                    If QuanHuyen.StartsWith("Quận ") Then
                        Return 1
                    End If
                    ' Traces: "Huyện Đông Anh" becomes "Đông Anh" and returns 1. "Huyện Ba Vì"
                    ' becomes "Ba Vì", is not listed, and returns 2. "Thị xã Sơn Tây" becomes "tx
                    ' Sơn Tây" and returns 1.
                    Select Case QuanHuyen
                        Case "tx Sơn Tây", "Gia Lâm", "Đông Anh", "Sóc Sơn", "Thanh Trì", "Thường Tín", "Hoài Đức", "Thạch Thất", "Quốc Oai", "Mê Linh", "Chương Mỹ"
                            Return 1
                        Case Else
                            Return 2
                    End Select
                Case "Hà Tĩnh"
                    Select Case QuanHuyen
                        Case "tp Hà Tĩnh", "Kỳ Anh"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Hải Dương"
                    Select Case QuanHuyen
                        Case "tp Hải Dương"
                            Return 2
                        Case "tx Chí Linh", "Cẩm Giàng", "Nam Sách", "Kim Thành", "Kinh Môn", "Gia Lộc", "Bình Giang", "Tứ Kỳ"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Hải Phòng"
                    ' Same shape as Hà Nội: every "Quận " district returns 1 before the list of
                    ' rural names is consulted.
                    If QuanHuyen.StartsWith("Quận ") Then
                        Return 1
                    End If
                    ' Only these four bare names reach 1 here; any "tp ", "tx " or other rural
                    ' name returns 2.
                    Select Case QuanHuyen
                        Case "Thủy Nguyên", "An Dương", "An Lão", "Vĩnh Bảo" 'Huyện
                            Return 1
                        Case Else
                            Return 2
                    End Select
                Case "Hồ Chí Minh"
                    ' Urban districts get 1 here. Of the remaining names, those listed below
                    ' get 1 or 2, and every other name gets 2.
                    If QuanHuyen.StartsWith("Quận ") Then
                        Return 1
                    End If
                    ' Example: "Huyện Củ Chi" becomes "Củ Chi" and returns 1.
                    Select Case QuanHuyen
                        Case "Củ Chi", "Hóc Môn", "Bình Chánh", "Nhà Bè"
                            Return 1
                        Case "Cần Giờ"
                            Return 2
                        Case Else
                            Return 2
                    End Select
                Case "Hậu Giang"
                    Select Case QuanHuyen
                        ' Select Case compares whole strings, so "Châu Thành" and "Châu Thành A"
                        ' are separate labels and neither one covers the other.
                        Case "tp Vị Thanh", "tx Ngã Bảy", "Châu Thành", "Châu Thành A"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Hưng Yên"
                    Select Case QuanHuyen
                        Case "tp Hưng Yên", "Mỹ Hào", "Văn Lâm", "Văn Giang", "Yên Mỹ"
                            Return 2
                        Case Else
                            ' The fallback for Hưng Yên is 3, so no district of this province can
                            ' return 4.
                            Return 3
                    End Select
                Case "Hòa Bình"
                    Select Case QuanHuyen
                        Case "tp Hòa Bình", "Lương Sơn"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Khánh Hòa"
                    Select Case QuanHuyen
                        Case "tp Nha Trang", "tp Cam Ranh"
                            Return 2
                        ' Both "Cam Lâm" and "Can Lâm" map to 3, so input in either spelling is
                        ' accepted.
                        Case "tx Ninh Hòa", "Cam Lâm", "Can Lâm", "Diên Khánh", "Vạn Ninh"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Kiên Giang"
                    Select Case QuanHuyen
                        ' "Phú Quốc" matches only as a bare name. An input of "Thành phố Phú Quốc"
                        ' becomes "tp Phú Quốc", misses every label, and returns 4.
                        Case "tp Rạch Giá", "tx Hà Tiên", "Phú Quốc"
                            Return 2
                        Case "Kiên Lương", "Kiên Hải", "Giang Thành", "Châu Thành"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Kon Tum"
                    Select Case QuanHuyen
                        ' The two labels differ only in the vowel's diacritic, so both accented
                        ' forms return 3 and any other form returns 4.
                        Case "tp Kon Tum", "Đăk Hà", "Đắk Hà"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Lâm Đồng"
                    Select Case QuanHuyen
                        Case "tp Đà Lạt", "tp Bảo Lộc"
                            Return 2
                        Case "Đức Trọng", "Di Linh"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Lào Cai"
                    Select Case QuanHuyen
                        Case "tp Lào Cai"
                            Return 2
                        Case "Bảo Thắng", "Sa Pa"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Lạng Sơn"
                    ' The same "tp " prefix rule as above: 3 for city-prefixed districts, 4 for
                    ' everything else.
                    If QuanHuyen.StartsWith("tp ") Then
                        Return 3
                    Else
                        Return 4
                    End If
                Case "Lai Châu"
                    If QuanHuyen.StartsWith("tp ") Then
                        Return 3
                    Else
                        Return 4
                    End If
                Case "Long An"
                    Select Case QuanHuyen
                        Case "tp Tân An", "Đức Hòa", "Bến Lức", "Cần Đước", "Cần Giuộc"
                            Return 2
                        Case "tx Kiến Tường", "Thủ Thừa", "Đức Huệ", "Châu Thành", "Tân Trụ", "Thạnh Hóa"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Nam Định"
                    Select Case QuanHuyen
                        Case "tp Nam Định", "Mỹ Lộc"
                            Return 2
                        Case Else
                            ' The fallback for Nam Định is 3, so only the two listed names differ,
                            ' and they return 2.
                            Return 3
                    End Select
                Case "Nghệ An"
                    If QuanHuyen.StartsWith("tp ") Then
                        Return 3
                    Else
                        Return 4
                    End If
                Case "Ninh Bình"
                    Select Case QuanHuyen
                        Case "tp Ninh Bình"
                            Return 2
                        Case "tx Tam Điệp", "Gia Viễn", "Yên Khánh", "Hoa Lư"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Ninh Thuận"
                    Select Case QuanHuyen
                        ' The whole city name, including its spaced hyphen, must match exactly for
                        ' this label to give 3.
                        Case "tp Phan Rang - Tháp Chàm", "Ninh Hải", "Thuận Bắc"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Phú Thọ"
                    Select Case QuanHuyen
                        Case "tp Việt Trì"
                            Return 2
                        Case "tx Phú Thọ", "Phù Ninh", "Lâm Thao", "Thanh Ba", "Tam Nông"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Phú Yên"
                    Select Case QuanHuyen
                        Case "tp Tuy Hòa", "tx Sông Cầu", "Đông Hòa"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Quảng Bình"
                    If QuanHuyen.StartsWith("tp ") Then
                        Return 3
                    Else
                        Return 4
                    End If
                Case "Quảng Nam"
                    Select Case QuanHuyen
                        Case "tp Hội An", "tp Tam Kỳ", "Điện Bàn", "Đại Lộc", "Duy Xuyên", "Núi Thành"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Quảng Ngãi"
                    Select Case QuanHuyen
                        Case "tp Quảng Ngãi", "Bình Sơn", "Sơn Tịnh"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Quảng Ninh"
                    Select Case QuanHuyen
                        Case "tp Hạ Long", "tp Cẩm Phả", "tp Uông Bí", "tp Móng Cái"
                            Return 2
                        Case "Hoành Bồ", "Đông Triều"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Quảng Trị"
                    If QuanHuyen.StartsWith("tp ") Then
                        Return 3
                    Else
                        Return 4
                    End If
                Case "Sơn La"
                    If QuanHuyen.StartsWith("tp ") Then
                        Return 3
                    Else
                        Return 4
                    End If
                Case "Sóc Trăng"
                    If QuanHuyen.StartsWith("tp ") Then
                        Return 3
                    Else
                        Return 4
                    End If
                Case "Tây Ninh"
                    Select Case QuanHuyen
                        Case "tp Tây Ninh", "Trảng Bàng", "Gò Dầu"
                            Return 2
                        Case Else
                            ' The fallback for Tây Ninh is 3, so no district of this province can
                            ' return 4.
                            Return 3
                    End Select
                Case "Thái Bình"
                    If QuanHuyen.StartsWith("tp ") Then
                        Return 3
                    Else
                        Return 4
                    End If
                Case "Thái Nguyên"
                    Select Case QuanHuyen
                        Case "tp Thái Nguyên"
                            Return 2
                        ' "Phổ Yên" and the other bare names here match only after "Huyện " has
                        ' been stripped; a "tx Phổ Yên" form would fall to 4.
                        Case "tx Sông Công", "Phổ Yên", "Phú Bình", "Phú Lương", "Đồng Hỷ", "Đại Từ"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Thanh Hóa"
                    Select Case QuanHuyen
                        Case "tp Thanh Hóa", "tx Bỉm Sơn", "Tĩnh Gia"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Thừa Thiên - Huế"
                    Select Case QuanHuyen
                        Case "tp Huế"
                            Return 2
                        Case "tx Hương Thủy", "tx Hương Trà", "Phú Lộc", "Phong Điền", "Quảng Điền", "Phú Vang"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Tiền Giang"
                    Select Case QuanHuyen
                        Case "tp Mỹ Tho"
                            Return 2
                        Case "tx Gò Công", "Châu Thành"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Trà Vinh"
                    If QuanHuyen.StartsWith("tp ") Then
                        Return 3
                    Else
                        Return 4
                    End If
                Case "Tuyên Quang"
                    If QuanHuyen.StartsWith("tp ") Then
                        Return 3
                    Else
                        Return 4
                    End If
                Case "Vĩnh Long"
                    Select Case QuanHuyen
                        ' "tx Bình Minh" matches only input written with "Thị xã "; the bare name
                        ' "Bình Minh" is not listed and returns 4.
                        Case "tp Vĩnh Long", "tx Bình Minh", "Long Hồ"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Vĩnh Phúc"
                    Select Case QuanHuyen
                        Case "tp Vĩnh Yên", "tx Phúc Yên", "Bình Xuyên", "Yên Lạc"
                            Return 2
                        ' Names in this second list return 3, and any district in neither list
                        ' returns 4.
                        Case "Vĩnh Tường", "Tam Đảo", "Tam Dương", "Lập Thạch", "Sông Lô"
                            Return 3
                        Case Else
                            Return 4
                    End Select
                Case "Yên Bái"
                    If QuanHuyen.StartsWith("tp ") Then
                        Return 3
                    Else
                        Return 4
                    End If
                Case Else
                    ' Any province not listed above, including a different spelling or accent form
                    ' of a listed one, returns 3 without reading QuanHuyen.
                    Return 3
            End Select
        Catch ex As Exception
            ' The exception and this method's name are passed to BrameNix.mEEr.Report. Execution
            ' then reaches End Function with no Return, so the caller receives 0, a value that no
            ' successful path produces.
            BrameNix.mEEr.Report(ex, "mDiaDiem._GetVung", "", Nothing)
        End Try
    End Function
End Module
End Namespace
