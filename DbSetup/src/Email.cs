namespace DbSetup
{
    public class Email
    {
        public decimal EmailID { get; set; }
        public string EmailTo { get; set; }
        public string SMTPServer { get; set; }
        public string UserName { get; set; }
        public string Password { get; set; }
        public string EmailFrom { get; set; }
        public int? PortNumber { get; set; }
        public string Col1 { get; set; }
        public string Col2 { get; set; }
        public decimal RecipeID { get; set; }
    }
}
