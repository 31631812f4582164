/*
 * Holds a region's name, kind and value type, all set once by the constructor and read-only
 * afterwards; Field is another name for Scalar, so both compare equal.
 */
namespace BRAROZO.X4D.DCore.Extensions.SearchField2
{
    public class RegionDescriptor
    {
        public enum RegionKind { Scalar, Table, TableColumn, HelpRegion, Field = Scalar };

        public enum RegionType { None, Regular, Date, Amount, Decimal };

        public readonly string Name;
        public readonly RegionKind Kind;
        public readonly RegionType Type;

        public RegionDescriptor(string name, RegionKind regionKind, RegionType regionType)
        {
            Name = name;
            Kind = regionKind;
            Type = regionType;
        }

        private RegionDescriptor() { }
    }
}
