/*
 * Builds Art-Net DMX packets, whose fields can be set wrong on purpose, and sends them by UDP to
 * port 6454 on the loopback address, once or repeatedly from a Flood thread. Test parallelization
 * is off because every test uses that same port.
 */
using System;
using System.Linq;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ArtNetMonitor.Tests
{
    /// <summary>Builds Art-Net packets and sends them to this machine's Art-Net port.</summary>
    internal static class ArtNet
    {
        public static byte[] Dmx(byte subnetUniverse, byte[] channels, string id = "Art-Net\0", byte opLow = 0x00,
            byte opHigh = 0x50, int? length = null)
        {
            var size = length ?? channels.Length;
            // An 18-byte header: the id, the opcode low byte first, protocol version 0 and 14,
            // sequence 0, physical 0, the subnet/universe byte, net 0, and the length high byte
            // first (258 gives 0x01, 0x02).
            var header = Encoding.ASCII.GetBytes(id)
                .Concat(new byte[] { opLow, opHigh, 0, 14, 0, 0, subnetUniverse, 0, (byte)(size >> 8), (byte)size });
            return header.Concat(channels).ToArray();
        }

        /// <summary>
        /// Channel i holds i * step cut to a byte: step 3 gives 300 at i = 100, which is sent as
        /// 44.
        /// </summary>
        public static byte[] Channels(int count, int step) =>
            Enumerable.Range(0, count).Select(i => (byte)(i * step)).ToArray();

        public static void Send(byte[] packet)
        {
            using var udp = new UdpClient();
            udp.Send(packet, packet.Length, "127.0.0.1", 6454);
        }

        /// <summary>Sends a packet every few milliseconds on its own thread until disposed.</summary>
        public sealed class Flood : IDisposable
        {
            private volatile bool _stop;
            private readonly Thread _thread;

            public Flood(byte[] packet)
            {
                _thread = new Thread(() =>
                {
                    while (!_stop)
                    {
                        Send(packet);
                        Thread.Sleep(5);
                    }
                }) { IsBackground = true };
                _thread.Start();
            }

            public void Dispose()
            {
                _stop = true;
                _thread.Join();
            }
        }
    }
}
