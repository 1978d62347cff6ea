/*
 * Redirects type names read from older binary save data to the assemblies and type names the
 * program now uses during BinaryFormatter deserialization. BindToType applies its rules one after
 * another to the same two strings, so later assembly rules see the assembly name as earlier rules
 * left it. It then resolves the final pair with Type.GetType.
 */
using System;
using System.Runtime.Serialization;

namespace FenveVia
{
    public class CustomSerializationBinder : SerializationBinder
    {
        public override Type BindToType(string assemblyName, string typeName)
        {
            string oldName = "RenreDex.Enums.mEnums";
            // Contains and Replace work on the whole name string, so the old name is also
            // rewritten inside a generic argument list or as the prefix of a longer name.
            if (typeName.Contains(oldName))
            {
                assemblyName = "BrameNix, Version=1.0.0.0, Culture=neutral, PublicKeyToken=null";
                typeName = typeName.Replace(oldName, "BrameNix.mEnums");
            }

            oldName = "RenreDex.Eta.EtaData.cHP";
            if (typeName.Contains(oldName))
            {
                assemblyName = "ElriNia, Version=1.0.0.0, Culture=neutral, PublicKeyToken=null";
                typeName = typeName.Replace(oldName, "ElriNia.cHP");
            }

            oldName = "RenreDex.Cuoc588";
            if (typeName.Contains(oldName))
            {
                typeName = typeName.Replace(oldName, "RenreDex.CuocUser");
            }

            oldName = "FenveVia";
            // This runs after the first two rules, and once assemblyName has been set to BrameNix
            // or ElriNia it no longer contains FenveVia, so this rule cannot override them.
            if (assemblyName.Contains(oldName))
            {
                // FenveVia's serializable classes (SaveObj) are built in this C# half, FenveVia.CSharp.
                assemblyName = "FenveVia.CSharp, Version=1.0.0.0, Culture=neutral, PublicKeyToken=null";
            }
            oldName = "MiraLio";
            if (assemblyName.Contains(oldName))
            {
                assemblyName = "MiraLio, Version = 1.0.0.2, Culture = neutral, PublicKeyToken = null";
            }

            // With only a name string, Type.GetType returns null rather than throwing when the
            // pair cannot be resolved.
            return Type.GetType(String.Format("{0}, {1}", typeName, assemblyName));
        }
    }
}
