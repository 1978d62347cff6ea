/*
 * Declares native SDX_ entry points exported by we48e12l.dll: find, open, close, block read and
 * write, a data transform, a version query, and RSA encrypt and decrypt. SDX_Open takes a mode and
 * a user number and returns a value through its ref hid argument. Most of the other functions take
 * an int handle, and SDX_Close releases one.
 */
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.InteropServices;

namespace FenveVia
{
    [StandardModule]
    public sealed class mIOKC
    {
        public const short HID_MODE = -1;

        /// <summary>
        /// SetLastError lets callers read the native error code with Marshal.GetLastWin32Error
        /// after a call, and ExactSpelling stops the runtime from searching for A or W suffixed
        /// names.
        /// </summary>
        [DllImport("we48e12l.dll", EntryPoint = "SDX_Find", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern int SDX_Find();

        [DllImport("we48e12l.dll", EntryPoint = "SDX_Open", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern int SDX_Open(int mode, int uid, ref int hid);

        [DllImport("we48e12l.dll", EntryPoint = "SDX_Close", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern void SDX_Close(int handle);

        /// <summary>
        /// VBByRefStr passes the string as an ANSI buffer and copies native changes back into the
        /// managed string. The native side therefore sees a buffer whose length is the length of
        /// the string passed in.
        /// </summary>
        [DllImport("we48e12l.dll", EntryPoint = "SDX_Read", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern int SDX_Read(int handle, short block_index, [MarshalAs(UnmanagedType.VBByRefStr)] ref string buffer512);

        [DllImport("we48e12l.dll", EntryPoint = "SDX_Write", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern int SDX_Write(int handle, short block_index, [MarshalAs(UnmanagedType.VBByRefStr)] ref string buffer512);

        [DllImport("we48e12l.dll", EntryPoint = "SDX_Transform", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern int SDX_Transform(int handle, int dataLen, [MarshalAs(UnmanagedType.VBByRefStr)] ref string data);

        [DllImport("we48e12l.dll", EntryPoint = "SDX_GetVersion", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern int SDX_GetVersion(object handle);

        /// <summary>
        /// dataLen is passed by reference, so the native side can write a changed data length back
        /// to the caller.
        /// </summary>
        [DllImport("we48e12l.dll", EntryPoint = "SDX_RSAEncrypt", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern int SDX_RSAEncrypt(int handle, int startIndex, [MarshalAs(UnmanagedType.VBByRefStr)] ref string bufferData, ref int dataLen, [MarshalAs(UnmanagedType.VBByRefStr)] ref string key512);

        [DllImport("we48e12l.dll", EntryPoint = "SDX_RSADecrypt", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern int SDX_RSADecrypt(int handle, int startIndex, [MarshalAs(UnmanagedType.VBByRefStr)] ref string bufferData, ref int dataLen, [MarshalAs(UnmanagedType.VBByRefStr)] ref string key512);
    }
}
