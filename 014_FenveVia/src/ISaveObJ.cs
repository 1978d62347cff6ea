/*
 * Saves and loads project data as BinaryFormatter bytes compressed with DbContextObject.filePass,
 * either on the local disk or through the ZENDARIA SOAP service when isLAN is set. save and open
 * mirror each other: save serializes, compresses and stores, while open fetches, decompresses and
 * deserializes into SaveObj. Loading falls back to CustomSerializationBinder, which maps older
 * type names, when a plain read fails or yields a graph that cannot be serialized again.
 */
using System;
using System.Runtime.Serialization.Formatters.Binary;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.IO;
using FenveVia.ServiceZENDARIA;
using BrameNix;

namespace FenveVia
{
    [Serializable()]
    public abstract class ISaveObj
    {
        public static bool save(string NewFullName, Object dat, bool isLAN)
        {
            bool returnResult;

            byte[] byte1 = Serialize(dat);
            byte1 = FenveVia.Compression.CompressFuns.CompressByte(byte1, DbContextObject.filePass);

            if (isLAN)
            {
                var ETAService = new ZENDARIASoapClient();
                returnResult = ETAService.saveFile(NewFullName, byte1);
            }
            else
            {
                // Ensures the folder exists before writing; WriteAllBytes then creates the file or
                // replaces an existing one.
                ZentaLio.CreateFolderIfNotExists(NewFullName, true);
                File.WriteAllBytes(NewFullName, byte1);
                returnResult = true;
            }

            return returnResult;

        }

        public static object open(string NewFullName, bool isLAN)
        {
            byte[] byte1;
            if (isLAN)
            {
                var ETAService = new ZENDARIASoapClient();
                byte1 = ETAService.openFile(NewFullName);
            }
            else
            {
                byte1 = File.ReadAllBytes(NewFullName);
            }

            // A null from the service or from decompression ends the load with null instead of an
            // exception, while a missing local file still throws from ReadAllBytes.
            if (byte1 == null)
                return null;

            byte1 = FenveVia.Compression.CompressFuns.DecompressByte(byte1, DbContextObject.filePass);


            if (byte1 == null)
                return null;

            SaveObj returnValue;

            try
            {
                returnValue = Deserialize<SaveObj>(byte1);
            }
            catch (Exception)
            {
                returnValue = Deserialize1<SaveObj>(byte1);
            }

            // Re-serializing is only a probe: if the plain read produced a graph that cannot be
            // written again, the bytes are read a second time through the binder. Exceptions from
            // Deserialize1 are not caught here, so they reach the caller.
            try
            {
                Serialize(returnValue);
            }
            catch (Exception)
            {
                returnValue = Deserialize1<SaveObj>(byte1);
            }

            return returnValue;
        }


        private static byte[] Serialize<T>(T obj)
        {
            using (MemoryStream ms = new MemoryStream()) // Chống tràn bộ nhớ
            {
                var bf = new BinaryFormatter();
                bf.Serialize(ms, obj);
                return ms.ToArray();
            } // End Using
        }

        private static T Deserialize<T>(byte[] serializedObj)
        {
            using (MemoryStream memoryStream = new MemoryStream(serializedObj)) // Chống tràn bộ nhớ
            {

                var bf = new BinaryFormatter();
                return Conversions.ToGenericParameter<T>(bf.Deserialize(memoryStream));
            };
        }

        private static T Deserialize1<T>(byte[] serializedObj)
        {
            using (MemoryStream memoryStream = new MemoryStream(serializedObj)) // Chống tràn bộ nhớ
            {

                var bf = new BinaryFormatter() { Binder = new CustomSerializationBinder() };
                return Conversions.ToGenericParameter<T>(bf.Deserialize(memoryStream));
            };
        }



    }
}
