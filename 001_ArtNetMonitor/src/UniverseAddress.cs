namespace ArtNetMonitor
{
    /// <summary>
    /// A subnet and universe (0..15 each). Equal pairs are equal, so the selection combo boxes find
    /// the entry for an address; the combo box of single numbers (1..256) shows ToString().
    /// </summary>
    public record UniverseAddress
    {
        public UniverseAddress(int subnet, int universe)
        {
            Subnet = subnet;
            Universe = universe;
        }

        public int Subnet { get; }

        public int Universe { get; }

        public int OneBasedIndex => Subnet * 16 + Universe + 1;

        public static UniverseAddress FromOneBasedIndex(int index) => new UniverseAddress((index - 1) / 16, (index - 1) % 16);

        public override string ToString() => $"{OneBasedIndex} (Subnet {Subnet}, Universe {Universe})";
    }
}
