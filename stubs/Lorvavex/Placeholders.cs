// Stand-in for namespaces of the maker's libraries that the suite imports without using a type of them:
// each type declares no members; it only places a type in its namespace.
namespace LORVAVEX.PROCNASA.Payrolll.CFDI.EdicomSAT { public class Placeholder { } }
namespace LORVAVEX.PROCNASA.Payrolll.SatCFDI { public class Placeholder { } }
namespace LORVAVEX.MINETRA.CoreFoundation.eBook.DataAccess.SqlServer { public class Placeholder { } }
namespace LORVAVEX.MINETRA.WinForms.Controls.MessageEProcess { public class Placeholder { } }
namespace LORVAVEX.MINETRA.WinForms.Controls.MessageForms { public class Placeholder { } }
namespace LORVAVEX.MINETRA.Crystal { public class Placeholder { } }
namespace ConexionSATLorvavex { public class Placeholder { } }
