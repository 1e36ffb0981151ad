namespace DbSetup
{
    /// <summary>
    /// One element of a control program view: RecordID is the row, ProgramID the view it belongs to.
    /// </summary>
    public class Program
    {
        public decimal RecordID { get; set; }
        public decimal ProgramID { get; set; }
        public string ProgramViewName { get; set; }
        public string Element { get; set; }
        public decimal? LoopID1 { get; set; }
        public decimal? LoopID2 { get; set; }
        public string Param1 { get; set; }
        public string Param2 { get; set; }
        public int X1 { get; set; }
        public int Y1 { get; set; }
        public int X2 { get; set; }
        public int Y2 { get; set; }
        public int? Input1 { get; set; }
        public int? Input2 { get; set; }
        public int? Input3 { get; set; }
        public int? Input4 { get; set; }
        public bool Active { get; set; }
        public float? Value { get; set; }
        public string ProgramText { get; set; }
        public string Comments { get; set; }
        public string ErrorText { get; set; }
        public decimal RecipeID { get; set; }
    }
}
