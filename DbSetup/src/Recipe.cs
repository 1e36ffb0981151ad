/*
 * Holds one recipe's ID, name, description, owner, a used-in-batch flag, a timestamp and a folder
 * ID, all stored as given.
 */
using System;

namespace DbSetup
{
    public class Recipe
    {
        private decimal _RecipeID;
        private string _RecipeName;
        private string _Description;
        /// <summary>
        /// A stored flag, not a derived one. Setting it looks at no batch, so it reflects only what
        /// a caller last assigned.
        /// </summary>
        private bool _UsedInBatch;
        private string _Owner;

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

        public string RecipeName
        {
            get
            {
                return _RecipeName;
            }
            set
            {
                _RecipeName = value;
            }
        }

        public string Description
        {
            get
            {
                return _Description;
            }
            set
            {
                _Description = value;
            }
        }

        public bool UsedInBatch
        {
            get
            {
                return _UsedInBatch;
            }
            set
            {
                _UsedInBatch = value;
            }
        }

        public string Owner
        {
            get
            {
                return _Owner;
            }
            set
            {
                _Owner = value;
            }
        }

        /// <summary>
        /// Auto-properties; DateTime reads DateTime.MinValue and FolderID reads 0 until set.
        /// </summary>
        public DateTime DateTime { get; set; }
        public decimal FolderID { get; set; }
    }
}
