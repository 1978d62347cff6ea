/*
 * Holds shared static state and helpers: computer name and ID fields, a fixed user number, the
 * application path, a cached timestamp of RenreDex.exe, two sp_ strings and a query-string
 * encoder. The static constructor builds the sp_ strings before any member is used, and UID and
 * LastWriteTime_RenreDex fill their private fields on first use.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.IO;
using System.Text;

namespace FenveVia
{
    [StandardModule]
    internal sealed class mFriends
    {
        internal static string ComputerName;

        internal static string ComputerID;

        private static int _UID;

        private static DateTime _LastWriteTime_RenreDex;

        private static DateTime _LastWriteTime_FenveVia;

        internal static string sp_iDataRow;

        internal static string sp_oDataRow;
        static mFriends()
        {
            // Both strings start with character code 150 and differ only in the second character,
            // 159 versus 160.
            sp_iDataRow = Conversions.ToString(Strings.Chr(150)) + Conversions.ToString(Strings.Chr(159));
            sp_oDataRow = Conversions.ToString(Strings.Chr(150)) + Conversions.ToString(Strings.Chr(160));
        }

        internal static int UID()
        {
            // Zero marks the field as unset, so the constant is parsed on the first call only.
            if (_UID == 0)
            {
                _UID = Conversions.ToInteger("1620770325");
            }
            return _UID;
        }

        internal static string AppPath()
        {
            return BrameNix.ZentaLio.PathApp();
        }

        internal static DateTime LastWriteTime_RenreDex()
        {
            // A default DateTime has year 1, so the first call reads the file time. After that, a
            // cached time from this year or last year is kept. If the file is missing, the check
            // runs again on every call.
            if (_LastWriteTime_RenreDex.Year < DateAndTime.Now.Year - 1)
            {
                // The file name is appended with no separator, so PathApp's result is used
                // directly as a prefix.
                var text = BrameNix.ZentaLio.PathApp() + "RenreDex.exe";
                if (File.Exists(text))
                {
                    _LastWriteTime_RenreDex = new FileInfo(text).LastWriteTime;
                }
            }
            return _LastWriteTime_RenreDex;
        }

        internal static string EnCryptQS(string QS)
        {
            string result;
            try
            {
                // CompareString treats null like an empty string, so a null input also returns
                // empty.
                if (Operators.CompareString(QS, "", false) == 0)
                {
                    result = "";
                }
                else
                {
                    var password = "<compression-password>";
                    var text = Compression.CompressFuns.CompressString(QS, password, Encoding.UTF8);
                    if (Operators.CompareString(text, "", false) == 0)
                    {
                        result = "";
                    }
                    else
                    {
                        // Every '+' and '/' in the compressed text is swapped for a text token, so
                        // the result contains neither character.
                        text = text.Replace("+", "_ADD_");
                        text = text.Replace("/", "_TR_");
                        result = text;
                    }
                }
            }
            catch (Exception ex)
            {
                // Any exception is swallowed and gives an empty string, the same value returned
                // for empty input.
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
                result = "";
            }
            return result;
        }
    }
}
