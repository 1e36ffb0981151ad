using System;

namespace DbSetup
{
    public class EventLog
    {
        public decimal EventID { get; set; }
        public DateTime TimeStamp { get; set; }
        public string Description { get; set; }
        public float? Value { get; set; }
        public string UserName { get; set; }
        public string Comments { get; set; }
    }

    public class UserDefinedEventLog
    {
        public decimal EventID { get; set; }
        public DateTime TimeStamp { get; set; }
        public string UserName { get; set; }
        public string Comments { get; set; }
    }
}
