/*
 * Flat row of seven auto-properties combining alarm and loop fields with a value and timestamp,
 * with no logic.
 */
using System;

namespace DbSetup
{
    public class CurrentAlarmRow
    {
        public decimal AlarmID { get; set; }
        public decimal LoopID { get; set; }
        public string LoopName { get; set; }
        public string Type { get; set; }
        public string Level { get; set; }
        public float Value { get; set; }
        public DateTime TimeStamp { get; set; }
    }
}
