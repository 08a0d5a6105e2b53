/*
 * Builds byte buffers in memory through a BinaryWriter over a MemoryStream. Append writes a
 * value's marshalled bytes, or a string's characters with a zero terminator. ToArray and Length
 * flush the writer before they read the stream.
 */
using System;
using System.Collections.Generic;

using System.IO;
using System.Runtime.InteropServices;
using System.Xml.Serialization;

namespace Fbx2XFile
{
    public class XStream : IDisposable
    {
        private MemoryStream _mem;
        private BinaryWriter _writer;
        public XStream()
        {
            _mem = new MemoryStream();
            _writer = new BinaryWriter(_mem);
        }
        public void Append<T>(T t)
        {
            WriteToStream<T>(t, _writer);
        }
        /// <summary>
        /// This overload wins over the generic one for strings. The characters go out in the
        /// writer's default UTF-8 encoding plus one zero byte, unlike ToBytes(string), which
        /// truncates each char.
        /// </summary>
        public void Append(string t)
        {
            char[] values = t.ToCharArray();
            _writer.Write(values);
            _writer.Write('\0');
        }
        /// <summary>
        /// Elements are written back to back with no count prefix.
        /// </summary>
        public void Append<T>(T[] t)
        {
            for (int i = 0; i < t.Length; ++i)
            {
                WriteToStream<T>(t[i], _writer);
            }
        }
        public byte[] ToArray()
        {
            _writer.Flush();
            return _mem.ToArray();
        }
        public long Length
        {
            get
            {
                _writer.Flush();
                return _mem.Length;
            }
        }
        public static byte[] ToBytes<T>(T t)
        {
            // Copies t through unmanaged memory, so the bytes follow its marshalled layout. The
            // block is freed even if marshalling throws.
            byte[] buffer = new byte[Marshal.SizeOf(t)];

            int rawsize = Marshal.SizeOf(t);
            IntPtr memory = Marshal.AllocHGlobal(rawsize);
            try
            {
                Marshal.StructureToPtr(t, memory, false);
                Marshal.Copy(memory, buffer, 0, rawsize);
            }
            finally
            {
                Marshal.FreeHGlobal(memory);
            }
            return buffer;
        }
        public static byte[] ToBytes(string t)
        {
            // Example: "ab" becomes 0x61 0x62 0x00; a character above 255 keeps only its low byte.
            int len = t.Length + 1;
            char[] chars = new char[len];
            t.CopyTo(0, chars, 0, len - 1);

            byte[] bytes = new byte[len];
            for (int i = 0; i < len - 1; ++i)
            {
                bytes[i] = (byte)chars[i];
            }
            bytes[len-1] = (byte)'\0';
            return bytes;
        }
        public static void WriteToStream<T>(T t, BinaryWriter writer)
        {
            byte[] buffer = ToBytes(t);
            writer.Write(buffer, 0, buffer.Length);
        }
        public static string ValidString(string name)
        {
            string result = name.Replace(' ', '_');
            result = result.Replace('.', '_');
            result = result.Replace(':', '_');
            return result;
        }
        #region IDisposable 成员
        /// <summary>
        /// A one-byte zero buffer, created lazily and shared by every caller.
        /// </summary>
        static byte[] zero;
        public static byte[] ZeroBytes
        {
            get
            {
                if (zero == null)
                {
                    zero = new byte[1];
                }
                return zero;
            }
        }
        /// <summary>
        /// This is an explicit implementation, reached only through an IDisposable reference such
        /// as a using block.
        /// </summary>
        void IDisposable.Dispose()
        {
            if (_writer != null)
            {
                _writer.Flush();
                _writer.Close();
            }
            if (_mem != null)
            {
                _mem.Close();
            }
        }

        #endregion
    }
}
