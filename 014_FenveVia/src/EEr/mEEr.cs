/*
 * Reports a caught exception in a critical message box that shows the routine name, the exception
 * message and any extra text on a new line. The box appears only when a ShowMSG.txt file exists
 * under ZentaLio.PathRoot(); otherwise the report stays silent.
 */
using BrameNix;
using Microsoft.VisualBasic;
using System;
using System.IO;

namespace FenveVia.EEr
{
    [Microsoft.VisualBasic.CompilerServices.StandardModule]
    internal static class mEEr
    {
        #region "Report"
        internal static bool Report(System.Exception ex, string Name, string MoreInfo = "")
        {
            return _Report(ex, Name, MoreInfo);
        }

        private static bool _Report(System.Exception ex, string Name, string MoreInfo = "")
        {
            try
            {
                if (File.Exists(ZentaLio.PathRoot() + "ShowMSG.txt"))
                {
                    Interaction.MsgBox(string.Format("Lỗi tại hàm '{0}: {1}{2}", Name, ex.Message, MoreInfo != "" ? Constants.vbCrLf + MoreInfo : ""), MsgBoxStyle.Critical);
                }
                // Returns true whether or not a box was shown, and false only when the check or
                // the box itself failed, after showing that second error.
                return true;
            }
            catch (System.Exception ex1)
            {
                Interaction.MsgBox(ex1.Message);
                return false;
            }
        }
        #endregion


    }
}
