namespace DVSTAInProcessHost
{
	using System.Collections.Generic;
	using System.Windows.Forms;

	/// <summary>
	/// Picks the fields a new constraint uses (ConstraintForm.btAddField_Click): the offered field names, of which the
	/// checked ones are taken on OK.
	/// </summary>
	public class AddFieldForm : Form
	{
		private readonly CheckedListBox listFields = new CheckedListBox { Dock = DockStyle.Fill, CheckOnClick = true };

		public AddFieldForm()
		{
			Text = "Add fields";
			StartPosition = FormStartPosition.CenterParent;
			Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
			Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Dock = DockStyle.Bottom };
			Controls.Add(listFields);
			Controls.Add(ok);
			Controls.Add(cancel);
			AcceptButton = ok;
			CancelButton = cancel;
		}

		public void AddFieldToList(string fieldName)
		{
			listFields.Items.Add(fieldName);
		}

		public List<string> GetSelectedFields()
		{
			List<string> fields = new List<string>();
			foreach (object item in listFields.CheckedItems)
				fields.Add((string)item);
			return fields;
		}
	}
}
