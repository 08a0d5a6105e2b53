/*
 * Gathers the 16-bit identifiers that tag chunks in a 3DS model file as named UInt16 constants, so
 * a chunk id read from a file can be compared against a name instead of a bare literal. The class
 * holds no state and no methods; it is internal, so the names are visible only inside this
 * assembly. Because each member is const, its value is copied into every place that uses it when
 * that code is compiled, so changing a value here takes effect only after the code that uses it is
 * rebuilt.
 */
using System;

/// <summary>
/// internal class used to keep file constants together
/// </summary>
internal class ChunkIds
{
    /// <summary>
    /// The ids are typed UInt16 because a 3DS chunk id occupies two bytes in the file; a literal
    /// above 0xFFFF or below zero would fail to compile here rather than wrap silently.
    /// </summary>
    public const UInt16 Edit3ds          = 0x3D3D;
    public const UInt16 Keyf3ds          = 0x2D2D;
    public const UInt16 ChunkId11581     = 0x2D3D;
    public const UInt16 ChunkId15786     = 0x3DAA;
    public const UInt16 ChunkId15871     = 0x3DFF;
    /// <summary>
    /// In the 3DS format this is the id of the outermost chunk, and the other chunks nest inside
    /// it, so a reader expects to find it at the very start of the data.
    /// </summary>
    public const UInt16 Main3ds          = 0x4D4D;
    /// <summary>
    /// The name Version belongs to this value alone; MeshVersion below is a separate id with a
    /// different value, so the two must not be swapped when matching chunks.
    /// </summary>
    public const UInt16 Version          = 0x0002;
    public const UInt16 MeshVersion      = 0x3D3E;
    /// <summary>
    /// The declarations are loosely grouped by the high hex digit of their value (0x00xx, 0x1xxx,
    /// 0x2xxx and so on), which makes it easier to find the place for a new id, though the compiler
    /// does not enforce any order.
    /// </summary>
    public const UInt16 ChunkId16        = 0x0010;
    public const UInt16 ChunkId17        = 0x0011;
    public const UInt16 ChunkId18        = 0x0012;
    public const UInt16 ChunkId19        = 0x0013;
    public const UInt16 ChunkId48        = 0x0030;
    public const UInt16 ChunkId49        = 0x0031;
    /// <summary>
    /// MasterScale, BitMap and the other descriptive names mark ids that carry a readable name; the
    /// others keep their ChunkId names unchanged, and any code that refers to them depends on those
    /// exact spellings.
    /// </summary>
    public const UInt16 MasterScale      = 0x0100;
    public const UInt16 BitMap           = 0x1100;
    public const UInt16 ChunkId4353      = 0x1101;
    public const UInt16 ChunkId4608      = 0x1200;
    public const UInt16 ChunkId4609      = 0x1201;
    public const UInt16 ChunkId4864      = 0x1300;
    public const UInt16 ChunkId4865      = 0x1301;
    public const UInt16 ChunkId5120      = 0x1400;
    public const UInt16 ChunkId5136      = 0x1410;
    public const UInt16 ChunkId5152      = 0x1420;
    public const UInt16 ChunkId5168      = 0x1430;
    public const UInt16 ChunkId5184      = 0x1440;
    public const UInt16 ChunkId5200      = 0x1450;
    public const UInt16 ChunkId5216      = 0x1460;
    public const UInt16 ChunkId5232      = 0x1470;
    public const UInt16 ChunkId5376      = 0x1500;
    public const UInt16 ChunkId8448      = 0x2100;
    public const UInt16 ChunkId8704      = 0x2200;
    public const UInt16 ChunkId8705      = 0x2201;
    public const UInt16 ChunkId8720      = 0x2210;
    public const UInt16 ChunkId8960      = 0x2300;
    public const UInt16 ChunkId8961      = 0x2301;
    public const UInt16 ChunkId8962      = 0x2302;
    public const UInt16 ChunkId8963      = 0x2303;
    public const UInt16 ChunkId8976      = 0x2310;
    /// <summary>
    /// The 0x3000 to 0x3090 block steps by 0x10, so each id in it differs from the next only in its
    /// second-lowest hex digit; keep this in mind when reading a value printed in hex.
    /// </summary>
    public const UInt16 ChunkId12288     = 0x3000;
    public const UInt16 ChunkId12304     = 0x3010;
    public const UInt16 ChunkId12320     = 0x3020;
    public const UInt16 ChunkId12336     = 0x3030;
    public const UInt16 ChunkId12352     = 0x3040;
    public const UInt16 ChunkId12368     = 0x3050;
    public const UInt16 ChunkId12384     = 0x3060;
    public const UInt16 ChunkId12400     = 0x3070;
    public const UInt16 ChunkId12416     = 0x3080;
    public const UInt16 ChunkId12432     = 0x3090;
    public const UInt16 ChunkId16384     = 0x4000;
    public const UInt16 ChunkId16400     = 0x4010;
    public const UInt16 ChunkId16401     = 0x4011;
    public const UInt16 ChunkId16402     = 0x4012;
    public const UInt16 ChunkId16403     = 0x4013;
    public const UInt16 ChunkId16404     = 0x4014;
    public const UInt16 ChunkId16405     = 0x4015;
    public const UInt16 ChunkId16406     = 0x4016;
    public const UInt16 ChunkId16407     = 0x4017;
    public const UInt16 ChunkId16640     = 0x4100;
    public const UInt16 ChunkId16656     = 0x4110;
    public const UInt16 ChunkId16657     = 0x4111;
    public const UInt16 ChunkId16672     = 0x4120;
    public const UInt16 ChunkId16688     = 0x4130;
    public const UInt16 ChunkId16689     = 0x4131;
    public const UInt16 ChunkId16704     = 0x4140;
    public const UInt16 ChunkId16720     = 0x4150;
    public const UInt16 ChunkId16736     = 0x4160;
    public const UInt16 ChunkId16741     = 0x4165;
    public const UInt16 ChunkId16752     = 0x4170;
    public const UInt16 ChunkId16769     = 0x4181;
    public const UInt16 ChunkId16770     = 0x4182;
    public const UInt16 ChunkId16784     = 0x4190;
    public const UInt16 ChunkId17408     = 0x4400;
    public const UInt16 ChunkId17664     = 0x4500;
    public const UInt16 ChunkId17920     = 0x4600;
    public const UInt16 ChunkId17936     = 0x4610;
    public const UInt16 ChunkId17952     = 0x4620;
    public const UInt16 ChunkId17957     = 0x4625;
    public const UInt16 ChunkId17959     = 0x4627;
    public const UInt16 ChunkId17968     = 0x4630;
    public const UInt16 ChunkId17984     = 0x4640;
    public const UInt16 ChunkId17985     = 0x4641;
    public const UInt16 ChunkId18000     = 0x4650;
    public const UInt16 ChunkId18001     = 0x4651;
    public const UInt16 ChunkId18002     = 0x4652;
    public const UInt16 ChunkId18003     = 0x4653;
    public const UInt16 ChunkId18004     = 0x4654;
    public const UInt16 ChunkId18005     = 0x4655;
    public const UInt16 ChunkId18006     = 0x4656;
    public const UInt16 ChunkId18007     = 0x4657;
    public const UInt16 ChunkId18008     = 0x4658;
    public const UInt16 ChunkId18009     = 0x4659;
    public const UInt16 ChunkId18010     = 0x465A;
    public const UInt16 ChunkId18011     = 0x465B;
    public const UInt16 ChunkId18048     = 0x4680;
    public const UInt16 ChunkId18176     = 0x4700;
    public const UInt16 ChunkId18192     = 0x4710;
    public const UInt16 ChunkId18208     = 0x4720;
    public const UInt16 ChunkId20224     = 0x4F00;
    public const UInt16 ChunkId20240     = 0x4F10;
    public const UInt16 ChunkId20256     = 0x4F20;
    public const UInt16 ChunkId20272     = 0x4F30;
    public const UInt16 ChunkId20288     = 0x4F40;
    public const UInt16 ChunkId20304     = 0x4F50;
    public const UInt16 ChunkId20480     = 0x5000;
    public const UInt16 ChunkId20496     = 0x5010;
    public const UInt16 ChunkId20497     = 0x5011;
    public const UInt16 ChunkId20512     = 0x5020;
    public const UInt16 ChunkId24576     = 0x6000;
    public const UInt16 ChunkId24581     = 0x6005;
    public const UInt16 ChunkId24592     = 0x6010;
    public const UInt16 ChunkId24608     = 0x6020;
    public const UInt16 ChunkId24624     = 0x6030;
    public const UInt16 ChunkId24640     = 0x6040;
    public const UInt16 ChunkId24656     = 0x6050;
    public const UInt16 ChunkId24672     = 0x6060;
    public const UInt16 ChunkId24688     = 0x6070;
    public const UInt16 ChunkId24704     = 0x6080;
    public const UInt16 ChunkId24720     = 0x6090;
    public const UInt16 ChunkId24736     = 0x60A0;
    public const UInt16 ChunkId24832     = 0x6100;
    public const UInt16 ChunkId24848     = 0x6110;
    public const UInt16 ChunkId24864     = 0x6120;
    public const UInt16 ChunkId24880     = 0x6130;
    public const UInt16 ChunkId24896     = 0x6140;
    public const UInt16 ChunkId24912     = 0x6150;
    public const UInt16 ChunkId24928     = 0x6160;
    /// <summary>
    /// Declaration order has no effect on const values, which is why ChunkId28673 can follow
    /// ChunkId28688 here; a repeated name in this class is a compile error, but two names with the
    /// same value compile without any warning.
    /// </summary>
    public const UInt16 ChunkId28672     = 0x7000;
    public const UInt16 ChunkId28688     = 0x7010;
    public const UInt16 ChunkId28673     = 0x7001;
    public const UInt16 ChunkId28689     = 0x7011;
    public const UInt16 ChunkId28690     = 0x7012;
    public const UInt16 ChunkId28704     = 0x7020;
    public const UInt16 ChunkId28720     = 0x7030;
    /// <summary>
    /// This entry sits ahead of the 0xA000 block even though its value is larger, which again shows
    /// that position in the list carries no meaning.
    /// </summary>
    public const UInt16 ChunkId45055     = 0xAFFF;
    public const UInt16 ChunkId40960     = 0xA000;
    public const UInt16 ChunkId40976     = 0xA010;
    public const UInt16 ChunkId40992     = 0xA020;
    public const UInt16 ChunkId41008     = 0xA030;
    public const UInt16 ChunkId41024     = 0xA040;
    public const UInt16 ChunkId41025     = 0xA041;
    public const UInt16 ChunkId41026     = 0xA042;
    public const UInt16 ChunkId41040     = 0xA050;
    public const UInt16 ChunkId41042     = 0xA052;
    public const UInt16 ChunkId41043     = 0xA053;
    public const UInt16 ChunkId41088     = 0xA080;
    public const UInt16 ChunkId41089     = 0xA081;
    public const UInt16 ChunkId41090     = 0xA082;
    public const UInt16 ChunkId41091     = 0xA083;
    public const UInt16 ChunkId41092     = 0xA084;
    public const UInt16 ChunkId41093     = 0xA085;
    public const UInt16 ChunkId41094     = 0xA086;
    public const UInt16 ChunkId41095     = 0xA087;
    public const UInt16 ChunkId41096     = 0xA088;
    public const UInt16 ChunkId41098     = 0xA08A;
    public const UInt16 ChunkId41100     = 0xA08C;
    public const UInt16 ChunkId41102     = 0xA08E;
    public const UInt16 ChunkId41216     = 0xA100;
    public const UInt16 ChunkId41472     = 0xA200;
    public const UInt16 ChunkId41488     = 0xA210;
    public const UInt16 ChunkId41520     = 0xA230;
    /// <summary>
    /// Declared after 0xA230 although its value is smaller; lookups match on value, so the position
    /// does not matter.
    /// </summary>
    public const UInt16 ChunkId41476     = 0xA204;
    public const UInt16 ChunkId41504     = 0xA220;
    public const UInt16 ChunkId41536     = 0xA240;
    public const UInt16 ChunkId41552     = 0xA250;
    public const UInt16 ChunkId41554     = 0xA252;
    public const UInt16 ChunkId41728     = 0xA300;
    public const UInt16 ChunkId41744     = 0xA310;
    public const UInt16 ChunkId41760     = 0xA320;
    public const UInt16 ChunkId41761     = 0xA321;
    public const UInt16 ChunkId41762     = 0xA322;
    public const UInt16 ChunkId41764     = 0xA324;
    public const UInt16 ChunkId41765     = 0xA325;
    public const UInt16 ChunkId41766     = 0xA326;
    public const UInt16 ChunkId41768     = 0xA328;
    public const UInt16 ChunkId41770     = 0xA32A;
    public const UInt16 ChunkId41772     = 0xA32C;
    public const UInt16 ChunkId41774     = 0xA32E;
    public const UInt16 ChunkId41776     = 0xA330;
    public const UInt16 ChunkId41778     = 0xA332;
    public const UInt16 ChunkId41780     = 0xA334;
    public const UInt16 ChunkId41782     = 0xA336;
    public const UInt16 ChunkId41784     = 0xA338;
    public const UInt16 ChunkId41786     = 0xA33A;
    public const UInt16 ChunkId41788     = 0xA33C;
    public const UInt16 ChunkId41789     = 0xA33D;
    public const UInt16 ChunkId41790     = 0xA33E;
    public const UInt16 ChunkId41792     = 0xA340;
    public const UInt16 ChunkId41794     = 0xA342;
    public const UInt16 ChunkId41796     = 0xA344;
    public const UInt16 ChunkId41798     = 0xA346;
    public const UInt16 ChunkId41800     = 0xA348;
    public const UInt16 ChunkId41802     = 0xA34A;
    public const UInt16 ChunkId41804     = 0xA34C;
    public const UInt16 ChunkId41808     = 0xA350;
    public const UInt16 ChunkId41809     = 0xA351;
    public const UInt16 ChunkId41810     = 0xA352;
    public const UInt16 ChunkId41811     = 0xA353;
    public const UInt16 ChunkId41812     = 0xA354;
    public const UInt16 ChunkId41814     = 0xA356;
    public const UInt16 ChunkId41816     = 0xA358;
    public const UInt16 ChunkId41818     = 0xA35A;
    public const UInt16 ChunkId41820     = 0xA35C;
    public const UInt16 ChunkId41824     = 0xA360;
    public const UInt16 ChunkId41826     = 0xA362;
    public const UInt16 ChunkId41828     = 0xA364;
    public const UInt16 ChunkId41830     = 0xA366;
    public const UInt16 ChunkId41832     = 0xA368;
    /// <summary>
    /// The 0xB0xx ids form the last large block; most of them step by one, with gaps at 0xB00B to
    /// 0xB00F, 0xB016 to 0xB01F and 0xB029 to 0xB02F.
    /// </summary>
    public const UInt16 ChunkId45056     = 0xB000;
    public const UInt16 ChunkId45057     = 0xB001;
    public const UInt16 ChunkId45058     = 0xB002;
    public const UInt16 ChunkId45059     = 0xB003;
    public const UInt16 ChunkId45060     = 0xB004;
    public const UInt16 ChunkId45061     = 0xB005;
    public const UInt16 ChunkId45062     = 0xB006;
    public const UInt16 ChunkId45063     = 0xB007;
    public const UInt16 ChunkId45064     = 0xB008;
    public const UInt16 ChunkId45065     = 0xB009;
    public const UInt16 ChunkId45066     = 0xB00A;
    public const UInt16 ChunkId45072     = 0xB010;
    public const UInt16 ChunkId45073     = 0xB011;
    public const UInt16 ChunkId45074     = 0xB012;
    public const UInt16 ChunkId45075     = 0xB013;
    public const UInt16 ChunkId45076     = 0xB014;
    public const UInt16 ChunkId45077     = 0xB015;
    public const UInt16 ChunkId45088     = 0xB020;
    public const UInt16 ChunkId45089     = 0xB021;
    public const UInt16 ChunkId45090     = 0xB022;
    public const UInt16 ChunkId45091     = 0xB023;
    public const UInt16 ChunkId45092     = 0xB024;
    public const UInt16 ChunkId45093     = 0xB025;
    public const UInt16 ChunkId45094     = 0xB026;
    public const UInt16 ChunkId45095     = 0xB027;
    public const UInt16 ChunkId45096     = 0xB028;
    public const UInt16 ChunkId45104     = 0xB030;
    public const UInt16 ChunkId32768     = 0x8000;
    /// <summary>
    /// 0xFFFF is the largest value a UInt16 can hold, so no other id in this class, and no id read
    /// into a UInt16, can be greater than ChunkIdMax.
    /// </summary>
    public const UInt16 ChunkIdMax       = 0xFFFF;
}
