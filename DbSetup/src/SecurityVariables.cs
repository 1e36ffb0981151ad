/*
 * Three auto-properties; LogOffTime is kept as a string, not a number or time.
 */
namespace DbSetup
{
    public class SecurityVariables
    {
        public decimal SecurityVariableID{get; set;}
        public string LogOffTime{get; set;}
        public bool SecurityEnabled{get; set;}
    
    }
}
