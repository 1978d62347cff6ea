' Holds a keyed collection of named documents, loaded from a JSON data file the first time any
' member reads it, and computes a percentage rate from a cost-bracket table. The private accessor
' GetThongTu does the lazy load, and every public member goes through it. CalculateDinhMuc parses
' a text table into HeSoTT06 brackets with ConvertToHeSos and ConverToDouble. It then chooses a
' step lookup or a linear interpolation depending on how many brackets there are.
Imports BrameNix.Database
Imports System.IO
Imports Newtonsoft.Json


Namespace Zendaria.ThongTuHeSoChiPhi
    Class cThongTuCollection
        ''' <summary>
        ''' Keyed by each document's Name; Load swaps in a whole new list instead of adding to this
        ''' one.
        ''' </summary>
        Private _ThongTus As SortedList(Of String, cThongTu) = New SortedList(Of String, cThongTu)
        Public Default Property ThongTu(ByVal TenThongTu As String) As cThongTu
            Get
                Return GetThongTu.Item(TenThongTu)
            End Get
            Set(ByVal value As cThongTu)
                GetThongTu.Item(TenThongTu) = value
            End Set
        End Property
        ''' <summary>
        ''' Whenever the list is empty it is reloaded from ThongTu.edb, so emptying the collection
        ''' with Remove brings the file's entries back on the next access.
        ''' </summary>
        Private ReadOnly Property GetThongTu() As SortedList(Of String, cThongTu)
            Get
                If _ThongTus.Count = 0 Then Load(BrameNix.ZentaLio.PathData & "ThongTu.edb")
                Return _ThongTus
            End Get
        End Property
        Public Sub Add(ByVal ThongTu As cThongTu)
            ' Throws if an entry with the same Name already exists.
            GetThongTu.Add(ThongTu.Name, ThongTu)
        End Sub
        Public Sub Remove(ByVal ThongTuName As String)
            GetThongTu.Remove(ThongTuName)
        End Sub
        Public ReadOnly Property ContainsKey(ByVal ThongTuName As String) As Boolean
            Get
                Return GetThongTu.ContainsKey(ThongTuName)
            End Get
        End Property
        Public ReadOnly Property Count() As Integer
            Get
                Return GetThongTu.Count
            End Get
        End Property
        ''' <summary>
        ''' Returns Nothing rather than an empty array when there are no entries.
        ''' </summary>
        Public ReadOnly Property DSThongTu() As String()
            Get
                Dim SoF As Integer = Count()
                If SoF = 0 Then Return Nothing
                Dim strDSThongTu(SoF - 1) As String
                GetThongTu.Keys.CopyTo(strDSThongTu, 0)
                Array.Sort(strDSThongTu)
                Return strDSThongTu
            End Get
        End Property
        Private Sub Load(ByVal File As String)
            ' File.ReadAllText throws if the file is missing, so the first access fails rather
            ' than returning an empty collection.
            Dim str As String = System.IO.File.ReadAllText(File)
            _ThongTus = JsonConvert.DeserializeObject(Of SortedList(Of String, cThongTu))(str)
        End Sub
        Public Sub Save(ByVal File As String)
            ' Serialises through GetThongTu, so saving an empty collection first loads the data
            ' file.
            Dim str As String = JsonConvert.SerializeObject(GetThongTu, New MiraLio.DecimalJsonConverter)
            System.IO.File.WriteAllText(File, str)
        End Sub
        Public Function Save(ByVal File As String, ByVal Content As String) As Boolean
            Return MiraLio.mSystem.WriteStrFile(File, Content, True)
        End Function
        ''' <summary>
        ''' The chiPhiChung text is a table of "threshold|rate" pairs separated by ";". If it is
        ''' empty, or has no "|" anywhere, the result is zero. Tables with more than four brackets
        ''' are interpolated; those with four or fewer use a step lookup.
        ''' </summary>
        Public Function CalculateDinhMuc(ByVal chiPhiXD As Double, chiPhiChung As String) As Double
            Dim hesoTTs = ConvertToHeSos(chiPhiChung)
            If hesoTTs Is Nothing OrElse hesoTTs.Count = 0 Then Return "0"
            Dim dinhMucTiLe As Double = 0
            If hesoTTs.Count > 4 Then
                dinhMucTiLe = NoiSuyHeSoCPC(chiPhiXD, hesoTTs)
            Else
                dinhMucTiLe = NoiSuyHeSoCPNC(chiPhiXD, hesoTTs)
            End If
            Return dinhMucTiLe
        End Function
        ''' <summary>
        ''' Finds the first bracket whose threshold is at least the cost, which assumes the brackets
        ''' are in ascending order.
        ''' </summary>
        Private Function NoiSuyHeSoCPC(chiPhiXD As Double, hesoTTs As List(Of HeSoTT06)) As Double
            For i = 0 To hesoTTs.Count - 1
                If chiPhiXD <= hesoTTs(i).TongMucDauTu Then
                    ' The first bracket, or a current document whose name contains that text,
                    ' takes the bracket's rate with no interpolation.
                    If i = 0 OrElse AppMain.DA.CongTrinh.CurrentThongTu.Contains("11/2021/TT") Then Return hesoTTs(i).DinhMucTiLe
                    Dim nhohon = hesoTTs(i - 1)
                    Dim lonhon = hesoTTs(i)
                    Dim dmTile As Double = 0

                    ' Interpolates linearly between the previous and the matched bracket. For
                    ' brackets (100, 6) and (200, 4) and a cost of 150: (6-4)/(200-100)*(150-100)
                    ' = 1, so the rate is 6-1 = 5.
                    dmTile = (nhohon.DinhMucTiLe - lonhon.DinhMucTiLe) / (lonhon.TongMucDauTu - nhohon.TongMucDauTu) * (chiPhiXD - nhohon.TongMucDauTu)
                    dmTile = nhohon.DinhMucTiLe - dmTile

                    Return MiraLio.EtaMath.mMath.Round(dmTile, 2)
                End If
                ' A cost above the last threshold gets the last bracket's rate, so the closing
                ' Return 0 is reached only for an empty list.
                If i = hesoTTs.Count - 1 AndAlso chiPhiXD >= hesoTTs(i).TongMucDauTu Then
                    Return hesoTTs(i).DinhMucTiLe
                End If
            Next

            Return 0
        End Function
        ''' <summary>
        ''' Step lookup that uses the same brackets without interpolating. With (100, 6) and (200,
        ''' 4), a cost of 150 gives 4 and a cost of 250 gives 4.
        ''' </summary>
        Private Function NoiSuyHeSoCPNC(chiPhiXD As Double, hesoTTs As List(Of HeSoTT06)) As Double
            For i = 0 To hesoTTs.Count - 1
                If chiPhiXD <= hesoTTs(i).TongMucDauTu Then Return hesoTTs(i).DinhMucTiLe
                If i = hesoTTs.Count - 1 AndAlso chiPhiXD >= hesoTTs(i).TongMucDauTu Then
                    Return hesoTTs(i).DinhMucTiLe
                End If
            Next

            Return 0
        End Function
        Private Function ConvertToHeSos(chiPhiChung As String) As List(Of HeSoTT06)
            If String.IsNullOrEmpty(chiPhiChung) OrElse chiPhiChung.IndexOf("|") < 0 Then Return Nothing
            Dim heSos As New List(Of HeSoTT06)

            Dim values = chiPhiChung.Split(";")
            For Each val As String In values
                Dim heso As New HeSoTT06

                ' The threshold comes before "|" and the rate after it. Every segment needs a "|",
                ' or v(1) is out of range.
                Dim v = val.Split("|")
                heso.DinhMucTiLe = ConverToDouble(v(1))
                heso.TongMucDauTu = ConverToDouble(v(0))

                heSos.Add(heso)
            Next

            Return heSos
        End Function
        Private Function ConverToDouble(input As String) As Double
            Dim result As Double = 0
            ' For example, " 1,5 % " becomes "1.5" and parses as 1.5, because the comma is treated
            ' as a decimal point.
            input = input.Trim _
                .Replace("%", "") _
                .Replace(",", ".") _
                .Replace(" ", "")
            ' The TryParse result is ignored, so unparsable text yields 0.
            Double.TryParse(input, System.Globalization.NumberStyles.Float Or System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, result)
            Return result
        End Function
    End Class

    Class cThongTu
        Private _Name As String
        Private _Description As String
        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
            End Set
        End Property
        Public Property Description() As String
            Get
                Return _Description
            End Get
            Set(ByVal value As String)
                _Description = value
            End Set
        End Property

        ''' <summary>
        ''' Maps a key to a Hashtable of values; it is serialised along with Name and Description.
        ''' </summary>
        Private _LoaiCTs As New SortedList(Of String, Collections.Hashtable)
        Public Property LoaiCTs As SortedList(Of String, Collections.Hashtable)
            Get
                Return _LoaiCTs
            End Get
            Set(ByVal value As SortedList(Of String, Collections.Hashtable))
                _LoaiCTs = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One bracket of the table: the rate that applies up to the TongMucDauTu threshold.
    ''' </summary>
    Class HeSoTT06
        Private m_DinhMucTiLe As Double
        Private m_TongMucDauTu As Double
        Public Property DinhMucTiLe() As Double
            Get
                Return m_DinhMucTiLe
            End Get
            Set(ByVal value As Double)
                m_DinhMucTiLe = value
            End Set
        End Property
        Public Property TongMucDauTu() As Double
            Get
                Return m_TongMucDauTu
            End Get
            Set(ByVal value As Double)
                m_TongMucDauTu = value
            End Set
        End Property
    End Class
End Namespace
