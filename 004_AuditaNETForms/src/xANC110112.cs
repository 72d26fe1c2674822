/*
 * Declares nested types for this partial form class: an enum naming two satellite kinds, a struct
 * bundling output, report, import and tax-display options with business-layer objects, and a small
 * name-plus-flag struct.
 */
using LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects;

namespace AuditaNET.Forms {
  public partial class xANC110112 : LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm {
    /// <summary>
    /// Members are pinned to 0 and 1, so stored or compared integers keep their meaning if the
    /// members are reordered.
    /// </summary>
    public enum SatelliteType {
      Guardata = 0,
      AuditaNET = 1
    }
    public struct GeneralSettings {
      public string OutputNameFormat;
      public string ReportNamegComprobante;
      public string ReportNamegRecibos;
      public string SatelliteName;
      public string IdEspirit;
      public int TipoMigracion;
      public bool ImportEspirit;
      public bool ShowTaxes;
      public bool ShowTaxesDetail;
      public bool ShowTaxesSum;
      public CLS_GruposComprobantesBAL GruposBAL;
      public CLS_GruposNombresBAL GruposNombresBAL;
      public CLS_gMaestraBAL m_gMaestraBAL;
      public CLS_AgrupacionesBAL AgrupacionesBAL;
      public CLS_gComprobanteBAL ComprobanteBAL;
      public CLS_ReciboBAL ReciboBAL;
      public CLS_gMaestraInfo.FieldNames FieldsMaestra;
    }
    public struct OrigenStruct {
      public string Nombre;
      /// <summary>
      /// In a default-constructed instance this flag is false and Nombre is null.
      /// </summary>
      public bool Consultado;
    }
  }
}
