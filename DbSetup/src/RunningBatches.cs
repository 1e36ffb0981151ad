/*
 * Pairs a batch ID and name with a Running flag; the three properties only read and write their
 * fields.
 */
namespace DbSetup
{
    public class RunningBatches
    {
        private decimal _BatchID;
        private string _BatchName;
        /// <summary>
        /// False until set; nothing in this class changes it over time.
        /// </summary>
        private bool _Running;

      public decimal  BatchID
        {
            get
            {
                return _BatchID;
            }
            set
            {
                _BatchID = value;
            }
        }

        public string BatchName
        {
            get
            {
                return _BatchName;
            }
            set
            {
                _BatchName = value;
            }
        }

        public bool Running
        {
            get
            {
                return _Running;
            }
            set
            {
                _Running = value;
            }
        }
    }
}
