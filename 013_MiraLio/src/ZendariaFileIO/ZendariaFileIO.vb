Imports FenveVia.Compression
Namespace ZendariaFileIO
    Public Module ZendariaFileIO
        ''' <summary>
        ''' Keys are file names only, without the folder, so two files with the same name in
        ''' different folders share one entry. Each value is a "|"-separated list of candidate
        ''' passwords, taken from the built-in list or from GetKeys.
        ''' </summary>
        Private tempKeys As New Hashtable 'Lưu biến key tạm thời, bao gồm cả key ghi file và key được đọc ra 
        ''' <summary>
        ''' Also keyed by file name. The value is "True" or "False" followed directly by the
        ''' password that last worked; for example "Trueabc" means ZendariaXDecrypt and then
        ''' decompress with "abc".
        ''' </summary>
        Private OKPWs As New Hashtable 'Lưu biến Mật khẩu đúng, để các lần sau đỡ phải Bruteforce mất thời gian

        ''' <summary>
        ''' On success, OKPass and UsingZendariaXEncrypt hold the combination that worked, so the
        ''' caller can pass them back next time and skip the search.
        ''' </summary>
        Public Function ReadFile(file As String, ByRef OKPass As String, ByRef UsingZendariaXEncrypt As Boolean, Optional ByRef ErrStep As String = "") As Byte()
            Return _ReadFile(file, OKPass, UsingZendariaXEncrypt, ErrStep)
        End Function

        Private Function _ReadFile(file As String, ByRef OKPass As String, ByRef UsingZendariaXEncrypt As Boolean, Optional ByRef ErrStep As String = "") As Byte()
            ' ErrStep is overwritten at each stage, so after a Nothing result it shows how far the
            ' search got.
            ErrStep = "ReadFile: AAA"
            Dim OK As Byte()
            'Trước tiên lấy thử OKPass xem được không
            If OKPass <> "" AndAlso IO.File.Exists(file) Then
                ' This fast path needs more than 3 bytes, while _ReadFileBytes itself accepts more
                ' than 2. A 3-byte result therefore falls through to the full search.
                OK = _ReadFileBytes(file, OKPass, UsingZendariaXEncrypt)
                If OK IsNot Nothing Then
                    If OK.Length > 3 Then Return OK
                End If
            End If

            Dim rr As Byte() = Nothing
            ' Both outputs are cleared here, so a failed search returns Nothing with OKPass empty
            ' and the flag False.
            OKPass = ""
            UsingZendariaXEncrypt = False


            If file = "" Then
                Return Nothing
            End If
            If Not IO.File.Exists(file) Then
                Return Nothing
            End If
            Dim bb As Byte()
            bb = IO.File.ReadAllBytes(file)
            ErrStep = "ReadFile: BBB"
            Dim p As String
            Dim tryupdatekey As Boolean = False
            Dim filename As String = IO.Path.GetFileName(file)
            Dim allkeys As String() = Nothing
            Dim thekey As String = ""
            ' tryupdatekey records that the candidates came from the cache. If every attempt
            ' fails, the code jumps back once with the built-in list.
            If tempKeys.ContainsKey(filename) Then
                thekey = CStr(tempKeys(filename))
                tryupdatekey = thekey <> ""
            End If

