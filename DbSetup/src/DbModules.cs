/*
 * Declares two plain data holders with auto-properties and no behaviour: Folder, carrying a
 * decimal ID, name, description, parent ID and batch flag, and GlobalVariables, one record of
 * sixteen nullable numeric slots alongside a decimal RecordID.
 */
using System;

using System.Data.SqlClient;
using System.Windows.Forms;


namespace DbSetup
{
    public class Folder
    {
        public decimal FolderID { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        /// <summary>
        /// ParentFolderID is a non-nullable decimal, so a Folder whose parent was never assigned
        /// reads as 0 rather than null.
        /// </summary>
        public decimal ParentFolderID { get; set; }
        public bool IsBatch { get; set; }
    }

    public class GlobalVariables
    {
        public decimal RecordID { get; set; }
        /// <summary>
        /// Single and float name the same System.Single type, so all sixteen Global properties
        /// share one type, and each can hold null as well as a number.
        /// </summary>
        public Single? Global1 { get; set; }
        public float? Global2 { get; set; }
        public float? Global3 { get; set; }
        public float? Global4 { get; set; }
        public Single? Global5 { get; set; }
        public float? Global6 { get; set; }
        public float? Global7 { get; set; }
        public float? Global8 { get; set; }
        public Single? Global9 { get; set; }
        public float? Global10 { get; set; }
        public float? Global11 { get; set; }
        public float? Global12 { get; set; }
        public Single? Global13 { get; set; }
        public float? Global14 { get; set; }
        public float? Global15 { get; set; }
        public float? Global16 { get; set; }

    }
}
