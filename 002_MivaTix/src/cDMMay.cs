/*
 * Holds a record of six numeric fields plus two lists of semicolon-delimited rows, ThoLais and
 * NhienLieus, and converts it to and from one string. The constructor parses a string through
 * _FromChuoiDinhMucMay, which always calls Clear first, so any field the string does not supply
 * keeps its default. ToChuoiDinhMucMay writes the same layout back: the six fields joined by ";",
 * then "///", then all rows joined by three backslashes. Each row is built as
 * ";code;amount;C;type;;", so splitting it on ";" gives seven parts, with the code at index 1 and
 * the type, NC or NL, at index 4.
 */
using System;
using System.Collections.Generic;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace MivaTix
{
  public class cDMMay
  {
    /// <summary>
    /// Two-character separator that joins rows inside _GetDMsStr; _ToChuoiDinhMucMay replaces it
    /// with three backslashes, the separator the parser splits on.
    /// </summary>
    private string sp_iDataRow = Conversions.ToString(Strings.Chr(150)) + Conversions.ToString(Strings.Chr(159));

    private double _NguyenGia;
    public double NguyenGia
    {
      get
      {
        return _NguyenGia;
      }
      set
      {
        _NguyenGia = value;
      }
    }

    private int _SoCaTrenNam;
    public int SoCaTrenNam
    {
      get
      {
        return _SoCaTrenNam;
      }
      set
      {
        _SoCaTrenNam = value;
      }
    }

    private double _HSThuHoi;
    public double HSThuHoi
    {
      get
      {
        return _HSThuHoi;
      }
      set
      {
        _HSThuHoi = value;
      }
    }

    private double _CPKhauHao;
    public double CPKhauHao
    {
      get
      {
        return _CPKhauHao;
      }
      set
      {
        _CPKhauHao = value;
      }
    }

    private double _CPSuaChua;
    public double CPSuaChua
    {
      get
      {
        return _CPSuaChua;
      }
      set
      {
        _CPSuaChua = value;
      }
    }

    private double _CPKhac;
    public double CPKhac
    {
      get
      {
        return _CPKhac;
      }
      set
      {
        _CPKhac = value;
      }
    }

    private List<string> _ThoLais;
    public List<string> ThoLais
    {
      get
      {
        return _ThoLais;
      }
      set
      {
        _ThoLais = value;
      }
    }

    private List<string> _NhienLieus;
    public List<string> NhienLieus
    {
      get
      {
        return _NhienLieus;
      }
      set
      {
        _NhienLieus = value;
      }
    }

    /// <summary>
    /// Sets every number to zero except HSThuHoi, which becomes 1. Both lists end up empty but not
    /// null, so parsing can add rows without null checks.
    /// </summary>
    public void Clear()
    {
      NguyenGia = 0;
      SoCaTrenNam = 0;
      HSThuHoi = 1;
      CPKhauHao = 0;
      CPSuaChua = 0;
      CPKhac = 0;
      if (ThoLais != null)
      {
        GC.SuppressFinalize(ThoLais);
        ThoLais = null;
      }
      if (NhienLieus != null)
      {
        GC.SuppressFinalize(NhienLieus);
        NhienLieus = null;
      }
      ThoLais = new List<string>();
      NhienLieus = new List<string>();
    }

    /// <summary>
    /// The parse result is discarded, so an empty or unparsable string still yields a cleared
    /// object.
    /// </summary>
    public cDMMay(string ChuoiDMMay = "")
    {
      _FromChuoiDinhMucMay(ChuoiDMMay);
    }

    public bool ThoLais_Add(string MSTL, double KL)
    {
      return _ThoLais_Add(MSTL, KL);
    }
    /// <summary>
    /// Blank codes are rejected, but MSTL is stored untrimmed and in its own case. Unlike
    /// _NhienLieus_Add there is no duplicate check, and the row gets type NC.
    /// </summary>
    private bool _ThoLais_Add(string MSTL, double KL)
    {
      if (MSTL.Trim() == "")
      {
        return false;
      }
      if (ThoLais == null)
      {
        ThoLais = new List<string>();
      }
      ThoLais.Add(";" + MSTL + ";" + Conversions.ToString(KL) + ";C;NC;;");
      return true;
    }

    /// <summary>
    /// Returns false instead of throwing when the list is null or the index is outside 0..Count-1.
    /// </summary>
    public bool ThoLais_RemoveAt(int index)
    {
      if (ThoLais == null)
      {
        return false;
      }
      if (0 > index)
      {
        return false;
      }
      if (ThoLais.Count <= index)
      {
        return false;
      }
      ThoLais.RemoveAt(index);
      return true;
    }

    public bool NhienLieus_Add(string MSNL, double KL)
    {
      return _NhienLieus_Add(MSNL, KL);
    }
    private bool _NhienLieus_Add(string MSNL, double KL)
    {
      MSNL = MSNL.Trim().ToUpper();
      if (MSNL == "")
      {
        return false;
      }
      if (NhienLieus == null)
      {
        NhienLieus = new List<string>();
      }
      bool blnDaCo = false;
      string[] itmDr = null;

      // The substring search is only a prefilter, because ";CODE;" can also match another field,
      // so each hit is split and field 1 is compared. Example: adding "5" next to ";X;5;C;NL;;"
      // finds that row through ";5;" in the amount field, but its field 1 is "X", so "5" is still
      // added.
      List<string> sp_Rows = NhienLieus.FindAll(delegate (string c)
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

      // A code already present, compared trimmed and uppercased, leaves the list unchanged and
      // returns false.
      if (blnDaCo == true)
      {
        return false;
      }
      NhienLieus.Add(";" + MSNL + ";" + Conversions.ToString(KL) + ";C;NL;;");
      return true;
    }

    public bool NhienLieus_Remove(string MSNL)
    {
      return _NhienLieus_Remove(MSNL);
    }
    private bool _NhienLieus_Remove(string MSNL)
    {
      MSNL = MSNL.Trim().ToUpper();
      if (MSNL == "")
      {
        return false;
      }
      if (NhienLieus == null)
      {
        return false;
      }
      if (NhienLieus.Count == 0)
      {
        return false;
      }
      int index = -1;
      string[] strRow;
      // Only the first row whose code matches is removed.
      for (int i = 0; i < NhienLieus.Count; i++)
      {
        strRow = Strings.Split(NhienLieus[i], ";");
        if (strRow[1].Trim().ToUpper() == MSNL)
        {
          index = i;
          break;
        }
      }
      if (index >= 0)
      {
        NhienLieus.RemoveAt(index);
        return true;
      }
      return false;
    }

    private bool _FromChuoiDinhMucMay(string ChuoiDMMay)
    {
      Clear();
      if (ChuoiDMMay == "")
      {
        return false;
      }

      // Without "///" there is no row section, so the object stays cleared and false is returned.
      string[] itmRows = Strings.Split(ChuoiDMMay, "///");
      if (itmRows.Length == 1)
      {
        return false;
      }

      string[] itmCols = Strings.Split(itmRows[0], ";");
      if (itmCols.Length >= 6)
      {
        NguyenGia = Conversions.ToDouble(itmCols[0]);
        // Math.Round rounds halves to even (2.5 becomes 2), and the checked cast throws
        // OverflowException when the value is beyond the int range.
        SoCaTrenNam = checked((int)Math.Round(Conversions.ToDouble(itmCols[1])));
        HSThuHoi = Conversions.ToDouble(itmCols[2]);
        CPKhauHao = Conversions.ToDouble(itmCols[3]);
        CPSuaChua = Conversions.ToDouble(itmCols[4]);
        CPKhac = Conversions.ToDouble(itmCols[5]);
      }

      if (itmRows[1] != "")
      {
        itmCols = Strings.Split(itmRows[1], "\\\\\\");
        string[] _dr;
        string str_sLoai;
        for (int i = 0; i < itmCols.Length; i++)
        {
          _dr = Strings.Split(itmCols[i], ";");
          // Rows with fewer than seven ";" parts are dropped, and that includes empty rows.
          if (_dr.Length >= 7)
          {
            str_sLoai = _dr[4].Trim().ToUpper();
            // When the type field is neither NC nor NL, the code decides: codes in the fixed list
            // go to NhienLieus and all others go to ThoLais. Either way the row is stored verbatim
            // with its original type field.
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
              NhienLieus.Add(itmCols[i]);
            }
            else
            {
              ThoLais.Add(itmCols[i]);
            }
          }
        }
      }

      return true;
    }
    public string GetDMsStr()
    {
      return _GetDMsStr();
    }
    private string _GetDMsStr()
    {
      string _result = "";
      if ((ThoLais != null) && (ThoLais.Count > 0))
      {
        _result = string.Join(sp_iDataRow, ThoLais.ToArray());
      }

      // If ThoLais is empty but NhienLieus is not, the result begins with the separator. After
      // serialization this becomes an empty first row, which parsing skips.
      if ((NhienLieus != null) && (NhienLieus.Count > 0))
      {
        _result = _result + sp_iDataRow + string.Join(sp_iDataRow, NhienLieus.ToArray());
      }

      return _result;
    }

    public string ToChuoiDinhMucMay()
    {
      return _ToChuoiDinhMucMay();
    }
    private string _ToChuoiDinhMucMay()
    {
      // ThoLais rows are written first and NhienLieus rows after. On reload each row's type field,
      // not its position, decides its list, so each list keeps its order.
      return Conversions.ToString(NguyenGia) + ";" + Conversions.ToString(SoCaTrenNam) + ";" + Conversions.ToString(HSThuHoi) + ";" + Conversions.ToString(CPKhauHao) + ";" + Conversions.ToString(CPSuaChua) + ";" + Conversions.ToString(CPKhac) + "///" + GetDMsStr().Replace(sp_iDataRow, "\\\\\\");
    }
  }

}
