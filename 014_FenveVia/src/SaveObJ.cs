/*
 * Holds one saved document as three untyped parts, and ISaveObj.open returns it after
 * deserialization. BinaryFormatter records the private fields by name, so renaming mInfos,
 * mCongTrinh or mQuyetToan would stop existing files from filling them.
 */
using System;
using System.Runtime.Serialization.Formatters.Binary;
using Microsoft.VisualBasic;
using BrameNix;

namespace FenveVia
{
    [Serializable()]
    public class SaveObj : ISaveObj
    {

        private object mInfos;
        public object Infos
        {
            get
            {
                return mInfos;
            }
            set
            {
                mInfos = value;
            }
        }

        private object mCongTrinh;
        public object CongTrinh
        {
            get
            {
                return mCongTrinh;
            }
            set
            {
                mCongTrinh = value;
            }
        }

        private object mQuyetToan;
        public object QuyetToan
        {
            get
            {
                return mQuyetToan;
            }
            set
            {
                mQuyetToan = value;
            }
        }
    }
}
