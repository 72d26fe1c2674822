// Stand-in for the CFDLib library: the payroll entities (Nómina 1.1 and 1.2) that the CFDI import fills.
using System;

namespace CFDLib.Entities
{
    public class PercepcionesEntity
    {
        public decimal TotalGravado { get; set; }
        public decimal TotalExento { get; set; }
    }

    public class DeduccionesEntity
    {
        public decimal TotalGravado { get; set; }
        public decimal TotalExento { get; set; }
    }

    /// <summary>A payroll complement, version 1.1.</summary>
    public class NominaEntity
    {
        public string NumEmpleado { get; set; }
        public string PeriodicidadPago { get; set; }
        public DateTime FechaPago { get; set; }
        public DateTime FechaInicialPago { get; set; }
        public DateTime FechaFinalPago { get; set; }
        public PercepcionesEntity PercepcionesEntity { get; set; }
        public DeduccionesEntity DeduccionesEntity { get; set; }
    }
}

namespace CFDLib.Entities.Complementos.Nomina12
{
    /// <summary>A payroll complement, version 1.2.</summary>
    public class NominaEntity
    {
        public string Version { get; set; }
        public string TipoNomina { get; set; }
        public string NumEmpleado { get; set; }
        public string PeriodicidadPago { get; set; }
        public DateTime FechaPago { get; set; }
        public DateTime FechaInicialPago { get; set; }
        public DateTime FechaFinalPago { get; set; }
        public decimal TotalPercepciones { get; set; }
        public decimal TotalDeducciones { get; set; }
        public decimal TotalOtrosPagos { get; set; }
    }
}