nhayvenhay:
            If thekey = "" Then
                ' The built-in list is stored under this file name, replacing whatever was cached.
                thekey = "KEY_PLACEHOLDER_1|KEY_PLACEHOLDER_2|KEY_PLACEHOLDER_3|KEY_PLACEHOLDER_4|KEY_PLACEHOLDER_5|KEY_PLACEHOLDER_6|KEY_PLACEHOLDER_7"
                If thekey <> "" Then
                    If tempKeys.ContainsKey(filename) Then
                        tempKeys(filename) = thekey
                    Else
                        tempKeys.Add(filename, thekey)
                    End If

                End If
            End If

            ErrStep = "ReadFile: CCC"
            If thekey = "" Then Return Nothing
            ' Each "|" separates one candidate, so "a|b" gives two passwords to try. Empty
            ' segments are tried as empty passwords.
            allkeys = Split(thekey, "|")
            'kiểm tra xem ok key trước đó không, tạo cơ hội để hệ thống load nhanh hơn
            ErrStep = "ReadFile: DDD"
            ' The remembered password is tried before any search. The prefix decides whether to
            ' decrypt before decompressing, and Substring strips 4 characters for "True" or 5 for
            ' "False".
            If OKPWs.ContainsKey(filename) Then
                p = CStr(OKPWs(filename))
                If p.StartsWith("True") Then
                    UsingZendariaXEncrypt = True
                    p = p.Substring("True".Length)
                Else
                    UsingZendariaXEncrypt = False
                    p = p.Substring("False".Length)
                End If
                ' Without ZendariaXEncrypt, the raw file bytes go straight to DecompressByte.
                rr = CType(bb.Clone(), Byte())
                If UsingZendariaXEncrypt Then
                    rr = MiraLio.ZendariaXEnde.mZendariaXEnde.ZendariaXDecrypt(CType(bb.Clone(), Byte()), p, 64)
                End If
                If rr IsNot Nothing Then rr = DecompressByte(rr, p)
                If rr IsNot Nothing Then
                    If rr.Length > 2 Then
                        bb = Nothing
                        OKPass = p
                        Return rr
                    End If
                End If
            End If
            ' First pass: each candidate is tried as plain compressed data, with no
            ' ZendariaXDecrypt. The first success is cached in OKPWs.
            For Each p In allkeys
                rr = ReadFileBytes(bb.Clone(), p, False)
                If rr IsNot Nothing Then
                    OKPass = p
                    UsingZendariaXEncrypt = False
                    OKPWs(filename) = UsingZendariaXEncrypt & OKPass
                    Return CType(rr.Clone(), Byte())
                End If
            Next

            ' The GetKeys list for this file name replaces the cached candidates. From here on,
            ' every attempt first tries ZendariaXDecrypt.
            thekey = MiraLio.ZendariaXEnde.mZendariaXEnde.GetKeys(filename)
            If thekey = "" Then Return Nothing
            If tempKeys.ContainsKey(filename) Then
                tempKeys(filename) = thekey
            Else
                tempKeys.Add(filename, thekey)
            End If
            allkeys = Split(thekey, "|")
            For Each p In allkeys
                rr = ReadFileBytes(bb.Clone(), p, True)
                If rr IsNot Nothing Then
                    OKPass = p
                    UsingZendariaXEncrypt = True
                    OKPWs(filename) = UsingZendariaXEncrypt & OKPass
                    Return CType(rr.Clone(), Byte())
                End If
            Next

            ' Last pass over the GetKeys list, calling decrypt and decompress directly. The
            ' plain-decompress attempt for a candidate runs only when rr is still Nothing, so a
            ' decrypted result of 2 bytes or fewer skips it.
            For i As Integer = 0 To allkeys.Length - 1
                p = allkeys(i)
                rr = MiraLio.ZendariaXEnde.mZendariaXEnde.ZendariaXDecrypt(CType(bb.Clone(), Byte()), p, 64)
                If rr IsNot Nothing Then
                    rr = DecompressByte(rr, p)
                    If rr IsNot Nothing Then
                        If rr.Length > 2 Then
                            bb = Nothing
                            OKPass = p
                            UsingZendariaXEncrypt = True
                            If OKPWs.ContainsKey(filename) Then
                                OKPWs(filename) = UsingZendariaXEncrypt & OKPass
                            Else
                                OKPWs.Add(filename, UsingZendariaXEncrypt & OKPass)
                            End If
                            Return rr
                        End If
                    End If
                End If
                If rr Is Nothing Then
                    rr = DecompressByte(CType(bb.Clone(), Byte()), p)
                    If rr IsNot Nothing Then
                        If rr.Length > 2 Then
                            bb = Nothing
                            OKPass = p
                            UsingZendariaXEncrypt = False
                            If OKPWs.ContainsKey(filename) Then
                                OKPWs(filename) = UsingZendariaXEncrypt & OKPass
                            Else
                                OKPWs.Add(filename, UsingZendariaXEncrypt & OKPass)
                            End If
                            Return rr
                        End If
                    End If
                End If
            Next
            ' Because tryupdatekey is cleared first, the jump back happens at most once per call.
            If tryupdatekey Then
                tryupdatekey = False
                thekey = ""
                GoTo nhayvenhay
            End If
            ErrStep = "ReadFile: ZZZ"
            Return Nothing

        End Function

        Public Function ReadFileBytes(file As String, Pass As String, UsingZendariaXEncrypt As Boolean) As Byte()
            Return _ReadFileBytes(file, Pass, UsingZendariaXEncrypt)
        End Function

        Public Function ReadFileBytes(b As Byte(), Pass As String, UsingZendariaXEncrypt As Boolean) As Byte()
            Return _ReadFileBytes(b, Pass, UsingZendariaXEncrypt)
        End Function

        Private Function _ReadFileBytes(file As String, Pass As String, UsingZendariaXEncrypt As Boolean) As Byte()
            Return _ReadFileBytes(IO.File.ReadAllBytes(file), Pass, UsingZendariaXEncrypt)
        End Function


        ''' <summary>
        ''' This reverses _WriteFileBytes: optional ZendariaXDecrypt, then DecompressByte with the
        ''' same password. Any result of 2 bytes or fewer counts as a failure, and the caller's
        ''' array is cloned rather than passed on.
        ''' </summary>
        Private Function _ReadFileBytes(b As Byte(), Pass As String, UsingZendariaXEncrypt As Boolean) As Byte()
            Dim bdn As Byte() = CType(b.Clone(), Byte())

            If UsingZendariaXEncrypt Then
                bdn = MiraLio.ZendariaXEnde.mZendariaXEnde.ZendariaXDecrypt(CType(bdn.Clone(), Byte()), Pass, 64)
                If bdn Is Nothing Then Return Nothing
            End If

            bdn = DecompressByte(CType(bdn.Clone(), Byte()), Pass)
            If bdn Is Nothing Then Return Nothing
            If bdn.Length > 2 Then
                Return bdn
            Else
                Return Nothing
            End If

        End Function



        ''' <summary>
        ''' Returns True whenever WriteAllBytes does not throw. Exceptions are not caught here.
        ''' </summary>
        Public Function WriteFile(file As String, b As Byte(), pass As String, Optional UsingZendariaXEncrypt As Boolean = True) As Boolean
            IO.File.WriteAllBytes(file, _WriteFileBytes(b, pass, UsingZendariaXEncrypt))
            Return True
        End Function

        Public Function WriteFileBytes(b As Byte(), pass As String, Optional UsingZendariaXEncrypt As Boolean = True) As Byte()
            Return _WriteFileBytes(b, pass, UsingZendariaXEncrypt)
        End Function

        ''' <summary>
        ''' Data is compressed first and then encrypted, which mirrors _ReadFileBytes decrypting
        ''' before decompressing. With the default True, such a file can only be found by ReadFile
        ''' through a cached "True" entry or the GetKeys passes, because the built-in list is tried
        ''' without decryption.
        ''' </summary>
        Private Function _WriteFileBytes(b As Byte(), pass As String, Optional UsingZendariaXEncrypt As Boolean = True) As Byte()
            If b Is Nothing Then Return b
            Dim bdn As Byte() = CompressByte(CType(b.Clone(), Byte()), pass)
            If UsingZendariaXEncrypt Then
                bdn = MiraLio.ZendariaXEnde.mZendariaXEnde.ZendariaXEncrypt(CType(bdn.Clone(), Byte()), pass, 64)
            End If
            Return bdn
        End Function

    End Module
End Namespace
