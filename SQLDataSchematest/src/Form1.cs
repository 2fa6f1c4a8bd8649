/*
 * Runs a Windows Forms window whose constructor sets up a SQL Server schema data source and walks
 * its tables, views, users, user groups and indexes through the generic schema interfaces. Main
 * starts the message loop with a single Form1.
 */
using System.Windows.Forms;

namespace SQLDataSchematest
{
    public partial class Form1 : System.Windows.Forms.Form
    {
        public static void Main()
        {
            Application.Run(new Form1());
        }
        public Form1()
        {
            InitializeComponent();

            SQLServerThang = new SQLServerDataSchema.SQLServerDatasource();
            // The connection string is assigned before any collection is read through the
            // interface below.
            SQLServerThang.ConnectionString = _CONNECT;
            // Holds the same object as the base interface, so the walk below uses only interface
            // members.
            DataSchemaBase.IDataSourceBase ds = SQLServerThang;
            foreach (DataSchemaBase.ITableBase table in ds.Tables.Values)
            {

			}
            foreach (DataSchemaBase.IViewBase view in ds.Views.Values)
            {
                foreach (DataSchemaBase.IPermissionBase perm in view.Permissions.Values)
                {

				}
                foreach (DataSchemaBase.IFieldBase fld in view.Fields.Values)
                {
 				}
			}
            foreach (DataSchemaBase.IUserBase user in ds.Users.Values)
            {
                foreach (DataSchemaBase.IPermissionBase perm in user.Permissions.Values)
                {

				}
			}
            foreach (DataSchemaBase.IUserGroupBase grp in ds.UserGroups.Values)
            {
                foreach (DataSchemaBase.IPermissionBase perm in grp.Permissions.Values)
                {
 				}
			}
            foreach (DataSchemaBase.IIndexBase idx in ds.Indexes.Values)
            {
            }
        }
        //Form overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing)
        {
            // Only an explicit Dispose call releases the designer's components, and only when they
            // were created.
            if (disposing && components != null)
            {
                components.Dispose();
                
            }
            base.Dispose(disposing);
        }
    }
}
