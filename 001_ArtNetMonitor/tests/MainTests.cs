/*
 * Drives the real Main window on an STA thread of its own. WithMain runs a test's job there and
 * rethrows any exception it raised. PumpUntil keeps the window's messages running while packets
 * are resent, until a condition holds. Draw paints controls so that their painting code runs. The
 * tests feed Art-Net packets through the ArtNet helpers and then check the channel grid, the
 * universe overview, the selection boxes, the adapter switch, clearing and staleness.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Threading;
using System.Windows.Forms;
using ArtNetMonitor.Views;
using Xunit;
using static ArtNetMonitor.Tests.ArtNet;

namespace ArtNetMonitor.Tests
{
    /// <summary>
    /// Each test shows the program's Main window on a thread of its own, which closes it at the end,
    /// so a window that hangs fails the test instead of stopping the run.
    /// </summary>
    public class MainTests
    {
        private static void WithMain(Action<Main> job)
        {
            Exception? error = null;
            // A new thread per test means a hung window blocks only that thread. IsBackground
            // keeps the thread from holding the process open after the 30 s Join gives up.
            var ui = new Thread(() =>
            {
                var form = new Main();
                try
                {
                    form.Show();
                    job(form);
                }
                catch (Exception e)
                {
                    // Kept so it can be rethrown on the test thread; ExceptionDispatchInfo keeps
                    // the original stack trace.
                    error = e;
                }
                finally
                {
                    // Closes the window unless the job already closed it, as the closing test
                    // does.
                    if (!form.IsDisposed)
                        form.Close();
                }
            }) { IsBackground = true };
            // Windows Forms needs a single-threaded apartment, and it must be set before Start.
            ui.SetApartmentState(ApartmentState.STA);
            ui.Start();
            Assert.True(ui.Join(30000), "The window hung.");
            if (error != null)
                ExceptionDispatchInfo.Capture(error).Throw();
        }

        /// <summary>
        /// Looks only at the form's direct children, by control name; a missing name gives null.
        /// </summary>
        private static T Get<T>(Form form, string name) where T : Control => (T)form.Controls[name];

        /// <summary>Runs the window's messages (and each, if given) until done, at most for ms.</summary>
        private static bool PumpUntil(Func<bool> done, Action? each = null, int ms = 5000)
        {
            var clock = Stopwatch.StartNew();
            while (clock.ElapsedMilliseconds < ms)
            {
                // each resends packets every round, since a UDP packet can be lost or can arrive
                // before the receiver is bound. DoEvents then lets the window handle what arrived,
                // on this thread, which is the window's own.
                each?.Invoke();
                Application.DoEvents();
                if (done())
                    return true;
                Thread.Sleep(20);
            }
            return false;
        }

        private static Bitmap Draw(Control control)
        {
            // The caller disposes the bitmap. DrawToBitmap runs the control's painting, so a paint
            // that throws fails the test.
            var bitmap = new Bitmap(control.Width, control.Height);
            control.DrawToBitmap(bitmap, new Rectangle(0, 0, control.Width, control.Height));
            return bitmap;
        }

        [Fact]
        public void ShowsTheReceivedChannelsOfTheSelectedUniverseAlsoFromAShorterPacket()
        {
            WithMain(form =>
            {
                var grid = Get<ChannelGrid>(form, "channelGrid");
                var overview = Get<UniverseGrid>(form, "universeGrid");
                var first = Channels(512, 7);
                var other = Channels(512, 3);

                // Index 35 is subnet 2, universe 3 (2 * 16 + 3), where the 0x23 packet goes; the
                // grid follows universe 1, which is index 0.
                Assert.True(PumpUntil(() => grid.Universe?.Values != null && overview.UniverseStates[35].Values != null,
                    () => { Send(Dmx(0x00, first)); Send(Dmx(0x23, other)); }));
                // Universe 1 (subnet 0, universe 0) is selected at the start.
                Assert.Equal(first, grid.Universe!.Values);
                Assert.Equal(other, overview.UniverseStates[35].Values);

                var shorter = Channels(24, 10);
                // A 24-channel packet replaces the 512 values instead of overwriting their first
                // 24. Drawing then paints the shorter data.
                Assert.True(PumpUntil(() => grid.Universe.Values.Length == 24, () => Send(Dmx(0x00, shorter))));
                using (Draw(grid)) { }
            });
        }

        [Fact]
        public void TheOverviewShowsUniversesWithDataAClickSelectsOneAndToggleOverviewSwitchesTheWidth()
        {
            WithMain(form =>
            {
                var grid = Get<ChannelGrid>(form, "channelGrid");
                var overview = Get<UniverseGrid>(form, "universeGrid");
                Assert.True(PumpUntil(() => overview.UniverseStates[35].HasData, () => Send(Dmx(0x23, Channels(512, 5)))));

                // The cell of subnet 2, universe 3 (row 3, column 4 after the headers) is shaded,
                // the one left of it is not.
                using (var picture = Draw(overview))
                {
                    // A pixel position is 1 border pixel plus 30 by 20 pixel cells, plus 4 pixels
                    // into the cell. Column 4 is universe 3 after the header column; row 3 is
                    // subnet 2 after the header row.
                    Assert.Equal(Color.DodgerBlue.ToArgb(), picture.GetPixel(1 + 4 * 30 + 4, 1 + 3 * 20 + 4).ToArgb());
                    Assert.NotEqual(Color.DodgerBlue.ToArgb(), picture.GetPixel(1 + 3 * 30 + 4, 1 + 3 * 20 + 4).ToArgb());
                }

                // A click in the middle of that cell, 15 and 10 pixels in. OnMouseDown is
                // protected, so it is called through reflection.
                var click = new MouseEventArgs(MouseButtons.Left, 1, 1 + 4 * 30 + 15, 1 + 3 * 20 + 10, 0);
                typeof(Control).GetMethod("OnMouseDown", BindingFlags.Instance | BindingFlags.NonPublic)!
                    .Invoke(overview, new object[] { click });
                Assert.Same(overview.UniverseStates[35], grid.Universe);
                Assert.Equal(2, Get<ComboBox>(form, "SubnetSelection").SelectedIndex);
                Assert.Equal(3, Get<ComboBox>(form, "UniverseSelection").SelectedIndex);

                // The widths follow the form's font scaling (Mono's fonts scale it up): the wide window
                // shows the whole overview, the narrow one the channel grid with the toggle button,
                // which opens the overview again.
                var toggle = Get<Button>(form, "ToggleOverviewButton");
                // Two rounds show that the toggle switches back and forth more than once. After
                // the second click of a round, the overview lies past the right edge.
                for (var i = 0; i < 2; i++)
                {
                    toggle.PerformClick();
                    Assert.InRange(overview.Right, 0, form.ClientSize.Width);
                    toggle.PerformClick();
                    Assert.InRange(toggle.Right, 0, form.ClientSize.Width);
                    Assert.InRange(grid.Right, 0, form.ClientSize.Width);
                    Assert.True(form.ClientSize.Width < overview.Left);
                }
            });
        }

        [Fact]
        public void PicksTheUniverseBySubnetAndUniverseOrByOneNumber()
        {
            WithMain(form =>
            {
                var grid = Get<ChannelGrid>(form, "channelGrid");
                var overview = Get<UniverseGrid>(form, "universeGrid");
                var subnet = Get<ComboBox>(form, "SubnetSelection");
                var universe = Get<ComboBox>(form, "UniverseSelection");
                var number = Get<ComboBox>(form, "UniverseNumberSelection");

                subnet.SelectedIndex = 1;
                universe.SelectedIndex = 2;
                // Subnet 1, universe 2 is index 1 * 16 + 2 = 18, one-based 19. Record equality
                // lets a new UniverseAddress match the selected items.
                Assert.Same(overview.UniverseStates[18], grid.Universe);
                Assert.Equal(new UniverseAddress(1, 2), overview.SelectedUniverse);
                Assert.Equal(UniverseAddress.FromOneBasedIndex(19), number.SelectedItem);

                Get<CheckBox>(form, "IsUniverseAsSingleNumber").Checked = true;
                Assert.True(number.Visible);
                Assert.False(subnet.Visible);
                // Index 255 is one-based 256, which FromOneBasedIndex splits into (255 / 16, 255 %
                // 16) = (15, 15); the two other boxes follow.
                number.SelectedIndex = 255;
                Assert.Same(overview.UniverseStates[255], grid.Universe);
                Assert.Equal(15, subnet.SelectedIndex);
                Assert.Equal(15, universe.SelectedIndex);
            });
        }

        [Fact]
        public void ChangingTheAdapterOrClosingWhileDataArrivesGoesOn()
        {
            WithMain(form =>
            {
                var grid = Get<ChannelGrid>(form, "channelGrid");
                var adapters = Get<ComboBox>(form, "AdapterSelection");
                // Item 0 is Any, which the test returns to later. The first later adapter with an
                // address, if there is one, is the card to switch to.
                var card = adapters.Items.Cast<NetworkAdapterInfo>().Skip(1).FirstOrDefault(a => a.Address != null);
                var packet = Dmx(0x00, Channels(512, 1));

                // The window takes no messages while data for the shown universe arrives, then
                // restarts the receiver on a card's address (if there is one) and on "Any".
                using (new Flood(packet))
                {
                    Thread.Sleep(300);
                    if (card != null)
                    {
                        adapters.SelectedItem = card;
                        Thread.Sleep(300);
                    }
                    // A card without an IPv4 address (its name with a brace) leaves nothing to listen on, and the program running.
                    adapters.DataSource = adapters.Items.Cast<NetworkAdapterInfo>().Append(new NetworkAdapterInfo("no IPv4 {0}", null!)).ToArray();
                    adapters.SelectedIndex = adapters.Items.Count - 1;
                    Draw(adapters).Dispose();
                    Thread.Sleep(300);
                    adapters.SelectedIndex = 0;
                }
                // After clearing, packets sent again must reach the grid, which shows that the
                // receiver listens again on Any.
                Get<Button>(form, "ClearButton").PerformClick();
                Assert.True(PumpUntil(() => grid.Universe?.Values != null, () => Send(packet)));

                using (new Flood(packet))
                {
                    Thread.Sleep(300);
                    // The form is closed while the flood runs. WithMain then finds the form
                    // disposed and skips its own Close.
                    form.Close();
                }
            });
        }

        [Fact]
        public void ClearEmptiesEveryUniverseAndDataGoesStaleAfterASecond()
        {
            WithMain(form =>
            {
                var grid = Get<ChannelGrid>(form, "channelGrid");
                var overview = Get<UniverseGrid>(form, "universeGrid");
                Assert.True(PumpUntil(() => grid.Universe?.HasData == true && overview.UniverseStates[35].HasData,
                    () => { Send(Dmx(0x00, Channels(512, 1))); Send(Dmx(0x23, Channels(512, 2))); }));
                var shown = grid.Universe!;
                Assert.True(shown.IsActive);

                var staleReported = false;
                // IsActive turning false is reported through PropertyChanged. The test waits up to
                // 3 s for the data to be marked stale after about a second.
                shown.PropertyChanged += (s, e) => staleReported |= e.PropertyName == "IsActive" && !shown.IsActive;
                Assert.True(PumpUntil(() => staleReported, ms: 3000));
                // Going stale keeps the values; only Clear drops them, for every universe.
                Assert.True(shown.HasData);

                Get<Button>(form, "ClearButton").PerformClick();
                Assert.All(overview.UniverseStates, u => Assert.Null(u.Values));
            });
        }
    }
}
