/*
 * Holds shared static settings: a version string, an expiration date and a trial flag.
 */
using System;
namespace DrameTec.Show
{
    internal class Constants
    {
        public Constants()
        {
        }
        public static string myVersion = "1.4.0";        
		public static System.DateTime expirationDate = new System.DateTime(2007, 04, 03); 
		public static bool isTrial = false ;
    }
}
