/*
 * Edits the first connection of a Config in a small form. Init copies the connection's attributes
 * into the controls, and the OK button's click writes them back through Save. Init has to run
 * before OK is pressed, because Save writes to the connection that Init picks. The protocol is
 * stored as the list index in text form, and the password is decrypted for display and encrypted
 * again on save.
 */
using System;
using System.Windows.Forms;
using DrareNo.Base;

namespace DrareNo.FTP
{
    /// <summary>The connector's setup dialog: protocol, server, port, user and password of the first connection.</summary>
    internal class DlgSetup : Form
    {
        /// <summary>
        /// Enum.GetNames lists the names in value order, and Ftp is 0, Ftps 1 and Sftp 2, so the
        /// list index equals the Protocol value; Sftp, for example, is index 2.
        /// </summary>
        private readonly ComboBox protocol = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, DataSource = Enum.GetNames(typeof(Protocol)) };
        private readonly TextBox server = new TextBox(), port = new TextBox(), username = new TextBox(), password = new TextBox { UseSystemPasswordChar = true };
        private Config.Connection connection;

        public DlgSetup()
        {
            Text = "FTP";
            var table = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, AutoSize = true };
            foreach (var row in new[] { Tuple.Create("Protocol", (Control)protocol), Tuple.Create("Server", (Control)server), Tuple.Create("Port", (Control)port),
                                        Tuple.Create("User", (Control)username), Tuple.Create("Password", (Control)password) })
            {
                table.Controls.Add(new Label { Text = row.Item1, AutoSize = true });
                table.Controls.Add(row.Item2);
            }
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
            var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            // Save runs on the click, before the button's DialogResult closes the form; Cancel
            // leaves the connection unchanged.
            ok.Click += (s, e) => Save();
            table.Controls.Add(ok);
            table.Controls.Add(cancel);
            Controls.Add(table);
            AcceptButton = ok;
            CancelButton = cancel;
            AutoSize = true;
        }

        /// <summary>Shows the first connection of the configuration (a new one where it has none).</summary>
        public void Init(Config config)
        {
            if (config.Connections.Count == 0) config.Connections.Add(new Config.Connection(config));
            connection = (Config.Connection)config.Connections[0];
            // A data-bound list is filled only once it has a binding context, so without one the
            // SelectedIndex set below would find no items.
            protocol.BindingContext = BindingContext ?? new BindingContext();
            protocol.SelectedIndex = int.Parse(connection["protocol"]);
            server.Text = connection["server"];
            port.Text = connection["port"];
            username.Text = connection["username"];
            password.Text = Crypto.Decrypt(connection["password"]);
        }

        private void Save()
        {
            connection.SetAttribute("protocol", protocol.SelectedIndex.ToString());
            connection.SetAttribute("server", server.Text);
            connection.SetAttribute("port", port.Text);
            connection.SetAttribute("username", username.Text);
            connection.SetAttribute("password", Crypto.Encrypt(password.Text));
        }
    }
}
