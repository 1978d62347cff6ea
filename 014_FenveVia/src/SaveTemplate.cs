/*
 * Stores a DataTable as a plain UTF-8 text file and rebuilds it, putting 'Ç' between cells and 'Æ'
 * between rows. Save flattens every row using each cell's text form. Open reads the text back, and
 * DataTableFromStr creates the columns from the first row: the first three get fixed names and
 * types, and the rest are named through ZentaLio.ABCHex. Neither Save nor Open passes a password,
 * so they do not use the compression branches of WriteStrFile and ReadStrFile.
 */
using System;
using System.Data;
using FenveVia.Compression;
using Microsoft.VisualBasic;
using System.IO;
using BrameNix;

namespace FenveVia
{
    public class SaveTemplate
    {

        public static bool Save(string pNfile, DataTable data)
        {

            // The non-short-circuit | is harmless here because String.Compare accepts null.
            if (pNfile == null | String.Compare(pNfile, "", false) == 0)
                return false;

            if (data == null)
                return false;


            if (!Directory.Exists(Path.GetDirectoryName(pNfile)))
            {
                FileSystem.MkDir(Path.GetDirectoryName(pNfile));
            }

            // The old file is removed before the content is checked, so an empty table leaves no
            // file at all, because WriteStrFile then returns false without writing.
            if (File.Exists(pNfile))
            {
                File.Delete(pNfile);
            }

            string pRowStr = "";
            foreach (DataRow r in data.Rows)
            {
                string p_c = "";
                foreach (object item in r.ItemArray)
                {
                    // Concatenation uses each cell's ToString, so DBNull becomes an empty string.
                    pRowStr += p_c + item;
                    p_c = "Ç";
                }

                pRowStr += "Æ";
            }

            // Example: rows (1, 20, "a") and (2, 15, "") build "1Ç20ÇaÆ2Ç15ÇÆ", and trimming gives
            // "1Ç20ÇaÆ2Ç15Ç".
            pRowStr = pRowStr.TrimEnd('Æ');


            return WriteStrFile(pNfile, pRowStr);

        }

        public static DataTable Open(string pNfile)
        {
            if (pNfile == null | String.Compare(pNfile, "", false) == 0)
                return null;

            if (!File.Exists(pNfile))
                return null;

            string pRowStr = ReadStrFile(pNfile);

            // An empty file yields null rather than an empty table.
            if (String.Compare(pRowStr, "", false) == 0)
                return null;

            return DataTableFromStr(pRowStr);

        }








        static bool WriteStrFile(string File, string Content, string Password = "")
        {
            if (String.Compare(Content, "", false) == 0)
                return false;

            byte[] byte1 = System.Text.Encoding.UTF8.GetBytes(Content);

            if (!String.IsNullOrEmpty(Password))
            {
                byte1 = FenveVia.Compression.CompressFuns.CompressByte(byte1, "SALT_PLACEHOLDER" + Password);
            }

            // WriteAllBytes creates the file or overwrites an existing one.
            System.IO.File.WriteAllBytes(File, byte1);
            return true;
        }

        static string ReadStrFile(string File, string Password = "")
        {
            if (!System.IO.File.Exists(File))
                return "";

            byte[] pByteArr = System.IO.File.ReadAllBytes(File);

            if (!String.IsNullOrEmpty(Password))
            {
                pByteArr = FenveVia.Compression.CompressFuns.DecompressByte(pByteArr, "SALT_PLACEHOLDER" + Password);
                if (pByteArr == null)
                    return "";
            }

            return System.Text.Encoding.UTF8.GetString(pByteArr);
        }

        static DataTable DataTableFromStr(string Str)
        {
            // Columns come only from the first row. A later row with more cells indexes a column
            // that does not exist and throws, while a row with fewer cells leaves the remaining
            // columns empty.
            DataTable data = new DataTable();

            string[] rows = Strings.Split(Str, "Æ");

            for (int i = 0; i <= rows.Length - 1; i++)
            {
                var cells = Strings.Split(rows[i], "Ç");
                if (data.Columns.Count == 0)
                {
                    for (int k = 0, loopTo = cells.Length - 1; k <= loopTo; k++)
                    {
                        switch (k)
                        {
                            case 0:
                                {
                                    data.Columns.Add("RowIndex", Type.GetType("System.Int32"));
                                    break;
                                }

                            case 1:
                                {
                                    data.Columns.Add("Height", Type.GetType("System.Int32"));
                                    break;
                                }

                            case 2:
                                {
                                    data.Columns.Add("MoreInfo", Type.GetType("System.String"));
                                    break;
                                }

                            default:
                                {
                                    data.Columns.Add(ZentaLio.ABCHex(k), Type.GetType("System.String"));
                                    break;
                                }
                        }
                    }
                    // RowIndex is the primary key, so a duplicate index makes Rows.Add throw. The
                    // RowIndex and Height text must also convert to Int32 when assigned below.
                    data.PrimaryKey = new DataColumn[] { data.Columns["RowIndex"] };
                }

                DataRow newR = data.NewRow();

                for (int j = 0, loopTo1 = cells.Length - 1; j <= loopTo1; j++)
                {

                    switch (j)
                    {
                        case 0:
                            {
                                newR["RowIndex"] = cells[j];
                                break;
                            }

                        case 1:
                            {
                                newR["Height"] = cells[j];
                                break;
                            }

                        case 2:
                            {
                                newR["MoreInfo"] = cells[j];
                                break;
                            }

                        default:
                            {
                                newR[ZentaLio.ABCHex(j)] = cells[j];
                                break;
                            }
                    }

                }

                data.Rows.Add(newR);
            }
            return data;
        }

    }
}
