/*
 * Four auto-properties linking a user name and access level to a recipe ID.
 */
namespace DbSetup
{
    public class Security
    {
        public decimal SecurityID { get; set; }
        public string UserName { get; set; }
        public string AccessLevel { get; set; }
        public decimal RecipeID { get; set; }
    }
}
