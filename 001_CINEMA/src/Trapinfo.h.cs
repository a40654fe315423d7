using System;

namespace CINEMA
{
    /// <summary>
    /// System method codes are grouped by high nibble: 0x3x compact, 0x4x backup, 0x5x log, 0x8x
    /// queries and actions. A new code should go in its group's range.
    /// </summary>
    public class _SYSTEM_METHODES
    {
        /// <summary>
        /// All codes in this class carry the note that only the server uses them.
        /// </summary>
        public const Int32  M_SYS_SERVER_STOP		        = 0x10;	// /* used by server only          */
        public const Int32  M_SYS_SCHEDULER_COMPACT_ALIAS   = 0x30;	// /* used by server only          */
        public const Int32  M_SYS_COMPACT_ALIAS		        = 0x31;	// /* used by server only          */
        public const Int32  M_SYS_COMPACT_CONNECTION        = 0x32;	// /* used by server only          */
        public const Int32  M_SYS_SCHEDULER_BACKUP_ALIAS    = 0x40;	// /* used by server only          */
        public const Int32  M_SYS_BACKUP_ALIAS		        = 0x41;	// /* used by server only          */
        public const Int32  M_SYS_BACKUP_CONNECTION         = 0x42;	// /* used by server only          */
        public const Int32  M_SYS_LOG_CLEAR			        = 0x50;	// /* used by server only          */
        public const Int32  M_SYS_UPDATE_LOG_DATA	        = 0x51;	// /* used by server only          */
        public const Int32  M_SYS_PREPAREDB			        = 0x60;	// /* used by server only          */
        public const Int32  M_SYS_REINSTALL			        = 0x70;	// /* used by server only          */
        public const Int32  M_SYS_GET_SYSTEM_ID		        = 0x80;	// /* used by server only		    */
        public const Int32  M_SYS_GET_DB_ID			        = 0x84;	// /* used by server only          */
        public const Int32  M_SYS_GET_DB_CNN		        = 0x85;	// /* used by server only          */
        public const Int32  M_SYS_EXECUTE			        = 0x86;	// /* used by server only          */
        public const Int32  M_SYS_GET_DB_TYPE		        = 0x87;	// /* used by server only          */
        public const Int32  M_SYS_DUMP_NMAPX		        = 0x88;	// /* used by server only          */
        public const Int32  M_SYS_START_REPLICATION_SRV     = 0x89; // /* used by server only          */
        public const Int32  M_SYS_GET_SYSTEM_LOCATION       = 0x8A;	// /* used by server only          */
        public const Int32  M_SYS_GET_DB_LOCATION	        = 0x8B;	// /* used by server only          */
        public const Int32  M_SYS_GET_DB_SPACE_INFO         = 0x8C;	// /* used by server only          */
        public const Int32  M_SYS_SEND_EVENT		        = 0x8D;	// /* used by server only          */
    }

    /// <summary>
    /// These codes reuse 0x10 to 0x30, which also appear in _SYSTEM_METHODES, so a bare number does
    /// not say which table it belongs to.
    /// </summary>
    public class _PARENT_PROGRESS_METHODES
    {
        public const Int32 M_PP_SUBPOSCHANGED			= 0x10;
        public const Int32 M_PP_STATECHANGED			= 0x20;
        public const Int32 M_PP_SEND_ERROR				= 0x30;
    }

    /// <summary>
    /// Server method codes run without gaps from 0x0A to 0x23. 0x10 and 0x11 here also overlap
    /// _SYSTEM_METHODES.
    /// </summary>
    public class __ServerMethodes
    {
        public const Int32 M_GET_WC					    = 0x0A;
        public const Int32 M_GET_PWC				    = 0x0B;
        public const Int32 M_SET_O					    = 0x0C;
        public const Int32 M_SET_LC					    = 0x0D;
        public const Int32 M_SET_OC					    = 0x0E;
        public const Int32 M_DEL_L					    = 0x0F;
        public const Int32 M_DEL_O					    = 0x10;
        public const Int32 M_DEL_OC				        = 0x11;
        public const Int32 M_CREATE_O  				    = 0x12;
        public const Int32 M_CREATE_L				    = 0x13;
        public const Int32 M_TOUCH					    = 0x14;
        public const Int32 M_VERSION                    = 0x15;	// used by MIB-Browser
		// --- methodes for synchronisation
        public const Int32 M_SET_NOTIFICATIONCLIENT	    = 0x16;
        /// <summary>
        /// The notification and sync codes 0x16 to 0x21 form one block that follows the existing
        /// comment.
        /// </summary>
        public const Int32 M_RESET_NOTIFICATIONCLIENT   = 0x17;
        public const Int32 M_REM_NOTIFICATIONCLIENT     = 0x18;
        public const Int32 M_NOTIFY_INIT                = 0x19;
        public const Int32 M_NOTIFY_CHANGE              = 0x1A;
        public const Int32 M_NOTIFY_REMOVE              = 0x1B;
        public const Int32 M_NOTIFY_ADD                 = 0x1C;
        public const Int32 M_NOTIFY_ERROR               = 0x1D;
        public const Int32 M_PING					    = 0x1E;
        public const Int32 M_ADD_CLIENT				    = 0x1F;
        public const Int32 M_SYNC_NOTIFICATIONCLIENT    = 0x20;
        public const Int32 M_SYNC                       = 0x21;
        public const Int32 M_COPY                       = 0x22;
        public const Int32 M_EXEC                       = 0x23;
    }
}
