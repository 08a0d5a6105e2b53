/*
 * Listens for Art-Net UDP datagrams on one local address and hands each valid data packet to
 * subscribers as an ArtNetMessage. Start stops any running listener, then runs RunConnection on a
 * new thread, which binds a socket, parses packets and raises NewMessage on that thread, so
 * handlers must marshal to the UI themselves. Stop cancels the token, which closes the socket to
 * unblock Receive, and then joins the thread.
 */
using System;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace ArtNetMonitor
{
    public class ArtNetMessage : EventArgs
    {
        public int Subnet { get; }
        
        public int Universe { get; }

        /// <summary>
        /// A copy taken from the receive buffer, so it stays valid after the next packet; its
        /// length is the packet's size field, 0 to 512.
        /// </summary>
        public byte[] Channels { get; }

        public ArtNetMessage(int subnet, int universe, byte[] channels)
        {
            Subnet = subnet;
            Universe = universe;
            Channels = channels;
        }
    }

    public class ArtNetReceiver
    {
        public event EventHandler<ArtNetMessage> NewMessage;
        private CancellationTokenSource _cts;
        private Thread _thread;
        private readonly object _lock = new();
        
        private void RunConnection(IPEndPoint localEndPoint, CancellationToken ct)
        {
            var buffer = new byte[4096];
            
            while (!ct.IsCancellationRequested)
            {
                try
                {
                    // The socket is rebuilt on every pass of the outer loop, so after an error or
                    // a zero-length datagram the listener binds again.
                    using var client = new UdpClient(localEndPoint.AddressFamily) { EnableBroadcast = true };
                    client.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, true);
                    client.Client.Bind(localEndPoint);
                    
                    // Closing the socket on cancel makes the blocking Receive throw, which is how
                    // Stop ends the thread; the catch then sees the cancellation and skips the
                    // wait.
                    using var registration = ct.Register(() => client.Close());
                    int bytes;
                    while ((bytes = client.Client.Receive(buffer)) > 0)
                    {
                        // Bytes 0–7 must be the Art-Net ID and bytes 8–9 must hold 0 and 0x50; any
                        // other datagram is dropped.
                        if (bytes >= 18 &&
                            Encoding.UTF8.GetString(buffer, 0, 8) == "Art-Net\0" &&
                            buffer[8] == 0 && buffer[9] == 0x50)
                        {
                            // Byte 14 packs both numbers: 0x23 gives subnet 2 and universe 3, so
                            // each is 0–15.
                            var subnet = (buffer[14] & 0xF0) >> 4;
                            var universe = (buffer[14] & 0x0F);
                            // Big-endian length: bytes 0x02, 0x00 give 512.
                            var size = buffer[16] << 8 | buffer[17];

                            // A length over 512, or longer than the bytes received, drops the
                            // packet.
                            if (size <= 512 && bytes >= 18 + size)
                            {
                                var output = new byte[size];
                                Array.Copy(buffer, 18, output, 0, size);
                                NewMessage?.Invoke(this, new ArtNetMessage(subnet, universe, output));
                            }
                        }
                    }
                }
                catch (Exception e)
                {
                    // A failure without cancellation, such as the port held by another program, is
                    // written out, and the next try waits a second (less if cancelled), not at once.
                    if (!ct.IsCancellationRequested)
                    {
                        Console.WriteLine(e.Message);
                        ct.WaitHandle.WaitOne(1000);
                    }
                }
            }
        }

        public void Start(IPAddress localIp)
        {
            lock(_lock)
            {
                // Calling Start again restarts the listener; the lock is reentrant, so Stop may
                // take it again here.
                Stop();
                // An adapter without an IPv4 address (null) has nothing to listen on.
                if (localIp == null)
                {
                    return;
                }
                _cts = new CancellationTokenSource();
                _thread = new Thread(() => RunConnection(new IPEndPoint(localIp, 6454), _cts.Token));
                _thread.Start();
            }
        }

        public void Stop()
        {
            lock (_lock)
            {
                _cts?.Cancel();
                _thread?.Join();
            }
        }
    }
}
