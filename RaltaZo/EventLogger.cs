using System;

namespace RaltaZo
{
	/// <summary>
	/// Summary description for EventLogger.
	/// </summary>
	public class EventLogger
	{
		static private System.Diagnostics.EventLog mEventLog;
		static EventLogger()
		{
			// The log is opened once per application domain, with arguments taken from Config in
			// order log name, local machine ".", source.
			mEventLog = new System.Diagnostics.EventLog(Config.EventLogFileName, ".", Config.EventLogName);
		}

		static public void LogException(Exception e)
		{
			// Exceptions are always written, with no level check.
			string Message = "" + 
				"Application: " + e.Source + "\r\n" +
				"Message: " + e.Message + "\r\n";
			// Under Mono the ThreadAbortException of Response.Redirect has no TargetSite. StackTrace
			// is read without a null check, so this expects an exception that was actually thrown.
			if(e.TargetSite != null && e.TargetSite.Name.Length > 0)
				Message = Message +
					"Thrown by: " + e.TargetSite.DeclaringType.Name + "." + e.TargetSite.Name + "\r\n";
			if(e.StackTrace.Length > 0)
				Message = Message +
					"StackTrace: " + e.StackTrace + "\r\n";

			mEventLog.WriteEntry(Message, System.Diagnostics.EventLogEntryType.Error, (short)EventId.Exception);
		}

		/// <summary>
		/// Compares SupportLevel (5000), not Error (1000), against the configured level; with level
		/// 4000 this is written, with 6000 it is not.
		/// </summary>
		static public void LogError(string Message)
		{
			// Only log errors if level is OK!
			if( (short)EventId.SupportLevel >= Config.EventLogLevel)
				mEventLog.WriteEntry(Message, System.Diagnostics.EventLogEntryType.Error, (short)EventId.Error);

		}
		/// <summary>
		/// An entry is written when the id is at least the configured level; for example level 3000
		/// keeps Warning (3000) and drops Error (1000).
		/// </summary>
		static public void LogError(string Message, EventId id)
		{
			// Only log errors if level is OK!
			if( (short)id >= Config.EventLogLevel)
				mEventLog.WriteEntry(Message, System.Diagnostics.EventLogEntryType.Error,(short)id);

		}

		static public void LogWarning(string Message)
		{
			// Only log errors if level is OK!
			if( (short)EventId.Warning >= Config.EventLogLevel)
			mEventLog.WriteEntry(Message, System.Diagnostics.EventLogEntryType.Warning, (short)EventId.Warning);
		}

		static public void LogWarning(string Message, EventId id)
		{
			// Only log errors if level is OK!
			if( (short)id >= Config.EventLogLevel)
				mEventLog.WriteEntry(Message, System.Diagnostics.EventLogEntryType.Warning, (short)id);
		}


		static public void LogInformation(string Message)
		{
			// Only log errors if level is OK!
			if( (short)EventId.Information >= Config.EventLogLevel)
				mEventLog.WriteEntry(Message, System.Diagnostics.EventLogEntryType.Information, (short)EventId.Information);
		}
		static public void LogInformation(string Message, EventId id)
		{
			// Only log errors if level is OK!
			if( (short)id >= Config.EventLogLevel)
				mEventLog.WriteEntry(Message, System.Diagnostics.EventLogEntryType.Information, (short)id);
		}
	}

	/// <summary>
	/// EventId . Parameter for eventlog to indicate eventtype and severity.
	/// </summary>
	public enum EventId
	{
		/// <summary>
		/// Debug, ClientError and Activity are all 0, so they pass only when the configured level
		/// is 0 or below.
		/// </summary>
		Debug			= 0,
		Exception		= 9999,
		ClientError		= 0,
		Activity		= 0,
		/// <summary>
		/// Information and SupportLevel share 5000 and behave the same in every level check.
		/// </summary>
		Information		= 5000,
		Error			= 1000,
		Warning			= 3000,
		OperatorLevel	= 4000,
		SupportLevel	= 5000,
		
	}
}
