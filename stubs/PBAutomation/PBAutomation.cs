// Stand-in for PBAutomation, the managed automation class of the media server's SDK (004 SavePatchFile.vb and
// ExportUVMapBitmap.vb, 010). Only the members the programs call. It connects over TCP to the address the program
// gives, on port PB_AUTOMATION_PORT (default 6210), where the stand-in media server (stubs/MediaServer) listens,
// and sends each call as one text line: its name, then its arguments (strings in quotes, byte data in base64).
// Without a connection the calls send nothing and return False.
using System;
using System.Globalization;
using System.Net.Sockets;
using System.Runtime.InteropServices;
using System.Text;

public static class PBAutomation
{
    static readonly object Gate = new object();
    static TcpClient client;

    public static bool AutoInitializeTCP(string ipString, int domainNumber, bool waitForConnection)
    {
        lock (Gate)
        {
            Close();
            var port = Environment.GetEnvironmentVariable("PB_AUTOMATION_PORT");
            var tcp = new TcpClient();
            try
            {
                // The connect is always waited for (at most 2 s); every caller asks for that.
                var pending = tcp.BeginConnect(ipString, string.IsNullOrEmpty(port) ? 6210 : int.Parse(port), null, null);
                if (pending.AsyncWaitHandle.WaitOne(2000))
                {
                    tcp.EndConnect(pending);
                    client = tcp;
                }
                else tcp.Close();
            }
            catch (Exception)
            {
                tcp.Close();
            }
            return Send("AutoInitializeTCP", ipString, domainNumber, waitForConnection);
        }
    }

    /// <summary>True while the connection stands: the server has not closed it and no send failed.</summary>
    public static bool AutoGetIsConnected()
    {
        lock (Gate)
        {
            if (client == null) return false;
            try
            {
                var s = client.Client;
                if (s.Poll(0, SelectMode.SelectRead) && s.Available == 0) Close();
            }
            catch (Exception)
            {
                Close();
            }
            return client != null;
        }
    }

    public static void AutoUnInitialize()
    {
        lock (Gate)
        {
            Send("AutoUnInitialize");
            Close();
        }
    }

    public static bool AutoAddContentFromLocalNodeToFolder(string filePath) =>
        Send("AutoAddContentFromLocalNodeToFolder", filePath);

    public static bool AutoAddContentFromLocalNodeToFolder(string filePath, string folderPath) =>
        Send("AutoAddContentFromLocalNodeToFolder", filePath, folderPath);

    public static bool AutoAddContentFromLocalNodeW(string filePath) => Send("AutoAddContentFromLocalNodeW", filePath);

    public static bool AutoSpreadResource(string resourcePath) => Send("AutoSpreadResource", resourcePath);

    public static bool AutoReloadAndSpreadResourceByPath(string resourcePath) =>
        Send("AutoReloadAndSpreadResourceByPath", resourcePath);

    public static bool AutoSetParamDouble(int siteNum, int deviceNum, string paramName, double value) =>
        Send("AutoSetParamDouble", siteNum, deviceNum, paramName, value);

    /// <summary>data is the first of dataSize bytes (the caller passes an array's first element).</summary>
    public static bool AutoSetParamByteTuples(int siteNum, int deviceNum, string paramName, int tupleSize, ref byte data, int dataSize) =>
        Send("AutoSetParamByteTuples", siteNum, deviceNum, paramName, tupleSize, dataSize, Bytes(ref data, dataSize));

    /// <summary>data is the first of dataSize bytes (the caller passes an array's first element).</summary>
    public static bool AutoExecuteCanvasBinaryCmd(int siteNum, int deviceNum, ref byte data, int dataSize, bool direct) =>
        Send("AutoExecuteCanvasBinaryCmd", siteNum, deviceNum, dataSize, direct, Bytes(ref data, dataSize));

    static unsafe byte[] Bytes(ref byte data, int dataSize)
    {
        var copy = new byte[Math.Max(dataSize, 0)];
        fixed (byte* p = &data) Marshal.Copy((IntPtr)p, copy, 0, copy.Length);
        return copy;
    }

    static bool Send(string name, params object[] args)
    {
        var line = new StringBuilder(name);
        foreach (var a in args)
        {
            line.Append(' ');
            if (a is string s) line.Append('"').Append(s.Replace("\"", "\"\"").Replace('\r', ' ').Replace('\n', ' ')).Append('"');
            else if (a is byte[] b) line.Append(Convert.ToBase64String(b));
            else if (a is double d) line.Append(d.ToString("R", CultureInfo.InvariantCulture));
            else line.Append(a);
        }
        line.Append('\n');
        lock (Gate)
        {
            if (client == null) return false;
            try
            {
                var bytes = Encoding.UTF8.GetBytes(line.ToString());
                client.GetStream().Write(bytes, 0, bytes.Length);
                return true;
            }
            catch (Exception)
            {
                Close();
                return false;
            }
        }
    }

    static void Close()
    {
        client?.Close();
        client = null;
    }
}
