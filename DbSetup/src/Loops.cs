/*
 * Holds one loop's configuration: its IDs, names, an optional setpoint and equipment link, a set
 * of tag strings and several flags, each stored and returned unchanged by a property. Most
 * properties wrap a private field, but LoopShutdownable and LoopShutdown are auto-properties with
 * no named field. Several property names differ in casing from their fields or siblings, which
 * matters to any code that maps properties by name.
 */
namespace DbSetup
{
    public class Loops
    {
        private decimal _LoopID;
        private string _UserName;
        private string _LoopName;
        private string _AliasName;
        /// <summary>
        /// Nullable, so a loop with no initial setpoint keeps null rather than 0.
        /// </summary>
        private float? _InitialSetpoint;
        /// <summary>
        /// Nullable decimal; null means no equipment is linked, while 0 is a distinct stored ID.
        /// </summary>
        private decimal? _EquipmentID;
        /// <summary>
        /// Each OPCServerTag field holds a tag string as assigned; nothing here checks its format
        /// or that it is non-empty.
        /// </summary>
        private string _OPCServerTagSP;
        private string _OPCServerTagPV;
        private string _OPCServerTagOut;
        private string _OPCServerTagMode;
        private string _OPCServerTagUnits;
        private decimal _RecipeID;
        /// <summary>
        /// Backs the property InActive, spelled with a capital A; false until set.
        /// </summary>
        private bool _Inactive;
        private string _OPCServerTagProp;
        private string _OPCServerTagIntegral;
        private string _OPCServerTagDerivative;
        private string _OPCServerTagDeadBand;
        private string _OPCServerTagControlMode;
        private string _OPCServerTagTotalizer;
        private string _OPCServerTagSPL;
        private string _OPCServerTagSPH;
        /// <summary>
        /// Five more string fields, each exposed by a property of the same name without the
        /// underscore.
        /// </summary>
        private string _Unused1;
        private string _Unused2;
        private string _Unused3;
        private string _Unused4;
        private string _Unused5;

        /// <summary>
        /// Decimal key that reads 0 until set.
        /// </summary>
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
        public string LoopName
        {
            get
            {
                return _LoopName;
            }
            set
            {
                _LoopName = value;
            }
        }
        public string AliasName
        {
            get
            {
                return _AliasName;
            }
            set
            {
                _AliasName = value;
            }
        }

        public decimal? EquipmentID
        {
            get
            {
                return _EquipmentID;
            }
            set
            {
                _EquipmentID = value;
            }
        }
        public float? InitialSetpoint
        {
            get
            {
                return _InitialSetpoint;
            }
            set
            {
                _InitialSetpoint = value;
            }
        }
        public string OPCServerTagSP
        {
            get
            {
                return _OPCServerTagSP;
            }
            set
            {
                _OPCServerTagSP = value;
            }
        }
        public string OPCServerTagPV
        {
            get
            {
                return _OPCServerTagPV;
            }
            set
            {
                _OPCServerTagPV = value;
            }
        }
        /// <summary>
        /// The property is spelled OUT while its field is _OPCServerTagOut, and MODE and UNITS
        /// below follow the same pattern. Any case-sensitive name mapping must use the property
        /// spelling.
        /// </summary>
        public string OPCServerTagOUT
        {
            get
            {
                return _OPCServerTagOut;
            }
            set
            {
                _OPCServerTagOut = value;
            }
        }
        public string OPCServerTagMODE
        {
            get
            {
                return _OPCServerTagMode;
            }
            set
            {
                _OPCServerTagMode = value;
            }
        }
        public string OPCServerTagUNITS
        {
            get
            {
                return _OPCServerTagUnits;
            }
            set
            {
                _OPCServerTagUnits = value;
            }
        }

        /// <summary>
        /// Non-nullable, unlike EquipmentID, so a loop always reports some recipe ID, which is 0
        /// when unset.
        /// </summary>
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
        /// <summary>
        /// Named InActive while the field is _Inactive; reads false until set.
        /// </summary>
        public bool InActive
        {
            get
            {
                return _Inactive;
            }
            set
            {
                _Inactive = value;
            }
        }
        /// <summary>
        /// Auto-properties with no named field. Both read false until set and are independent of
        /// InActive.
        /// </summary>
        public bool LoopShutdownable { get; set; }
        public bool LoopShutdown { get; set; }

        public string OPCServerTagProp
        {
            get
            {
                return _OPCServerTagProp;
            }
            set
            {
                _OPCServerTagProp = value;
            }
        }

        public string OPCServerTagIntegral
        {
            get
            {
                return _OPCServerTagIntegral;
            }
            set
            {
                _OPCServerTagIntegral = value;
            }
        }

        /// <summary>
        /// Begins with Opc in mixed case, while its field and sibling properties use OPC, so a
        /// case-sensitive lookup of OPCServerTagDerivative will not match this property.
        /// </summary>
        public string OpcServerTagDerivative
        {
            get
            {
                return _OPCServerTagDerivative;
            }
            set
            {
                _OPCServerTagDerivative = value;
            }
        }

        public string OPCServerTagDeadBand
        {
            get
            {
                return _OPCServerTagDeadBand;
            }
            set
            {
                _OPCServerTagDeadBand = value;
            }
        }
        public string OPCServerTagControlMode
        {
            get
            {
                return _OPCServerTagControlMode;
            }
            set
            {
                _OPCServerTagControlMode = value;
            }
        }

        public string OPCServerTagTotalizer
        {
            get
            {
                return _OPCServerTagTotalizer;
            }
            set
            {
                _OPCServerTagTotalizer = value;
            }
        }

        public string OPCServerTagSPL
        {
            get
            {
                return _OPCServerTagSPL;
            }
            set
            {
                _OPCServerTagSPL = value;
            }
        }

        public string OPCServerTagSPH
        {
            get
            {
                return _OPCServerTagSPH;
            }
            set
            {
                _OPCServerTagSPH = value;
            }
        }

        public string Unused1
        {
            get
            {
                return _Unused1;
            }
            set
            {
                _Unused1 = value;
            }
        }

        public string Unused2
        {
            get
            {
                return _Unused2;
            }
            set
            {
                _Unused2 = value;
            }
        }
        public string Unused3
        {
            get
            {
                return _Unused3;
            }
            set
            {
                _Unused3 = value;
            }
        }
        public string Unused4
        {
            get
            {
                return _Unused4;
            }
            set
            {
                _Unused4 = value;
            }
        }
        public string Unused5
        {
            get
            {
                return _Unused5;
            }
            set
            {
                _Unused5 = value;
            }
        }


    }
}
