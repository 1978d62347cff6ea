using System;
using System.Collections.Generic;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace MivaTix
{
  public class cDMMay
  {
    /// <summary>
    /// Internal separator between entries in GetDMsStr. It is swapped for triple backslashes when
    /// the norm is written, so it never reaches the stored string.
    /// </summary>
    private string sp_iDataRow = Conversions.ToString(Strings.Chr(150)) + Conversions.ToString(Strings.Chr(159));

    private double _NguyenGia;
    public double NguyenGia
    {
      get
      {
        return this._NguyenGia;
      }
      set
      {
        this._NguyenGia = value;
      }
    }

    private int _SoCaTrenNam;
    public int SoCaTrenNam
    {
      get
      {
        return this._SoCaTrenNam;
      }
      set
      {
        this._SoCaTrenNam = value;
      }
    }

    private double _HSThuHoi;
    public double HSThuHoi
    {
      get
      {
        return this._HSThuHoi;
      }
      set
      {
        this._HSThuHoi = value;
      }
    }

    private double _CPKhauHao;
    public double CPKhauHao
    {
      get
      {
        return this._CPKhauHao;
      }
      set
      {
        this._CPKhauHao = value;
      }
    }

    private double _CPSuaChua;
    public double CPSuaChua
    {
      get
      {
        return this._CPSuaChua;
      }
      set
      {
        this._CPSuaChua = value;
      }
    }

    private double _CPKhac;
    public double CPKhac
    {
      get
      {
        return this._CPKhac;
      }
      set
      {
        this._CPKhac = value;
      }
    }

    private List<string> _ThoLais;
    public List<string> ThoLais
    {
      get
      {
        return this._ThoLais;
      }
      set
      {
        this._ThoLais = value;
      }
    }

    private List<string> _NhienLieus;
    public List<string> NhienLieus
    {
      get
      {
        return this._NhienLieus;
      }
      set
      {
        this._NhienLieus = value;
      }
    }

    public void Clear()
    {
      this.NguyenGia = 0;
      this.SoCaTrenNam = 0;
      // The recovery factor defaults to 1, not 0.
      this.HSThuHoi = 1;
      this.CPKhauHao = 0;
      this.CPSuaChua = 0;
      this.CPKhac = 0;
      if (this.ThoLais != null)
      {
        GC.SuppressFinalize(this.ThoLais);
        this.ThoLais = null;
      }
      if (this.NhienLieus != null)
      {
        GC.SuppressFinalize(this.NhienLieus);
        this.NhienLieus = null;
      }
      this.ThoLais = new List<string>();
      this.NhienLieus = new List<string>();
    }

    public cDMMay(string ChuoiDMMay = "")
    {
      this._FromChuoiDinhMucMay(ChuoiDMMay);
    }

    public bool ThoLais_Add(string MSTL, double KL)
    {
      return this._ThoLais_Add(MSTL, KL);
    }
    private bool _ThoLais_Add(string MSTL, double KL)
    {
      // MSTL must not be null, or Trim throws. Blank codes are refused.
      if (MSTL.Trim() == "")
      {
        return false;
      }
      if (this.ThoLais == null)
      {
        this.ThoLais = new List<string>();
      }
      this.ThoLais.Add(";" + MSTL + ";" + Conversions.ToString(KL) + ";C;NC;;");
      return true;
    }

    public bool ThoLais_RemoveAt(int index)
    {
      if (this.ThoLais == null)
      {
        return false;
      }
      if (0 > index)
      {
        return false;
      }
      if (this.ThoLais.Count <= index)
      {
        return false;
      }
      this.ThoLais.RemoveAt(index);
      return true;
    }

    public bool NhienLieus_Add(string MSNL, double KL)
    {
      return this._NhienLieus_Add(MSNL, KL);
    }
    private bool _NhienLieus_Add(string MSNL, double KL)
    {
      // Fuel codes are stored upper-cased and trimmed, so duplicate checks ignore case. Operator
      // codes are kept as given and may repeat.
      MSNL = MSNL.Trim().ToUpper();
      if (MSNL == "")
      {
        return false;
      }
      if (this.NhienLieus == null)
      {
        this.NhienLieus = new List<string>();
      }
      bool blnDaCo = false;
      string[] itmDr = null;

      // Contains is only a coarse filter. The exact field-1 compare below decides whether the code
      // is a duplicate.
      List<string> sp_Rows = this.NhienLieus.FindAll(delegate (string c)
        {
          return c.ToUpper().Contains(";" + MSNL + ";");
        });
      if ((sp_Rows != null) && (sp_Rows.Count > 0))
      {
        for (int i = 0; i < sp_Rows.Count; i++)
        {
          itmDr = Strings.Split(sp_Rows[i], ";");
          if (itmDr[1].Trim().ToUpper() == MSNL)
          {
            blnDaCo = true;
            break;
          }
        }
      }

      if (sp_Rows != null)
      {
        GC.SuppressFinalize(sp_Rows);
        sp_Rows = null;
      }

      if (itmDr != null)
      {
        GC.SuppressFinalize(itmDr);
        itmDr = null;
      }

      if (blnDaCo == true)
      {
        return false;
      }
      this.NhienLieus.Add(";" + MSNL + ";" + Conversions.ToString(KL) + ";C;NL;;");
      return true;
    }

    public bool NhienLieus_Remove(string MSNL)
    {
      return this._NhienLieus_Remove(MSNL);
    }
    private bool _NhienLieus_Remove(string MSNL)
    {
      MSNL = MSNL.Trim().ToUpper();
      if (MSNL == "")
      {
        return false;
      }
      if (this.NhienLieus == null)
      {
        return false;
      }
      if (this.NhienLieus.Count == 0)
      {
        return false;
      }
      int index = -1;
      string[] strRow;
      for (int i = 0; i < this.NhienLieus.Count; i++)
      {
        strRow = Strings.Split(this.NhienLieus[i], ";");
        // Only the first entry whose code matches is removed.
        if (strRow[1].Trim().ToUpper() == MSNL)
        {
          index = i;
          break;
        }
      }
      if (index >= 0)
      {
        this.NhienLieus.RemoveAt(index);
        return true;
      }
      return false;
    }

    private bool _FromChuoiDinhMucMay(string ChuoiDMMay)
    {
      // Clear runs first, so a rejected string still leaves an empty norm with HSThuHoi = 1 and
      // both lists non-null.
      this.Clear();
      if (ChuoiDMMay == "")
      {
        return false;
      }

      // Input without "///" yields one piece and is rejected. Everything after a second "///" is
      // ignored.
      string[] itmRows = Strings.Split(ChuoiDMMay, "///");
      if (itmRows.Length == 1)
      {
        return false;
      }

      string[] itmCols = Strings.Split(itmRows[0], ";");
      // With fewer than six header fields, the values Clear set are kept, including HSThuHoi = 1.
      if (itmCols.Length >= 6)
      {
        this.NguyenGia = Conversions.ToDouble(itmCols[0]);
        // The shift count is stored as a double in text. It is rounded here, and a value too large
        // for int throws OverflowException.
        this.SoCaTrenNam = checked((int)Math.Round(Conversions.ToDouble(itmCols[1])));
        this.HSThuHoi = Conversions.ToDouble(itmCols[2]);
        this.CPKhauHao = Conversions.ToDouble(itmCols[3]);
        this.CPSuaChua = Conversions.ToDouble(itmCols[4]);
        this.CPKhac = Conversions.ToDouble(itmCols[5]);
      }

      if (itmRows[1] != "")
      {
        itmCols = Strings.Split(itmRows[1], "\\\\\\");
        string[] _dr;
        string str_sLoai;
        for (int i = 0; i < itmCols.Length; i++)
        {
          _dr = Strings.Split(itmCols[i], ";");
          // Entries with fewer than seven fields are dropped silently. A well-formed entry
          // ";MS;KL;C;NC;;" splits into seven fields, and field 1 is the code.
          if (_dr.Length >= 7)
          {
            str_sLoai = _dr[4].Trim().ToUpper();
            // Entries with no NC/NL type in field 4 are sorted by their code. The listed codes go
            // to fuel, and everything else goes to operators.
            if (str_sLoai != "NC" & str_sLoai != "NL")
            {
              if (";Đ;D;M;X;NLP999;".Contains(";" + _dr[1].Trim().ToUpper() + ";"))
              {
                str_sLoai = "NL";
              }
              else
              {
                str_sLoai = "NC";
              }
            }

            if (str_sLoai == "NL")
            {
              this.NhienLieus.Add(itmCols[i]);
            }
            else
            {
              this.ThoLais.Add(itmCols[i]);
            }
          }
        }
      }

      return true;
    }
    public string GetDMsStr()
    {
      return this._GetDMsStr();
    }
    private string _GetDMsStr()
    {
      string _result = "";
      if ((this.ThoLais != null) && (this.ThoLais.Count > 0))
      {
        _result = string.Join(this.sp_iDataRow, this.ThoLais.ToArray());
      }

      if ((this.NhienLieus != null) && (this.NhienLieus.Count > 0))
      {
        // Fuel entries always follow operator entries. If there are no operators, the result
        // starts with the separator, and its first piece is empty.
        _result = _result + this.sp_iDataRow + string.Join(this.sp_iDataRow, this.NhienLieus.ToArray());
      }

      return _result;
    }

    public string ToChuoiDinhMucMay()
    {
      return this._ToChuoiDinhMucMay();
    }
    private string _ToChuoiDinhMucMay()
    {
      // Format: the six header numbers joined by ";", then "///", then every entry with the
      // two-character separator swapped for a triple backslash. For example, "100;250;1;..."
      // followed by "///;M1;2;C;NC;;\\\\\\;D;3;C;NL;;". The numbers go through
      // Conversions.ToString, so they follow the current culture, and the parser must read them
      // under the same culture.
      return Conversions.ToString(this.NguyenGia) + ";" + Conversions.ToString(this.SoCaTrenNam) + ";" + Conversions.ToString(this.HSThuHoi) + ";" + Conversions.ToString(this.CPKhauHao) + ";" + Conversions.ToString(this.CPSuaChua) + ";" + Conversions.ToString(this.CPKhac) + "///" + this.GetDMsStr().Replace(this.sp_iDataRow, "\\\\\\");
    }
  }

}
