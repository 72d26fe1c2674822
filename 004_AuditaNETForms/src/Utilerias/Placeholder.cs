namespace AuditaNET.Forms.Utilerias
{
    /// <summary>The screens' utilities namespace, imported by xANC110212; no type of it is used.</summary>
    internal static class NamespaceMarker { }
}
