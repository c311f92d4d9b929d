/*
 * Works out the licence state for the Main template. checkExpired returns 0 to show only the
 * expiry notice, 1 to enable the scheduler, and 2 to enable it with the notice.
 */
using System;






namespace DrameTec.Scheduler

{
    class EmbededResource { }

 

    class ExpireManager

    {

        private bool FullVersion = true;

        private DateTime validStartDate = new DateTime(2008, 9, 30);

        private DateTime notifyLicenseDate = new DateTime(2009, 1, 30);

        private DateTime disableControlDate = new DateTime(2009, 2, 28);



        /// <summary>
        /// While FullVersion is true this always returns 1. Otherwise the current time is compared
        /// with the three date fields in order, and the first matching range picks the code.
        /// </summary>
        public int checkExpired()

        {

            if (FullVersion)

                return 1;



            else if (DateTime.Compare(DateTime.Now, validStartDate) < 0)

               return 0;



            else if (DateTime.Compare(DateTime.Now, notifyLicenseDate) < 0)

               return 1;



            else if (DateTime.Compare(DateTime.Now, disableControlDate) <= 0)

              return 2;



            return 0;

        }

    }

}
