/*
 * The main window of a monitor that keeps 256 universe views, indexed as subnet × 16 + universe,
 * fed by an ArtNetReceiver and shown in a channel grid and an overview grid. Main_Load fills the
 * adapter list, subscribes to the receiver, starts listening on the first adapter and selects
 * universe 1. The overview grid, the subnet/universe pair and the single-number list all pick a
 * universe through SelectUniverse, which keeps them in step. A half-second timer asks each
 * universe to check for stale data, and closing the form stops the receiver thread.
 */
using System;
using System.Linq;
using System.Net.NetworkInformation;
using System.Net.Sockets;
using System.Windows.Forms;
using ArtNetMonitor.Views;

namespace ArtNetMonitor
{
    public class Main : Form
    {
        private const int WideSize = 1700;
        private const int NarrowSize = 1140;

        /// <summary>
        /// One entry per subnet/universe pair, 16 × 16; the receiver writes to them from its own
        /// thread.
        /// </summary>
        private readonly Views.Universe[] _universes;
        private readonly ArtNetReceiver _artnet = new();
        private NetworkAdapterInfo[] _adapterInfos = new NetworkAdapterInfo[0];
        private bool ignoreComboBoxPairChanges;

        private System.ComponentModel.IContainer components;
        private Label Subnet;
        private Label Universe;
        private ComboBox AdapterSelection;
        private Label Adapter;
        private ComboBox UniverseSelection;
        private ComboBox SubnetSelection;
        private CheckBox IsUniverseAsSingleNumber;
        private UniverseGrid universeGrid;
        private ChannelGrid channelGrid;
        private ComboBox UniverseNumberSelection;
        private Label UniverseNumberSelectionLabel;
        private Button ClearButton;
        private Button ToggleOverviewButton;
        private Timer detectStaleData;
        private Label label1;
        private Label label2;
        private Label revisionLabel;

        public Main()
        {
            InitializeComponent();
            _universes = Enumerable.Range(0, 256).Select(_ => new Views.Universe()).ToArray();
            SubnetSelection.Items.AddRange(Enumerable.Range(0, 16).Select(i => i.ToString()).ToArray());
            UniverseSelection.Items.AddRange(Enumerable.Range(0, 16).Select(i => i.ToString()).ToArray());
            universeGrid.UniverseStates = _universes;
            UniverseNumberSelection.Items.AddRange(Enumerable.Range(1, 256).Select(UniverseAddress.FromOneBasedIndex).ToArray());
        }

        private void SelectUniverse(UniverseAddress? address)
        {
            if (address == null)
            {
                return;
            }
            
            // Without this flag, setting SubnetSelection first would fire the pair handler with
            // the new subnet and the old universe and select the wrong universe before the next
            // line corrects it.
            ignoreComboBoxPairChanges = true;
            // One-based index 1 maps to slot 0, and 256 to slot 255.
            channelGrid.Universe = _universes[address.OneBasedIndex - 1];
            universeGrid.SelectedUniverse = address;
            SubnetSelection.SelectedIndex = address.Subnet;
            UniverseSelection.SelectedIndex = address.Universe;
            UniverseNumberSelection.SelectedItem = address;
            ignoreComboBoxPairChanges = false;
        }
        
        private void Main_Load(object sender, EventArgs ea)
        {
#pragma warning disable SELLAZA0001
            var skinning = new Sellaza.Interop.Wbocx.Skinning();
            try
            {
                // A failure here is only written to the console, and loading continues.
                skinning.Apply(0, "PB_Dark");
            }
            catch (Exception e)
            {
                Console.WriteLine(e);
            }
#pragma warning restore SELLAZA0001

            revisionLabel.Text = "v" + System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString(3);
            
            _adapterInfos = GetAllAdapters();

            // Binding the list can already raise SelectedIndexChanged and start the receiver; the
            // explicit Start below then restarts it, which Start allows.
            AdapterSelection.DataSource = _adapterInfos;
            AdapterSelection.SelectedIndex = 0;

            _artnet.NewMessage += (s, e) =>
            {
                // Runs on the receiver thread. Subnet and universe are 4-bit values, so the index
                // is always 0–255: subnet 2, universe 3 gives 35.
                _universes[e.Subnet * 16 + e.Universe].UpdateData(e.Channels);
            };
            // The first entry is the Any address, so at startup it listens on all IPv4 interfaces.
            _artnet.Start((AdapterSelection.SelectedItem as NetworkAdapterInfo)?.Address!);

            universeGrid.PropertyChanged += (s, e) =>
            {
                if (e.PropertyName != nameof(UniverseGrid.SelectedUniverse))
                {
                    return;
                }

                SelectUniverse(universeGrid.SelectedUniverse);
            };

            SelectUniverse(UniverseAddress.FromOneBasedIndex(1));
        }

