using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using IPSxCore;
using Xunit;

// 008/059's stored batch (Storage.Save and Load, as the check-in and check-out write and read it) of a batch whose values are
// entered as the field-entry panel does it: on the Folder's fields, made from its type, which
// comes back from the loaded project by its name (065 sends the fields under it), its fields with the type's definitions.
public class StoredFolderFieldsTests
{
    [Fact]
    public void FolderFieldValuesAreReadBackWithTheirType()
    {
        var type = new IndexingType("Invoices");
        type.Fields.Add(new FieldDescriptor("Amount", new FieldType(BaseType.TypeInt), null));
        type.Fields.Add(new FieldDescriptor("Pieces", new FieldType(BaseType.TypeInt), null));
        var batch = new Node(ItemType.Batch, "Batch 1", new Folder());
        ((Folder)batch.Item).SetKind(type);
        var fields = (FieldCollection)((Folder)batch.Item).Fields;
        fields[0].SetUserValue(batch, "12");
        fields[1].SetUserValue(batch, "twelve");   // kept as text, as the panel keeps a value its type does not read
        string path = Path.Combine(Path.GetTempPath(), "ipsx-folder-" + Guid.NewGuid().ToString("N"));
        var types = TypesContext.BatchTypes;
        TypesContext.SetIndexingTypes(ItemType.Batch, new List<IndexingType> { type });   // the loaded project's types
        try
        {
            Storage.Save(batch, path);
            var folder = (Folder)Storage.Load(path).Item;
            Assert.Same(type, folder.IndexingType);
            Assert.Equal(new object[] { "Amount", 12, "Pieces", "twelve" }, ((FieldCollection)folder.Fields).SelectMany(f => new[] { f.Name, f.Value }));
            Assert.All((FieldCollection)folder.Fields, f => Assert.Same(((FieldDescriptorCollection)type.Fields).Find(f.Name), f.Descriptor));   // the type's definitions (label, read-only, multi-line)
        }
        finally { TypesContext.BatchTypes = types; File.Delete(path + ".idx"); File.Delete(path + ".dat"); }
    }
}
