Public Module ZentaLio

#Region "Thong tin path"
  Private _AppPath As String  ' duong dan thu muc cai dat chuong trinh: *.exe
  Private _root As String     ' duong dan thu muc goc
  ''' <summary>
  ''' Starts True, so code treats the machine as online until the first background check finishes.
  ''' It is written from that background thread.
  ''' </summary>
  Public IsNetworkAvailable As Boolean = True  ' dung de kiem tra co ket noi internet khong

  Public Function PathApp() As String  ' duong dan thu muc app
    If String.IsNullOrEmpty(_AppPath) Then
      _AppPath = AppDomain.CurrentDomain.BaseDirectory
    End If
    Return _AppPath
  End Function
  Public Function PathRoot() As String  ' duong dan thu muc goc
    If String.IsNullOrEmpty(_root) Then
      ' BaseDirectory ends with "\", so the first GetParent returns the app folder itself and the
      ' second returns its parent. For example, "C:\X\Bin\" -> root "C:\X\".
      _root = System.IO.Directory.GetParent(System.IO.Directory.GetParent(PathApp()).FullName).FullName & "\"
      If Not System.IO.Directory.Exists(_root) Then
        System.IO.Directory.CreateDirectory(_root)
      End If
    End If
    Return _root
  End Function
  ''' <summary>
  ''' Each data-folder helper creates its folder on every call, so the returned path exists unless
  ''' creation throws.
  ''' </summary>
  Public Function PathTemp() As String  ' duong dan thu muc temp
    Dim _Temp As String = PathRoot() & "Temp\"
    If Not System.IO.Directory.Exists(_Temp) Then
      System.IO.Directory.CreateDirectory(_Temp)
    End If
    Return _Temp
  End Function

  ''' <summary>
  ''' luu file du lieu, file duoc tai ve
  ''' </summary>
  Public Function PathData() As String   ' duong dan thu muc du lieu: luu file khi download
    Dim _data As String = PathRoot() & "Data\"
    If Not System.IO.Directory.Exists(_data) Then
      System.IO.Directory.CreateDirectory(_data)
    End If
    Return _data
  End Function
  Public Function PathDataMauTHKP() As String
    Dim _data As String = PathData() & "MauTHKP\"
    If Not System.IO.Directory.Exists(_data) Then
      System.IO.Directory.CreateDirectory(_data)
    End If
    Return _data
  End Function
  Public Function PathDataTinhTP() As String
    Dim _data As String = PathData() & "TinhTP\"
    If Not System.IO.Directory.Exists(_data) Then
      System.IO.Directory.CreateDirectory(_data)
    End If
    Return _data
  End Function
  Public Function PathDataTemp() As String
    Dim _data As String = PathData() & "Temp\"
    If Not System.IO.Directory.Exists(_data) Then
      System.IO.Directory.CreateDirectory(_data)
    End If
    Return _data
  End Function
  ''' <summary>
  ''' kiem tra va tao duong dan thu muc neu chua ton tai
  ''' </summary>
  Public Function CreateFolderIfNotExists(ByVal path As String, Optional ByVal IsFilePath As Boolean = False) As Boolean
    Try
      If path = "" Then Return False
      ' Only drive-letter paths pass. UNC paths contain no ":" and return False.
      If Not path.Contains(":") Then Return False
      If Not path.Contains("\") Then Return False
      If path.EndsWith("\") Then path = path.Substring(0, path.Length - 1)
      Dim s() As String = Split(path, "\")
      path = s(0)
      ' IsFilePath drops the last segment as a file name: "C:\A\B\f.txt" creates C:\A and C:\A\B.
      Dim EndIndex As Integer = s.Length - 1 - IIf(IsFilePath, 1, 0)
      If EndIndex >= 1 Then
        For i As Integer = 1 To EndIndex
          path &= "\" & s(i)
          If Not System.IO.Directory.Exists(path) Then
            Try
              ' A level that fails to create is ignored, and True is still returned.
              System.IO.Directory.CreateDirectory(path)
            Catch ex As Exception

            End Try
          End If
        Next
        Return True
      End If
      ' Reached when only the drive segment is left, e.g. "C:\".
      Return False
    Catch ex As Exception
      ErrorReporter.Report(ex, "CreateFolderIfNotExists", "", Nothing)
      Return False
    End Try
  End Function
  ''' <summary>
  ''' Files and subfolders go first because Directory.Delete without the recursive flag requires an
  ''' empty folder. Any failure propagates.
  ''' </summary>
  Public Sub DeleteDirectory(ByVal path As String)
    If System.IO.Directory.Exists(path) Then
      Dim files() As String = System.IO.Directory.GetFiles(path)
      For Each file As String In files
        System.IO.File.Delete(file)
      Next
      Dim dirs() As String = System.IO.Directory.GetDirectories(path)
      For Each dir As String In dirs
        DeleteDirectory(dir)
      Next
      System.IO.Directory.Delete(path)
    End If
  End Sub
  Public Sub DeleteFile(ByVal path As String, ByVal searchPattern As String)
    ' GetFiles throws when the folder does not exist. Failures on single files are ignored.
    Dim files() As String = System.IO.Directory.GetFiles(path, searchPattern)
    If files IsNot Nothing Then
      For Each file As String In files
        Try
          Kill(file)
        Catch ex As Exception

        End Try
      Next
    End If
  End Sub
#End Region

  ''' <summary>
  ''' Holds an unstarted thread, so IsAlive is False on the first call.
  ''' </summary>
  Private thread As Threading.Thread = New Threading.Thread(New Threading.ThreadStart(AddressOf CheckInternet))
  Public Sub CheckInternetConnection()
    ' thuc hien kiem tra thread da chay xong chua
    ' neu chay xong tao thread moi thuc hien kiem tra internet connection
    ' moi lan kiem tra se tao thread moi moi lan su dung
    If Not thread.IsAlive Then
      thread = New Threading.Thread(New Threading.ThreadStart(AddressOf CheckInternet))
      thread.Start()
    End If
  End Sub

  Private Sub CheckInternet()
    ' IsAvailable only reports a connected network interface. The ping confirms that the host of the data
    ' service (the setting DataETAvn) is reachable.
    If My.Computer.Network.IsAvailable Then
      Try
        Dim p As New Net.NetworkInformation.Ping
        Dim r As Net.NetworkInformation.PingReply = p.Send(New Uri(ConstDefinition.DataETAvn).Host)
        ' 0 is IPStatus.Success.
        If r.Status = 0 Then
          IsNetworkAvailable = True
          Console.WriteLine("Ping success")
        Else
          IsNetworkAvailable = False
        End If
      Catch ex As Exception
        IsNetworkAvailable = False
        Console.WriteLine("Ping no reply")
      End Try
    Else
      IsNetworkAvailable = False
    End If
  End Sub

#Region "Chuyen ABC - Hex"
  ''' <summary>
  ''' tu chuyen int thanh string 0,1,2... --> A,B... 
  ''' </summary>
  Public Function ABCHex(ByVal ID As Integer) As String
    Return _ABCHex(ID)
  End Function
  ''' <summary>
  ''' Bijective base 26 like spreadsheet columns: 0 -&gt; A, 25 -&gt; Z, 26 -&gt; AA, 701 -&gt; ZZ,
  ''' 702 -&gt; AAA.
  ''' </summary>
  Private Function _ABCHex(ByVal ID As Integer) As String
    If ID < 0 Then Return ""
    Dim numb As Integer = ID
    Dim out As String = ""
    Do
      out = Chr(numb Mod 26 + 65) & out
      numb = numb \ 26 - 1
    Loop While (numb >= 0)
    Return out
  End Function
  ''' <summary>
  ''' A=0. Chuyen chu A,B... thanh 0,1,2...
  ''' </summary>
  Public Function ABCHexU(ByVal AHex As String) As Integer
    Return _ABCHexU(AHex)
  End Function
  ''' <summary>
  ''' Inverse of ABCHex. The last letter counts A as 0, and earlier letters count A as 1 times a
  ''' power of 26: "AB" -&gt; 1 + 1*26 = 27. Characters are not checked to be letters.
  ''' </summary>
  Private Function _ABCHexU(ByVal AHex As String) As Integer
    If AHex = "" Then Return -1
    Dim s As String = AHex.ToUpper
    Dim cc As String
    Dim out As Integer = 0
    Dim count As Integer = s.Length
    cc = s(count - 1).ToString
    out += Asc(cc) - 65
    If count > 1 Then
      For i = count - 2 To 0 Step -1
        cc = s(i).ToString
        out += (Asc(cc) - 64) * 26 ^ (count - 1 - i)
      Next
    End If
    Return out
  End Function
#End Region
#Region "Other"
  Public Function ConvertDate2Str(ByVal d As Date) As String
    ' hh is 12-hour with tt. The invariant culture keeps AM/PM in English.
    Return d.ToString("dd/MM/yyyy hh:mm tt", System.Globalization.DateTimeFormatInfo.InvariantInfo)
  End Function
#End Region

#Region "CultureInfos"
  ''' <summary>
  ''' Affects only the calling thread. It keeps the en-US number defaults but changes ListSeparator
  ''' from "," to ";".
  ''' </summary>
  Public Sub InitCultureInfos()
    System.Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
    System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = "." '".00"
    System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberGroupSeparator = "," 'thousand - ngan: 1000
    System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NegativeSign = "-"
    System.Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator = ";" 'ngan cach so pham vi tren excel.
  End Sub
  Public Function GetCultureInfos() As Globalization.CultureInfo
    ' Returns a separate instance that no thread uses, with separators swapped: 1234.5 formatted
    ' "N1" gives "1.234,5".
    Dim cul As New Globalization.CultureInfo("en-US")
    cul.NumberFormat.NumberDecimalSeparator = ","
    cul.NumberFormat.NumberGroupSeparator = "." '5,00.000
    cul.NumberFormat.NegativeSign = "-"
    cul.NumberFormat.PositiveSign = ""
    cul.TextInfo.ListSeparator = ";"
    Return cul
  End Function
#End Region


End Module