        private static NetworkAdapterInfo[] GetAllAdapters()
        {
            var networkAdapters = NetworkInterface.GetAllNetworkInterfaces();

            // The Any entry comes first, so the list is never empty and index 0 is always valid.
            var adapters = new[] { new NetworkAdapterInfo("Any (System Selects)", System.Net.IPAddress.Any) };
            // Tunnel and loopback adapters are skipped; each kept adapter gets its first IPv4
            // address, or null if it has none, and Start ignores a null address.
            var metadata = networkAdapters
                .Where(adapter => adapter.NetworkInterfaceType != NetworkInterfaceType.Tunnel && adapter.NetworkInterfaceType != NetworkInterfaceType.Loopback)
                .Select(adapter => new NetworkAdapterInfo(
                    adapter.Name,
                    adapter.GetIPProperties().UnicastAddresses.FirstOrDefault(x => x.Address.AddressFamily == AddressFamily.InterNetwork)?.Address
                ));
            
            adapters = adapters.Concat(metadata).ToArray();

            return adapters;
        }

        private void AdapterSelection_SelectedIndexChanged(object sender, EventArgs e)
        {
            var info = (NetworkAdapterInfo)AdapterSelection.SelectedItem;
            _artnet.Start(info.Address);
        }

        private void IsUniverseAsSingleNumber_CheckedChanged(object sender, EventArgs e)
        {
            // The two label/box sets overlap on the form, so only one set is shown at a time.
            UniverseNumberSelectionLabel.Visible = IsUniverseAsSingleNumber.Checked;
            UniverseNumberSelection.Visible = IsUniverseAsSingleNumber.Checked;
            Universe.Visible = !IsUniverseAsSingleNumber.Checked;
            UniverseSelection.Visible = !IsUniverseAsSingleNumber.Checked;
            Subnet.Visible = !IsUniverseAsSingleNumber.Checked;
            SubnetSelection.Visible = !IsUniverseAsSingleNumber.Checked;
        }

        private void SubnetUniverseSelection_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (ignoreComboBoxPairChanges)
            {
                return;
            }
            
            var subnet = SubnetSelection.SelectedIndex;
            var universe = UniverseSelection.SelectedIndex;
            
            // SelectedIndex is -1 while a box holds text that matches no item.
            if (subnet < 0 || universe < 0)
            {
                return;
            }

            SelectUniverse(new UniverseAddress(subnet, universe));
        }

        private void Main_FormClosing(object sender, FormClosingEventArgs e)
        {
            // The receiver runs on a foreground thread, so it is stopped here; otherwise the
            // process would stay alive after the window closes.
            _artnet.Stop();
        }

        private void UniverseNumberSelection_SelectedIndexChanged(object? sender, EventArgs e)
        {
            SelectUniverse(UniverseNumberSelection.SelectedItem as UniverseAddress);
        }

        private void ToggleOverviewButton_Click(object sender, EventArgs e)
        {
            // Both widths are designed for the font's 6-pixel average width (AutoScaleDimensions) and
            // follow the form's font scaling. Any width other than the wide one switches to wide.
            var scale = CurrentAutoScaleDimensions.Width / 6F;
            // At scale 1 this toggles between 1700 and 1140 pixels; at 9/6 = 1.5 it gives 2550 and
            // 1710. The narrow width ends before the overview grid at x 1172.
            Width = Width == (int)(WideSize * scale) ? (int)(NarrowSize * scale) : (int)(WideSize * scale);
        }
        
        private void ClearButton_Click(object sender, EventArgs e)
        {
            foreach (var universe in _universes)
            {
                universe.Clear();
            }
        }

