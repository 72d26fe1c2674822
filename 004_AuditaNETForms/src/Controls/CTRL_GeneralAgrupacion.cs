using System.Windows.Forms;

namespace AuditaNET.Controls
{
    /// <summary>The groupings panel of the CFDI screen; it has no content or handler.</summary>
    public class CTRL_GeneralAgrupacion : UserControl { }
}
