/*
 * Argument objects for scheduler notifications about events and categories, in before/after pairs
 * for update, create and delete. Each "Before" object carries the affected data plus a cancel flag
 * that starts false. Each matching after-object carries the data plus a success flag. Outside code
 * can read that flag, but only code inside the assembly can set it, through its internal setter.
 */
namespace DrameTec.Scheduler

{
    // Update

    public class SchedulerBeforeUpdateEventArg

    {

        public Event OriginalEvent;

        public Event UpdatedEvent;

        /// <summary>
        /// Starts false. A handler sets it to true to ask that the update be cancelled.
        /// </summary>
        public bool UpdateEventCancel = false;

    }



    public class SchedulerUpdateEventArg

    {

        public Event UpdatedEvent;



        /// <summary>
        /// Backing field for the read-only UpdateSucceed. It stays false until internal code calls
        /// setUpdateSucceed, so anything that reads it before then sees false.
        /// </summary>
        private bool updateSucceed = false;

        public bool UpdateSucceed

        {

            get { return updateSucceed; }

        }

        internal void setUpdateSucceed(bool succeed)

        {

            updateSucceed = succeed;

        }

    }



    // Create

    public class SchedulerBeforeCreateEventArg

    {

        public Event CreatedEvent;

        /// <summary>
        /// Same pattern as UpdateEventCancel: false by default, and set by a handler to ask that
        /// the creation be cancelled.
        /// </summary>
        public bool CreateEventCancel = false;

    }



    public class SchedulerCreateEventArg

    {

        public Event CreatedEvent;

        private bool createSucceed = false;



        public bool CreateSucceed

        {

            get { return createSucceed; }

        }

        internal void setCreateSucceed(bool succeed)

        {

            createSucceed = succeed;

        }

    }



    // Delete

    public class SchedulerBeforeDeleteEventArg

    {

        public Event DeletedEvent;

        public bool DeleteEventCancel = false;

    }



    public class SchedulerDeleteEventArg

    {

        public Event DeletedEvent;



        private bool deleteSucceed = false;



        public bool DeleteSucceed

        {

            get { return deleteSucceed; }

        }

        internal void setDeleteSucceed(bool succeed)

        {

            deleteSucceed = succeed;

        }

    }



    public class SchedulerBeforeUpdateCategoriesArg

    {

        /// <summary>
        /// The categories as they stood before the change. UpdatedCategories holds the replacement
        /// set. Both are whole arrays rather than single items.
        /// </summary>
        public Category[] OriginalCategories;

        public Category[] UpdatedCategories;

        public bool UpdateCategoriesCancel = false;

    }



    public class SchedulerUpdateCategoriesArg

    {

        public Category[] UpdatedCategories;

        private bool updateSucceed = false;



        public bool UpdateSucceed

        {

            get { return updateSucceed; }

        }

        internal void setUpdateSucceed(bool succeed)

        {

            updateSucceed = succeed;

        }

    }



    public class SchedulerBeforeCreateCategoryArg

    {

        public Category CreatedCategory;

        public bool CreateCategoryCancel = false;

    }



    public class SchedulerCreateCategoryArg

    {

        public Category CreatedCategory;

        private bool createSucceed = false;



        public bool CreateSucceed

        {

            get { return createSucceed; }

        }

        internal void setCreateSucceed(bool succeed)

        {

            createSucceed = succeed;

        }

    }



    public class SchedulerBeforeDeleteCategoryArg

    {

        public Category DeletedCategory;

        public bool DeleteCategoryCancel = false;

    }



    public class SchedulerDeleteCategoryArg

    {

        public Category DeletedCategory;

        private bool deleteSucceed = false;



        public bool DeleteSucceed

        {

            get { return deleteSucceed; }

        }

        internal void setDeleteSucceed(bool succeed)

        {

            deleteSucceed = succeed;

        }

    }



}
