// Stand-in for the media server that the automation SDK's stand-ins (stubs/PBAutomation, stubs/PandorasAutomation)
// command. It listens on TCP port PB_AUTOMATION_PORT (default 6210; the first argument overrides it), on every
// address of this machine, and prints each command line it receives on one line of standard output; lines longer
// than 300 characters are cut, with their full length added. It runs until it is stopped.
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

static class MediaServer
{
    static readonly object Gate = new object();

    static void Main(string[] args)
    {
        var setting = args.Length > 0 ? args[0] : Environment.GetEnvironmentVariable("PB_AUTOMATION_PORT");
        var port = string.IsNullOrEmpty(setting) ? 6210 : int.Parse(setting);
        var listener = new TcpListener(IPAddress.Any, port);
        listener.Start();
        Console.Error.WriteLine("media server stand-in listening on port " + port);
        while (true)
        {
            var client = listener.AcceptTcpClient();
            new Thread(() => Serve(client)) { IsBackground = true }.Start();
        }
    }

    static void Serve(TcpClient client)
    {
        using (client)
        using (var reader = new StreamReader(client.GetStream(), Encoding.UTF8))
        {
            try
            {
                string line;
                while ((line = reader.ReadLine()) != null)
                {
                    if (line.Length > 300) line = line.Substring(0, 300) + "... (" + line.Length + " characters)";
                    lock (Gate) Console.WriteLine(line);
                }
            }
            catch (IOException)
            {
            }
        }
    }
}