        private void detectStaleData_Tick(object sender, EventArgs e)
        {
            foreach (var universe in _universes)
            {
                // Runs every 500 ms, as the timer is set up in InitializeComponent.
                universe.CheckForStaleData();
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        
        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            Subnet = new Label();
            Universe = new Label();
            AdapterSelection = new ComboBox();
            Adapter = new Label();
            UniverseSelection = new ComboBox();
            SubnetSelection = new ComboBox();
            IsUniverseAsSingleNumber = new CheckBox();
            UniverseNumberSelection = new ComboBox();
            UniverseNumberSelectionLabel = new Label();
            ClearButton = new Button();
            ToggleOverviewButton = new Button();
            detectStaleData = new Timer(components);
            channelGrid = new ChannelGrid();
            universeGrid = new UniverseGrid();
            label1 = new Label();
            label2 = new Label();
            revisionLabel = new Label();
            SuspendLayout();
            // 
            // Subnet
            // 
            Subnet.AutoSize = true;
            Subnet.Location = new System.Drawing.Point(12, 11);
            Subnet.Name = "Subnet";
            Subnet.Size = new System.Drawing.Size(41, 13);
            Subnet.TabIndex = 1;
            Subnet.Text = "Subnet";
            // 
            // Universe
            // 
            Universe.AutoSize = true;
            Universe.Location = new System.Drawing.Point(138, 11);
            Universe.Name = "Universe";
            Universe.Size = new System.Drawing.Size(49, 13);
            Universe.TabIndex = 2;
            Universe.Text = "Universe";
            // 
            // AdapterSelection
            // 
            AdapterSelection.DropDownStyle = ComboBoxStyle.DropDownList;
            AdapterSelection.FormattingEnabled = true;
            AdapterSelection.Location = new System.Drawing.Point(533, 8);
            AdapterSelection.Name = "AdapterSelection";
            AdapterSelection.Size = new System.Drawing.Size(348, 21);
            AdapterSelection.TabIndex = 5;
            AdapterSelection.TabStop = false;
            AdapterSelection.SelectedIndexChanged += AdapterSelection_SelectedIndexChanged;
            // 
            // Adapter
            // 
            Adapter.AutoSize = true;
            Adapter.Location = new System.Drawing.Point(483, 11);
            Adapter.Name = "Adapter";
            Adapter.Size = new System.Drawing.Size(44, 13);
            Adapter.TabIndex = 5;
            Adapter.Text = "Adapter";
            // 
            // UniverseSelection
            // 
            UniverseSelection.AutoCompleteMode = AutoCompleteMode.Append;
            UniverseSelection.AutoCompleteSource = AutoCompleteSource.ListItems;
            UniverseSelection.FormattingEnabled = true;
            UniverseSelection.Location = new System.Drawing.Point(193, 8);
            UniverseSelection.Name = "UniverseSelection";
            UniverseSelection.Size = new System.Drawing.Size(61, 21);
            UniverseSelection.TabIndex = 2;
            UniverseSelection.SelectedIndexChanged += SubnetUniverseSelection_SelectedIndexChanged;
            // 
            // SubnetSelection
            // 
            SubnetSelection.AutoCompleteMode = AutoCompleteMode.Append;
            SubnetSelection.AutoCompleteSource = AutoCompleteSource.ListItems;
            SubnetSelection.FormattingEnabled = true;
            SubnetSelection.Location = new System.Drawing.Point(59, 8);
            SubnetSelection.Name = "SubnetSelection";
            SubnetSelection.Size = new System.Drawing.Size(61, 21);
            SubnetSelection.TabIndex = 1;
            SubnetSelection.SelectedIndexChanged += SubnetUniverseSelection_SelectedIndexChanged;
            // 
            // IsUniverseAsSingleNumber
            // 
            IsUniverseAsSingleNumber.AutoSize = true;
            IsUniverseAsSingleNumber.Location = new System.Drawing.Point(273, 10);
            IsUniverseAsSingleNumber.Name = "IsUniverseAsSingleNumber";
            IsUniverseAsSingleNumber.Size = new System.Drawing.Size(155, 17);
            IsUniverseAsSingleNumber.TabIndex = 4;
            IsUniverseAsSingleNumber.TabStop = false;
            IsUniverseAsSingleNumber.Text = "Universe As Single Number";
            IsUniverseAsSingleNumber.UseVisualStyleBackColor = true;
            IsUniverseAsSingleNumber.CheckedChanged += IsUniverseAsSingleNumber_CheckedChanged;
            // 
            // UniverseNumberSelection
            // 
            UniverseNumberSelection.AutoCompleteMode = AutoCompleteMode.Append;
            UniverseNumberSelection.AutoCompleteSource = AutoCompleteSource.ListItems;
            UniverseNumberSelection.FormattingEnabled = true;
            UniverseNumberSelection.Location = new System.Drawing.Point(77, 8);
            UniverseNumberSelection.Name = "UniverseNumberSelection";
            UniverseNumberSelection.Size = new System.Drawing.Size(177, 21);
            UniverseNumberSelection.TabIndex = 3;
            UniverseNumberSelection.Visible = false;
            UniverseNumberSelection.SelectedIndexChanged += UniverseNumberSelection_SelectedIndexChanged;
            // 
            // UniverseNumberSelectionLabel
            // 
            UniverseNumberSelectionLabel.AutoSize = true;
            UniverseNumberSelectionLabel.Location = new System.Drawing.Point(12, 11);
            UniverseNumberSelectionLabel.Name = "UniverseNumberSelectionLabel";
            UniverseNumberSelectionLabel.Size = new System.Drawing.Size(59, 13);
            UniverseNumberSelectionLabel.TabIndex = 13;
            UniverseNumberSelectionLabel.Text = "Universe #";
            UniverseNumberSelectionLabel.Visible = false;
            // 
            // ClearButton
            // 
            ClearButton.Location = new System.Drawing.Point(887, 8);
            ClearButton.Name = "ClearButton";
            ClearButton.Size = new System.Drawing.Size(96, 23);
            ClearButton.TabIndex = 6;
            ClearButton.TabStop = false;
            ClearButton.Text = "Clear";
            ClearButton.UseVisualStyleBackColor = true;
            ClearButton.Click += ClearButton_Click;
            // 
            // ToggleOverviewButton
            // 
            ToggleOverviewButton.Location = new System.Drawing.Point(989, 8);
            ToggleOverviewButton.Name = "ToggleOverviewButton";
            ToggleOverviewButton.Size = new System.Drawing.Size(134, 23);
            ToggleOverviewButton.TabIndex = 7;
            ToggleOverviewButton.TabStop = false;
            ToggleOverviewButton.Text = "Toggle Overview";
            ToggleOverviewButton.UseVisualStyleBackColor = true;
            ToggleOverviewButton.Click += ToggleOverviewButton_Click;
            // 
            // detectStaleData
            // 
            detectStaleData.Enabled = true;
            detectStaleData.Interval = 500;
            detectStaleData.Tick += detectStaleData_Tick;
            // 
            // channelGrid
            // 
            channelGrid.Location = new System.Drawing.Point(12, 40);
            channelGrid.Name = "channelGrid";
            channelGrid.Size = new System.Drawing.Size(1111, 673);
            channelGrid.TabIndex = 12;
            channelGrid.Universe = null;
            // 
            // universeGrid
            // 
            universeGrid.Location = new System.Drawing.Point(1172, 60);
            universeGrid.Name = "universeGrid";
            universeGrid.SelectedUniverse = null;
            universeGrid.Size = new System.Drawing.Size(512, 342);
            universeGrid.TabIndex = 10;
            universeGrid.UniverseStates = null;
            // 
            // label1
            // 
            label1.AutoSize = true;
            label1.Font = new System.Drawing.Font("Consolas", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            label1.Location = new System.Drawing.Point(1150, 155);
            label1.Name = "label1";
            label1.Size = new System.Drawing.Size(16, 108);
            label1.TabIndex = 14;
            label1.Text = "S\r\nu\r\nb\r\nn\r\ne\r\nt";
            label1.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // label2
            // 
            label2.AutoSize = true;
            label2.Font = new System.Drawing.Font("Consolas", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            label2.Location = new System.Drawing.Point(1391, 39);
            label2.Name = "label2";
            label2.Size = new System.Drawing.Size(72, 18);
            label2.TabIndex = 15;
            label2.Text = "Universe";
            label2.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // revisionLabel
            // 
            revisionLabel.AutoSize = true;
            revisionLabel.Location = new System.Drawing.Point(1075, 691);
            revisionLabel.Name = "revisionLabel";
            revisionLabel.Size = new System.Drawing.Size(37, 13);
            revisionLabel.TabIndex = 16;
            revisionLabel.Text = "v6.0.0";
            // 
            // Main
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(1124, 713);
            Controls.Add(revisionLabel);
            Controls.Add(label2);
            Controls.Add(label1);
            Controls.Add(ToggleOverviewButton);
            Controls.Add(ClearButton);
            Controls.Add(UniverseNumberSelectionLabel);
            Controls.Add(channelGrid);
            Controls.Add(universeGrid);
            Controls.Add(IsUniverseAsSingleNumber);
            Controls.Add(SubnetSelection);
            Controls.Add(UniverseSelection);
            Controls.Add(Adapter);
            Controls.Add(AdapterSelection);
            Controls.Add(Universe);
            Controls.Add(Subnet);
            Controls.Add(UniverseNumberSelection);
            DoubleBuffered = true;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "Main";
            Text = "Art-Net Monitor";
            FormClosing += Main_FormClosing;
            Load += Main_Load;
            ResumeLayout(false);
            PerformLayout();
        }
        #endregion
    }

    public class NetworkAdapterInfo
    {
        public string Name { get; set; }
        public System.Net.IPAddress Address { get; set; }
        
        public NetworkAdapterInfo(string name, System.Net.IPAddress address)
        {
            Name = name;
            Address = address;
        }

        public override string ToString()
        {
            // The Any entry shows its name alone; others show the address after the name, and the
            // brackets stay empty when the adapter has no IPv4 address.
            return System.Net.IPAddress.Any.Equals(Address)
                ? (Name ?? "")
                : $"{Name} ({Address})";
        }
    }
}
