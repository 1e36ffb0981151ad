/*
 * Holds one entry of a synoptic view: its view and element, an optional loop and parameter, a
 * display format, two corner points, display bounds, a color, a user and a recipe. Each property
 * reads and writes its own field with no checks or conversions. Nothing calls other code, and the
 * order in which the properties are set does not matter.
 */
namespace DbSetup
{
    public class Synoptic
    {
        /// <summary>
        /// RecordID and SynopticID are separate decimal values; nothing here ties one to the other,
        /// and both read 0 until set.
        /// </summary>
        private decimal _RecordID;
        private decimal _SynopticID;
        private string _SynopticViewName;
        private string _Element;
        /// <summary>
        /// Nullable here while Trend.LoopID is not, so an entry may carry no loop at all; null
        /// differs from a stored 0.
        /// </summary>
        private decimal? _LoopID;
        /// <summary>
        /// Param and Format are free strings; this class does not parse or validate them.
        /// </summary>
        private string _Param;
        private string _Format;
        /// <summary>
        /// Two integer points, (X1,Y1) and (X2,Y2). No order between them is enforced, so X2 may be
        /// less than X1, and all four read 0 until set.
        /// </summary>
        private int _X1;
        private int _Y1;
        private int _X2;
        private int _Y2;
        /// <summary>
        /// Nullable and independent of each other; a DisplayLow above DisplayHigh is accepted, and
        /// either may stay null.
        /// </summary>
        private float? _DisplayHigh;
        private float? _DisplayLow;
        /// <summary>
        /// Kept as a string exactly as given; no color format is checked.
        /// </summary>
        private string _Color;
        private string _UserName;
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

        public decimal SynopticID
        {
            get
            {
                return _SynopticID;
            }
            set
            {
                _SynopticID = value;
            }
        }

        public string SynopticViewName
        {
            get
            {
                return _SynopticViewName;
            }
            set
            {
                _SynopticViewName = value;
            }
        }

        public string Element
        {
            get
            {
                return _Element;
            }
            set
            {
                _Element = value;
            }
        }

        public decimal? LoopID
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

        public int X1
        {
            get
            {
                return _X1;
            }
            set
            {
                _X1 = value;
            }
        }

        public int Y1
        {
            get
            {
                return _Y1;
            }
            set
            {
                _Y1 = value;
            }
        }

        public int X2
        {
            get
            {
                return _X2;
            }
            set
            {
                _X2 = value;
            }
        }

        public int Y2
        {
            get
            {
                return _Y2;
            }
            set
            {
                _Y2 = value;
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
