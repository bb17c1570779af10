/*
 * Lists the installed Dalrito applications when the form loads. The button closes the
 * applications, deletes their data and shows the result, then the list is rebuilt from the same
 * UninstallDalritoAppData instance.
 */
using System;
using System.IO;
using System.Windows.Forms;

namespace sellario
{
    /// <summary>
    /// Lists the installed Dalrito applications and removes them on request.
    /// </summary>
    public partial class frmUninstall : Form
    {
        private UninstallDalritoAppData _data = new UninstallDalritoAppData();

        public frmUninstall()
        {
            InitializeComponent();
        }

        private void frmUninstall_Load(object sender, EventArgs e)
        {
            ListApps();
        }

        private void btnUninstall_Click(object sender, EventArgs e)
        {
            // The order is close, then delete, then relist, so that the list shows only what
            // survived the deletion.
            _data.CloseApps();
            _data.DeleteDalritoAppData();
            // A null or empty ResultString counts as success and is shown as a fixed message.
            lblResult.Text = string.IsNullOrEmpty(_data.ResultString) ? "Uninstall finished." : _data.ResultString;
            ListApps();
        }

        private void ListApps()
        {
            lstApps.Items.Clear();
            string[] apps = _data.AppList();
            // A null or empty result becomes a single placeholder line rather than an empty box.
            if (apps == null || apps.Length == 0)
            {
                lstApps.Items.Add("No Dalrito applications are installed.");
                return;
            }
            foreach (string app in apps)
            {
                // Only the last path component of each entry is shown.
                lstApps.Items.Add(Path.GetFileName(app));
            }
        }
    }
}
