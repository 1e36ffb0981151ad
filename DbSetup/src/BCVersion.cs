/*
 * Plain holder of three auto-properties with no logic.
 */
namespace DbSetup
{
    public class BCVersion
    {
        public decimal BCVersionID { get; set; }
        public string BCVersionName { get; set; }
        public int TimeRemaining { get; set; }
    }
}
