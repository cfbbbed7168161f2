using System;
using System.Collections.Generic;
namespace SECaching.Pool
{
    public class Locker
    {
        //线程锁存放
        public static Dictionary<string, Object> LockerObject = GetDefaultLocker();
        private static Dictionary<string, Object> GetDefaultLocker()
        {
            Dictionary<string, Object> objs = new Dictionary<string, Object>();
          
            return objs;
        }
        /// <summary>
        /// Returns the lock object for the key Type + Name, creating it on first use.
        /// ParsingResultCache keeps its "Result" keys in the same dictionary. The dictionary is
        /// read and written only under its own lock, since several threads add keys at once.
        /// </summary>
        public static Object GetLocker(string Type,string Name)
        {
            lock (LockerObject)
            {
                if (LockerObject.ContainsKey(Type + Name))
                    return LockerObject[Type + Name];

                LockerObject.Add(Type + Name, new object());
                return LockerObject[Type + Name];
            }
        }
        /// <summary>
        /// After removal, the next GetLocker call creates a new lock object.
        /// </summary>
        public static void RemoveLocker(string Type, string Name)
        {
            lock (LockerObject)
            {
                if (LockerObject.ContainsKey(Type + Name))
                    LockerObject.Remove(Type + Name);
            }
        }
        
    }
}
