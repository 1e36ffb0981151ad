/*
 * Holds an ID, a start time, an end time and a flag, each as a plain pass-through property.
 */
using System;

namespace DbSetup
{
    public class EFT
    {
        private decimal _EFTID;
        /// <summary>
        /// Neither time is checked against the other, so EndTime may come before StartTime. Both
        /// read DateTime.MinValue until set.
        /// </summary>
        private DateTime _StartTime;
        private DateTime _EndTime;
        /// <summary>
        /// False until set.
        /// </summary>
        private bool _Assumed;

        public decimal EFTID
        {
            get
            {
                return _EFTID;
            }
            set
            {
                _EFTID = value;
            }
        }

        public DateTime StartTime
        {
            get
            {
                return _StartTime;
            }
            set
            {
                _StartTime = value;
            }
        }

        public DateTime EndTime
        {
            get
            {
                return _EndTime;
            }
            set
            {
                _EndTime = value;
            }
        }

        public bool Assumed
        {
            get
            {
                return _Assumed;
            }
            set
            {
                _Assumed = value;
            }
        }
    }
}
