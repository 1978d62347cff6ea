// Written for the build: the fields of aPublic that the callers use and no file declares.
// 001's files use aPublic.HID and aPublic.IOMode; this part's files read the edition fields as mThongTinPB.*
// (an alias of aPublic in FenveVia.CSharp.csproj, since 001's mThongTinPB sits above this part), and 001's
// mThongTinPB keeps KyHieu, NgayBatDau and NgayKetThuc here, so both halves share one copy of them.
using System;

namespace FenveVia
{
    public sealed partial class aPublic
    {
        public static int HID;

        public static IOModeEnum IOMode;

        public static string KyHieu;

        public static string SoftKey;

        public static DateTime NgayBatDau;

        public static DateTime NgayKetThuc;
    }
}
