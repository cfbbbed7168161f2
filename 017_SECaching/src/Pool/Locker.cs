using System;
using System.Collections.Generic;
namespace SECaching.Pool
{
    public class Locker
    {
        //线程锁存放
        public static Dictionary<string, Object> LockerOjbect = GetDefaultLocker();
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
            lock (LockerOjbect)
            {
                if (LockerOjbect.ContainsKey(Type + Name))
                    return LockerOjbect[Type + Name];

                LockerOjbect.Add(Type + Name, new object());
                return LockerOjbect[Type + Name];
            }
        }
        /// <summary>
        /// After removal, the next GetLocker call creates a new lock object.
        /// </summary>
        public static void RemoveLocker(string Type, string Name)
        {
            lock (LockerOjbect)
            {
                if (LockerOjbect.ContainsKey(Type + Name))
                    LockerOjbect.Remove(Type + Name);
            }
        }
        
    }
}
