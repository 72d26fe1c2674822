using System.Windows.Forms;

namespace AuditaNET.Controls
{
    /// <summary>The groupings panel of the CFDI screen; the first commit gives it no content or handler.</summary>
    public class CTRL_GeneralAgrupacion : UserControl { }
}
