using System.Collections.Generic;
using IPSxCore;
using IPSxCore.Expression;
using Xunit;

// The core's model under the field-entry panel and the batch browser of the designer (026, WPF): what runs here under Mono.
public class FieldEntryModelTests
{
    static Field NumberField(out Node document)
    {
        var type = new IndexingType("Invoice");
        type.Fields.Add(new FieldDescriptor("Amount", new FieldType(BaseType.TypeInt), null));
        var folder = new Folder();
        document = new Node(ItemType.Document, "Document 1", folder);
        ((ItemWithFields)folder).SetKind(type);
        return ((FieldCollection)folder.Fields)[0];
    }

    // A value typed into the panel is kept as the field's type, validated, and a wrong one is overruled by the user.
    [Fact]
    public void UserValueIsValidatedAndCanBeOverruled()
    {
        Field field = NumberField(out Node document);

        field.SetUserValue(document, "12");
        Assert.Equal(12, field.Value);
        Assert.True(document.Validate(false));

        field.SetUserValue(document, "twelve");
        Assert.False(document.Validate(false));
        Assert.True(document.IsInvalid);
        Assert.False(Core.Validate(document));   // no event handler changed a value

        field.OverruleValidation();
        Assert.True(document.Validate(false));
        field.SetUserValue(document, "thirteen");   // a new value is validated again
        Assert.False(field.IsValid);
    }

    [Fact]
    public void ConditionOfTheDescriptorMustHold()
    {
        var descriptor = new FieldDescriptor("Name") { Condition = new BooleanExpression("!IsNullOrEmpty(Field)") };
        var field = new Field(descriptor, null);
        Assert.False(field.Validate());
        field.SetUserValue(null, "Anna");
        Assert.True(field.IsValid);
    }

    // Table commands: rows are added after the last and deleted at the current one, each row a field per column.
    [Fact]
    public void TableRowsAreAddedAndDeleted()
    {
        var table = new FieldDescriptor("Lines", new FieldType(BaseType.Void), null);
        table.Add(new FieldDescriptor("Quantity", new FieldType(BaseType.TypeInt), null));
        var field = new Field(table, null);

        field.AddFields();
        field.AddFields();
        Assert.Equal(2, field.FieldCount);
        Assert.Equal(1, field.FieldIndex);
        Assert.Same(field, field.CurrentFields[0].ParentField);

        field.CurrentFields[0].SetUserValue(null, "x");
        Assert.False(field.Validate());
        field.DeleteFields();
        Assert.Equal(1, field.FieldCount);
        Assert.True(field.Validate());
    }

    // The tree's arrow keys go through the nodes shown (the children of expanded ones only).
    [Fact]
    public void ArrowKeysFollowTheExpandedNodes()
    {
        var root = new Node(ItemType.Root, "root", new Folder());
        var batch = Child(root, ItemType.Batch, "Batch 1");
        var document = Child(batch, ItemType.Document, "Document 1");
        var batch2 = Child(root, ItemType.Batch, "Batch 2");

        Assert.Same(batch2, batch.GetNextVisible());
        batch.Item.IsExpanded = true;
        Assert.Same(document, batch.GetNextVisible());
        Assert.Same(batch2, document.GetNextVisible());
        Assert.Same(document, batch2.GetPrevVisible());
        Assert.Null(batch.GetPrevVisible());
    }

    // Drag and drop: a page goes beside a page or into a document, never into itself or below itself.
    [Fact]
    public void ItemIsDroppedBesideItsKindOrIntoItsHoldersKind()
    {
        var root = new Node(ItemType.Root, "root", new Folder());
        var document = Child(root, ItemType.Document, "Document 1");
        var page = Child(document, ItemType.Page, "Page 1");
        var other = Child(root, ItemType.Document, "Document 2");

        Assert.True(page.Item.CanDrop(other.Item));
        Assert.True(document.Item.CanDrop(other.Item));
        Assert.False(document.Item.CanDrop(page.Item));
        Assert.False(page.Item.CanDrop(root.Item));
    }

    // The expression wizard builds a condition from an operator and its terms, and the text it gives evaluates.
    [Fact]
    public void ExpressionWizardGivesTheTextOfWhatWasChosen()
    {
        var condition = new BooleanExpression { Operator = Operators.EqualsTo };
        condition.Terms[0] = new IPSxCore.Expression.StringExpression { Operator = Operators.Variable, Variable = new IPSxServiceApi.Variable { FullName = "Document.Type" } };
        condition.Terms[1] = new IPSxCore.Expression.StringExpression { Operator = Operators.Compare, Value = "Invoice" };

        condition.Expression = condition.ToString();
        Assert.Equal("Document.Type == \"Invoice\"", condition.Expression);
        Assert.True((bool)condition.Evaluate(new VariableCollection { ["Document.Type"] = "Invoice" }, false));
    }

    class DeleteSettings : Settings
    {
        public bool Page { get; set; }
        public BooleanExpression Expression { get; set; }
    }

    // The wizards set an operation's options by name from text; one the settings lack is kept aside.
    [Fact]
    public void OptionsAreSetByNameFromText()
    {
        var settings = new DeleteSettings();
        settings.SetOption("page", "true");
        settings.SetOption("expression", "Page.IsBlank");
        settings.SetOption("allPages", "true");

        Assert.True(settings.Page);
        Assert.Equal("Page.IsBlank", settings.Expression.Expression);
        Assert.Equal("true", settings.Options["AllPages"]);
        Assert.NotEqual(settings.Guid, ((Settings)settings.Clone()).Guid);
    }

    static Node Child(Node parent, int type, string name)
    {
        var node = new Node(type, name, type == ItemType.Page ? (Item)new Page() : new Folder()) { Parent = parent };
        parent.Children.Add(node);
        return node;
    }
}
