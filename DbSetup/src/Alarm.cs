/*
 * Holds one alarm record as a mutable object. Each public property reads and writes its own
 * private field with no validation, conversion or side effect, so a caller gets back exactly what
 * it assigned. Identifiers are decimal and start at 0. The four limits are nullable floats that
 * start as null, strings start as null, and the two flags start as false. Nothing here calls other
 * code or needs calls in a set order.
 */
using System;

namespace DbSetup
{
    public class Alarm
    {

        /// <summary>
        /// Decimal key; a new Alarm reports 0 here until a caller sets it.
        /// </summary>
        private decimal _AlarmID;
        /// <summary>
        /// Decimal link to a loop; nothing here checks that a loop with this ID exists.
        /// </summary>
        private decimal _LoopID;
        private string _Type;
        /// <summary>
        /// The four limits are float?, so an absent limit stays null rather than 0, and a limit set
        /// to 0 is a real value distinct from null. No order among LoLoLim, LoLim, HiLim and
        /// HiHiLim is checked, so LoLim may be set above HiLim.
        /// </summary>
        private float? _LoLoLim;
        private float? _LoLim;
        private float? _HiHiLim;
        private float? _HiLim;
        /// <summary>
        /// Kept as one string exactly as assigned; this class does not split or parse it. The same
        /// holds for HiShutDownList.
        /// </summary>
        private string _LoShutDownList;
        private string _HiShutDownList;
        private string _Priority;
        /// <summary>
        /// Enable and Audible both read false on a new Alarm until a caller sets them.
        /// </summary>
        private bool _Enable;
        private bool _Audible;
        private string _UserName;
        /// <summary>
        /// Decimal recipe reference, 0 until set.
        /// </summary>
        private decimal _RecipeID;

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

        public string Type
        {
            get
            {
                return _Type;
            }
            set
            {
                _Type = value;
            }
        }

        public float? LoLoLim
        {
            get
            {
                return _LoLoLim;
            }
            set
            {
                _LoLoLim = value;
            }
        }

        public float? LoLim
        {
            get
            {
                return _LoLim;
            }
            set
            {
                _LoLim = value;
            }
        }

        public float? HiHiLim
        {
            get
            {
                return _HiHiLim;
            }
            set
            {
                _HiHiLim = value;
            }
        }

        public float? HiLim
        {
            get
            {
                return _HiLim;
            }
            set
            {
                _HiLim = value;
            }
        }

        public string LoShutDownList
        {
            get
            {
                return _LoShutDownList;
            }
            set
            {
                _LoShutDownList = value;
            }
        }

        public string HiShutDownList
        {
            get
            {
                return _HiShutDownList;
            }
            set
            {
                _HiShutDownList = value;
            }
        }

        public string Priority
        {
            get
            {
                return _Priority;
            }
            set
            {
                _Priority = value;
            }
        }

        public bool Enable
        {
            get
            {
                return _Enable;
            }
            set
            {
                _Enable = value;
            }
        }

        public bool Audible
        {
            get
            {
                return _Audible;
            }
            set
            {
                _Audible = value;
            }
        }

        public string UserName
        {
            get
            {
                return _UserName;
            }
            set
            {
                _UserName = value;
            }
        }

        public decimal RecipeID
        {
            get
            {
                return _RecipeID;
            }
            set
            {
                _RecipeID = value;
            }
        }
    }
}
