/*
 * Loads a file, decrypts and decompresses it with DbInfopass, and returns the result in memory. A
 * null result from DecompressByte makes the MemoryStream constructor throw here.
 */
using System.Data.SQLite;
using System.IO;
using FenveVia.Compression;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
namespace FenveVia.IOExcel;

	[StandardModule]
	public sealed class Excel
	{
		public static MemoryStream Read(string PathNFile)
		{
			byte[] bytes = File.ReadAllBytes(PathNFile);
			bytes = CompressFuns.DecompressByte(bytes, DbContextObject.DbInfopass);
			return new MemoryStream(bytes);
		}
	}
