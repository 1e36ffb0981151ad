using System;

namespace DbSetup
{
    /// <summary>
    /// One logged sample of a loop. SP is stored in the table's Setpoint column.
    /// </summary>
    public class DataLog
    {
        public decimal DataLogID { get; set; }
        public decimal LoopID { get; set; }
        public DateTime Datetime { get; set; }
        public float? SP { get; set; }
        public float? PV { get; set; }
        public float? Output { get; set; }
        public string Mode { get; set; }
        public string Units { get; set; }
        public float? Proportional { get; set; }
        public float? Integral { get; set; }
        public float? Derivative { get; set; }
        public float? Deadband { get; set; }
        public float? ControlMode { get; set; }
        public float? Totalizer { get; set; }
        public float? SPL { get; set; }
        public float? SPH { get; set; }
        public float? Unused1 { get; set; }
        public float? Unused2 { get; set; }
        public float? Unused3 { get; set; }
        public float? Unused4 { get; set; }
        public float? Unused5 { get; set; }
    }

    public class CurrentStatusRow
    {
    }
}
