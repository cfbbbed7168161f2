/*
 * Describes one catalog node that links to its parent by ParentID and records its own Depth, plus
 * free-text Description and OrderBy values.
 */
using System;

namespace Entity.AutoMatch
{
    [Serializable]
    public class CatalogBase
    {
        private string FName;
        private string FID; 
        private string FParentID;
        /// <summary>
        /// Depth is stored as given and never computed from the ParentID chain, so keeping it
        /// consistent with the tree is up to whoever builds the node.
        /// </summary>
        private int FDepth;
        private string FDescription;
        private string FOrderBy;

        public string OrderBy
        {
            get { return FOrderBy; }
            set { FOrderBy = value; }
        }

        public string Description
        {
            get { return FDescription; }
            set { FDescription = value; }
        }

        public string Name
        {
            get { return FName; }
            set { FName = value; }
        }

        public string ID
        {
            get { return FID; }
            set { FID = value; }
        }

        /// <summary>
        /// Sets name, ID, depth and parent only; Description and OrderBy stay null until assigned
        /// through their properties.
        /// </summary>
        public CatalogBase(string Name, string ID, int Depth, string ParentID)
        {
            FName = Name;
            FID = ID;
            FDepth = Depth;
            FParentID = ParentID;
        }

        public CatalogBase()
        {
        }

        public string ParentID
        {
            get
            {
                return FParentID;
            }
            set
            {
                FParentID = value;
            }
        }

        public int Depth
        {
            get
            {
                return FDepth;
            }
            set
            {
                FDepth = value;
            }
        }
    }
}
