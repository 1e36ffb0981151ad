/*
 * Carries one batch's values through pass-through properties and three auto-properties, none of
 * them validated.
 */
using System;

namespace DbSetup
{
    public class Batch
    {
        private decimal _BatchID;
        private string _BatchName;
        private string _Description;
        private decimal _RecipeID;
        /// <summary>
        /// Nullable, so null means no interval was given, which is distinct from an interval of 0.
        /// </summary>
        private int? _DataLogInterval;
        private string _Owner;

		#region "Public Properties"
		public decimal BatchID 
		{
			get { return _BatchID; }
			set { _BatchID = value; }
		}
		public string BatchName
        {
			get { return _BatchName; }
			set { _BatchName = value; }
		}
		public string Description {
			get { return _Description; }
			set { _Description = value; }
		}
		public decimal RecipeID {
			get { return _RecipeID; }
			set { _RecipeID = value; }
		}
		public int? DataLogInterval {
			get { return _DataLogInterval; }
			set { _DataLogInterval = value; }
		}
		public string Owner
        {
			get { return _Owner; }
			set { _Owner = value; }
		}
        /// <summary>
        /// Auto-property; reads DateTime.MinValue until set, and the two below read false and 0.
        /// </summary>
        public DateTime DateTime { get; set; }
        public bool DisplayDecimalHours { get; set; }
        public decimal FolderID { get; set; }
		#endregion

    }
}
