/*
 * Carries a record ID, an element ID and sixteen nullable float slots, all of them auto-properties
 * with no logic.
 */
namespace DbSetup
{
    public class StaticVariables
    {
        public decimal RecordID { get; set; }
        public decimal ElementID { get; set; }
        /// <summary>
        /// Each slot is float?, so an unset slot stays null instead of 0, and 0 is a stored value
        /// distinct from null.
        /// </summary>
        public float?  Static1 { get; set; }
        public float? Static2 { get; set; }
        public float? Static3 { get; set; }
        public float? Static4 { get; set; }
        public float? Static5 { get; set; }
        public float? Static6 { get; set; }
        public float? Static7 { get; set; }
        public float? Static8 { get; set; }
        public float? Static9 { get; set; }
        public float? Static10 { get; set; }
        public float? Static11 { get; set; }
        public float? Static12 { get; set; }
        public float? Static13 { get; set; }
        public float? Static14 { get; set; }
        public float? Static15 { get; set; }
        public float? Static16 { get; set; }

        
    }
}
