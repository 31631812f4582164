// The constraint contract the extender hands to the runtime's script manager ("Extender::ExtenderConstraint"):
// missing from the folder, written from its implementers (FieldInfo, ConstraintInfo, ConstraintInfoCollection).
namespace BRAROZO.X4D.DCore.Extensions.SearchField2
{
    public enum EConstraintType
    {
        eConType_Mapping = 2,
    }

    public interface IFieldInfo
    {
        string Name { get; }
        bool InOnly { get; }
        bool MustBeValid { get; }
    }

    public interface IConstraintInfo
    {
        EConstraintType ConstraintType { get; }
        string Name { get; }
        int Priority { get; }
        object[] GetFields();
    }

    public interface IConstraintInfoCollection
    {
        string DocName { get; }
        object[] GetConstraints();
    }
}
