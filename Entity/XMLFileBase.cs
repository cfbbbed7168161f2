/*
 * Records one file by an integer ID, a save path, a status byte and a type string. The
 * parameterless constructor leaves FileID and Status at 0 and both strings null, and no member
 * checks the values assigned.
 */
using System;

namespace Entity
{
    public class XMLFileBase
    {
        private int FFileID;
        public int FileID
        {
            get { return FFileID; }
            set { FFileID = value; }
        }
        private string FSavePath;

        public string SavePath
        {
            get { return FSavePath; }
            set { FSavePath = value; }
        }
        private byte FStatus;

        public byte Status
        {
            get { return FStatus; }
            set { FStatus = value; }
        }
        private string FType;

        public string Type
        {
            get { return FType; }
            set { FType = value; }
        }

        public XMLFileBase()
        {
        }
    }
}
