/*
 * Holds one alarm log entry as pass-through properties over private fields, plus two
 * auto-properties, with no checks or side effects.
 */
using System;

namespace DbSetup
{
    public class AlarmLog
    {
        private decimal _AlarmLogID;
        private decimal _AlarmID;
        private decimal _LoopID;
        /// <summary>
        /// Exposed through the property Datetime, whose casing differs from both this field and the
        /// DateTime type; an unset value reads as DateTime.MinValue.
        /// </summary>
        private DateTime _DateTime;
        /// <summary>
        /// Non-nullable, so an entry whose value was never set reads 0.
        /// </summary>
        private float _Value;
        /// <summary>
        /// Null until assigned; stored as given.
        /// </summary>
        private string _AcknowledgeBy;

        public decimal AlarmLogID
        {
            get
            {
                return _AlarmLogID;
            }
            set
            {
                _AlarmLogID = value;
            }
        }

        public decimal AlarmID
        {
            get
            {
                return _AlarmID;
            }
            set
            {
                _AlarmID = value;
            }
        }

        public decimal LoopID
        {
            get
            {
                return _LoopID;
            }
            set
            {
                _LoopID = value;
            }
        }

        /// <summary>
        /// Type and Activity are auto-properties with no named backing field, unlike the members
        /// above.
        /// </summary>
        public string Type { get; set; }
        public string Activity { get; set; }

        public DateTime Datetime
        {
            get
            {
                return _DateTime;
            }
            set
            {
                _DateTime = value;
            }
        }

        public float Value
        {
            get
            {
                return _Value;
            }
            set
            {
                _Value = value;
            }
        }
        public string AcknowledgeBy
        {
            get
            {
                return _AcknowledgeBy;
            }
            set
            {
                _AcknowledgeBy = value;
            }

        }
    }
}
