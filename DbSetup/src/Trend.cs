/*
 * Holds one entry of a trend view: a record and trend ID, a position, the view name, a loop, a
 * parameter and format, display bounds, a start and end, a color and a recipe. All properties pass
 * values straight through with no checks, so every rule on these values lies with the code that
 * fills them.
 */
namespace DbSetup
{
    public class Trend
    {
        private decimal _RecordID;
        private decimal _TrendID;
        /// <summary>
        /// Plain int with no range check; reads 0 until set.
        /// </summary>
        private int _TrendPOS;
        private string _TrendViewName;
        /// <summary>
        /// Non-nullable, unlike Synoptic.LoopID, so an unset loop reads 0 rather than null.
        /// </summary>
        private decimal _LoopID;
        private string _Param;
        private string _Format;
        /// <summary>
        /// Nullable bounds, null until set; no order between them is checked.
        /// </summary>
        private float? _DisplayHigh;
        private float? _DisplayLow;
        /// <summary>
        /// Integers, not DateTime values as in EFT. This class does not fix their unit, and EndTime
        /// is not checked against StartTime.
        /// </summary>
        private int _StartTime;
        private int _EndTime;
        /// <summary>
        /// Stored as given, null until set.
        /// </summary>
        private string _Color;
        private decimal _RecipeID;

        public decimal RecordID
        {
            get
            {
                return _RecordID;
            }
            set
            {
                _RecordID = value;
            }
        }

        public decimal TrendID
        {
            get
            {
                return _TrendID;
            }
            set
            {
                _TrendID = value;
            }
        }

        public int TrendPOS
        {
            get
            {
                return _TrendPOS;
            }
            set
            {
                _TrendPOS = value;
            }
        }

        public string TrendViewName
        {
            get
            {
                return _TrendViewName;
            }
            set
            {
                _TrendViewName = value;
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

        public string Param
        {
            get
            {
                return _Param;
            }
            set
            {
                _Param = value;
            }
        }

        public string Format
        {
            get
            {
                return _Format;
            }
            set
            {
                _Format = value;
            }
        }

        public float? DisplayHigh
        {
            get
            {
                return _DisplayHigh;
            }
            set
            {
                _DisplayHigh = value;
            }
        }

        public float? DisplayLow
        {
            get
            {
                return _DisplayLow;
            }
            set
            {
                _DisplayLow = value;
            }
        }

        public int StartTime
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

        public int EndTime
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

        public string Color
        {
            get
            {
                return _Color;
            }
            set
            {
                _Color = value;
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
