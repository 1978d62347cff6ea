using System;
using System.Runtime.Serialization;

namespace FenveVia
{
    public class CustomSerializationBinder : SerializationBinder
    {
        public override Type BindToType(string assemblyName, string typeName)
        {
            string EnumStr = "RenreDex.Enums.mEnums";
            if (typeName.Contains(EnumStr))
            {
                assemblyName = "BrameNix, Version=1.0.0.0, Culture=neutral, PublicKeyToken=null";
                typeName = typeName.Replace(EnumStr, "BrameNix.mEnums");
            }

            EnumStr = "RenreDex.Eta.EtaData.cHP";
            if (typeName.Contains(EnumStr))
            {
                assemblyName = "ElriNia, Version=1.0.0.0, Culture=neutral, PublicKeyToken=null";
                typeName = typeName.Replace(EnumStr, "ElriNia.cHP");
            }

            EnumStr = "RenreDex.Cuoc588";
            if (typeName.Contains(EnumStr))
            {
                typeName = typeName.Replace(EnumStr, "RenreDex.CuocUser");
            }

            EnumStr = "FenveVia";
            if (assemblyName.Contains(EnumStr))
            {
                // FenveVia's serializable classes (SaveObj) are built in this C# half, FenveVia.CSharp.
                assemblyName = "FenveVia.CSharp, Version=1.0.0.0, Culture=neutral, PublicKeyToken=null";
            }
            EnumStr = "MiraLio";
            if (assemblyName.Contains(EnumStr))
            {
                assemblyName = "MiraLio, Version = 1.0.0.2, Culture = neutral, PublicKeyToken = null";
            }

            return Type.GetType(String.Format("{0}, {1}", typeName, assemblyName));
        }
    }
}
