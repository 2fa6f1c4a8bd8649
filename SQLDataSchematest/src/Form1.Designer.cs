namespace SQLDataSchematest
{
    partial class Form1
    {
        // The database the program walks: the Sample database on this machine, which the SQL
        // Server stand-in serves (see the README).
        private const string _CONNECT = "Provider=SQLOLEDB;Data Source=localhost;Initial Catalog=Sample;Integrated Security=SSPI";

        private SQLServerDataSchema.SQLServerDatasource SQLServerThang;

        // Required by the Windows Form Designer.
        private System.ComponentModel.IContainer components = null;

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(292, 266);
            this.Text = "Form1";
        }
    }
}
