namespace DbSetup
{
    public class BatchView
    {
        public decimal BatchViewID { get; set; }
        public decimal ProgramID { get; set; }
        public decimal SynopticID { get; set; }
        public decimal TrendID { get; set; }
        public decimal AlarmID { get; set; }
        public decimal RecipeID { get; set; }
    }
}
