/*
 * Tests the ArtNetReceiver with real UDP packets on the loopback address. The Receive helper
 * starts a receiver, uses end marks to wait until it is bound and until the sent packets are
 * through, and collects the messages. The tests check how subnet, universe and length are read,
 * how a busy port is reported and retried, and that broken packets raise no message.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Xunit;
using static ArtNetMonitor.Tests.ArtNet;

namespace ArtNetMonitor.Tests
{
    public class ArtNetReceiverTests
    {
        /// <summary>
        /// Sends end marks (subnet 15, universe 15) to a receiver on the loopback address until one
        /// arrives (the receiver is bound), then the packets and a mark, again until the mark
        /// arrives, and returns the messages raised before it.
        /// </summary>
        private static List<ArtNetMessage> Receive(params byte[][] packets)
        {
            var received = new List<ArtNetMessage>();
            var endMark = new ManualResetEventSlim();
            var receiver = new ArtNetReceiver();
            // The handler may run off the test thread, so received is locked. The end mark (byte
            // 0xFF: subnet 15 in the high nibble, universe 15 in the low) is never collected.
            receiver.NewMessage += (s, m) =>
            {
                if (m.Subnet == 15 && m.Universe == 15)
                    endMark.Set();
                else
                    lock (received) received.Add(m);
            };
            receiver.Start(IPAddress.Loopback);
            try
            {
                // The first pass sends only marks, so that no packet goes out before the receiver
                // is bound and gets lost. The second pass sends the packets and a mark in each
                // round.
                foreach (var sendPackets in new[] { false, true })
                {
                    endMark.Reset();
                    // At most 50 rounds of 100 ms, about 5 s. A second-pass round repeats all
                    // packets, so a slow mark can bring duplicates; callers therefore look only at
                    // the first message or at none.
                    for (var i = 0; i < 50 && !endMark.IsSet; i++)
                    {
                        if (sendPackets)
                            foreach (var packet in packets)
                                Send(packet);
                        Send(Dmx(0xFF, new byte[1]));
                        endMark.Wait(100);
                    }
                    Assert.True(endMark.IsSet, "The receiver took no packet.");
                }
            }
            finally
            {
                // Stopped in finally so that port 6454 is free for the next test even when an
                // assertion fails.
                receiver.Stop();
            }
            return received;
        }

        [Fact]
        public void TakesSubnetAndUniverseFromTheNibblesOfByte14AndTheBigEndianLength()
        {
            var channels = Channels(300, 3);
            // Byte 0x23 is subnet 2, universe 3. 300 bytes follow, but the length 258 (0x01, 0x02)
            // limits the channels; read low byte first, it would be 513.
            var message = Receive(Dmx(0x23, channels, length: 258)).First();

            Assert.Equal(2, message.Subnet);
            Assert.Equal(3, message.Universe);
            Assert.Equal(channels.Take(258), message.Channels);
        }

        [Fact]
        public void ReportsAPortHeldByAnotherProgramWithoutSpinningAndTakesPacketsOnceItIsFree()
        {
            var output = new StringWriter();
            var synchronizedOutput = TextWriter.Synchronized(output);
            var console = Console.Out;
            var arrived = new ManualResetEventSlim();
            var receiver = new ArtNetReceiver();
            receiver.NewMessage += (s, m) => arrived.Set();
            var holder = new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp);
            holder.ExclusiveAddressUse = true;
            holder.Bind(new IPEndPoint(IPAddress.Loopback, 6454));
            Console.SetOut(synchronizedOutput);
            try
            {
                // For 1.5 s another socket holds the port: each failed bind is written out, a second apart.
                receiver.Start(IPAddress.Loopback);
                Thread.Sleep(1500);
                holder.Close();
                int reports;
                // The synchronized writer locks itself for each write, so this lock keeps the
                // receiver from writing while the text is read. At one report a second, 1.5 s
                // gives 1 to 3 lines.
                lock (synchronizedOutput)
                    reports = output.ToString().Split(new[] { '\n' }, StringSplitOptions.RemoveEmptyEntries).Length;
                Assert.InRange(reports, 1, 3);
                for (var i = 0; i < 50 && !arrived.IsSet; i++)
                {
                    Send(Dmx(0x00, new byte[1]));
                    arrived.Wait(100);
                }
                Assert.True(arrived.IsSet, "The receiver took no packet.");
            }
            finally
            {
                holder.Close();
                receiver.Stop();
                Console.SetOut(console);
            }
        }

        [Theory]
        [InlineData("wrong id")]
        [InlineData("wrong opcode")]
        [InlineData("shorter than the header")]
        [InlineData("length past the data")]
        [InlineData("more than 512 channels")]
        public void IgnoresPacketsThatBreakARule(string fault)
        {
            // Each packet breaks one rule: an id that differs by one letter, opcode 0x2000, 17
            // bytes (one short of the header), a length of 101 over 100 data bytes, or 513
            // channels.
            var packet = fault switch
            {
                "wrong id" => Dmx(0x00, Channels(512, 1), id: "Art-Nat\0"),
                "wrong opcode" => Dmx(0x00, Channels(512, 1), opHigh: 0x20),
                "shorter than the header" => Dmx(0x00, new byte[0]).Take(17).ToArray(),
                "length past the data" => Dmx(0x00, Channels(100, 1), length: 101),
                _ => Dmx(0x00, Channels(513, 1)),
            };

            Assert.Empty(Receive(packet));
        }
    }
}
