/*
 * Reads one named-object record: a zero-terminated name, then three signed 16-bit values widened
 * to int; Id and Tag receive defaults.
 */
using System.IO;

struct NamedObjectRecord
{
    public string Name;
    public int ParentIndex;
    public int HierarchyIndex;
    public int Id;
    public int Flags;
    public string Tag;

    internal NamedObjectRecord(BinaryReader reader)
    {
        Name = ChunkReader.ReadCString(reader);
        ParentIndex = reader.ReadInt16();
        HierarchyIndex = reader.ReadInt16();
        Flags = reader.ReadInt16();
        Id = -1;
        Tag = "";
    }
}
