/*
 * Reads three event log settings from appSettings once, in the static constructor, and exposes
 * them as read-only static properties.
 */
using System;

namespace RaltaZo
{
	/// <summary>
	/// Summary description for Config.
	/// </summary>
	public class Config
	{
		static private string mEventLogName;
		static private string mEventLogFileName;
		static private short mEventLogLevel;
		static Config()
		{
			mEventLogName = System.Configuration.ConfigurationSettings.AppSettings.Get("WebEventLogName");
			mEventLogFileName = System.Configuration.ConfigurationSettings.AppSettings.Get("WebEventLogFilename");
			// A missing key yields null, which Convert.ToInt16 turns into 0. A non-numeric or
			// out-of-range value throws instead, so the first use of Config fails.
			mEventLogLevel = Convert.ToInt16(System.Configuration.ConfigurationSettings.AppSettings.Get("WebEventLogLevel"));
		}

		static public string EventLogName
		{
			get{return mEventLogName;}
		}
		static public string EventLogFileName
		{
			get{return mEventLogFileName;}
		}
		static public short EventLogLevel
		{
			get{return mEventLogLevel;}
		}
	}
}
