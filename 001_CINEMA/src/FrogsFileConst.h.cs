/*
 * Holds a few Int32 codes for database server tasks, default schedules and default tasks. The
 * default codes are negative, so none of them equals a DST_ code.
 */
using System;

namespace CINEMA
{

	public class DatabaseServerTasks			// within tTaskID
	{
		public const Int32 DST_BACKUP			= 1;
		public const Int32 DST_COMPACT			= 2;
	}

	public class DefSchedules
	{
		public const Int32 DEFSCHED_MINUTE		= -2;
		public const Int32 DEFSCHED_DAY			= -5;
	}

	public class DefTasks
	{
		public const Int32 DEFTASK_ASMONITOR	= -1;
		public const Int32 DEFTASK_ASBACKUP		= -2;
		public const Int32 DEFTASK_DBBACKUP		= -3;
		public const Int32 DEFTASK_DBCOMPACT	= -4;
	}

}
