using System.Windows.Forms;

namespace AuditaNET.Forms
{
    /// <summary>
    /// The dialog the taxes-per-product button opens when no CFDI is checked.
    /// </summary>
    public class xANU210010 : Form
    {
        public xANU210010()
        {
            Name = "xANU210010";
            Text = "Impuestos por producto";
        }
    }
}
