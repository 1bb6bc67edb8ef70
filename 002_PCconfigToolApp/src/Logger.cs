using System;
using System.IO;
using System.Reflection;
using PInvokeLayer;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;

namespace PCconfigToolApp
{
	/// <summary>
	/// Writes timestamped diagnostic entries to one text file per month; the static constructor
	/// creates the log folder on first use.
	/// </summary>
	public static class Logger
	{
		#region Variables

		private static Version currentVersion;

		private static int currentProcessId;

		#endregion

		#region Constructor

		static Logger()
		{
			//Get the current version of the Visual programmer application
			currentVersion = Assembly.GetExecutingAssembly().GetName().Version;
			// Captured once, so every entry from this process carries the same id and version.
			currentProcessId = Process.GetCurrentProcess().Id;
			// Mono maps no drive letter: there the logs go to the user's local application data.
			string logFileDirectory = Path.DirectorySeparatorChar == '\\' ? @"C:\VisualProgrammer Logs" :
				Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "VisualProgrammer Logs");
			if (!Directory.Exists(logFileDirectory))
				Directory.CreateDirectory(logFileDirectory);
			LogFileBasePath = logFileDirectory;
		}

		#endregion

		#region Properties

		/// <summary>
		/// Gets and sets the base file path of where the .txt log files will be written to.
		/// </summary>
		public static string LogFileBasePath { get; set; }

		#endregion

		#region Methods

		/// <summary>
		/// Writes the specified message to the log file that pertains to the current month/year. (e.g, 5-2012-Log.txt)
		/// If the log file does not already exist, it will create one. In addition, this method ensures that any log file that 
		/// is two months old or older will get deleted.
		/// </summary>
		public static void LogMessage(string message)
		{
			//Get the full path to the current log file
			string fullPath = GetCurrentLogPath();

			//Create the log file if it doesn't yet exist.
			if (!File.Exists(fullPath))
			{
				//Purge data each time we create a log file
				PurgeData();
				// Creates and closes an empty file at once, so the purge runs only when the
				// month's file is first made.
				using (FileStream fs = File.Create(fullPath)) { }
			}

			//Log the error to the log file.
			StreamWriter writer = null;
			try
			{
				// Opens in append mode, so each call adds to the file instead of overwriting it.
				writer = new StreamWriter(fullPath, true);
				PInvokeAPI.SYSTEMTIME localTime = GetCurrentTime();
				DateTime currentTime = new DateTime(localTime.WYear, localTime.WMonth, localTime.WDay, localTime.WHour, localTime.WMinute, localTime.WSecond);
				writer.Write(currentTime + " - Version: " + currentVersion + " - Process Id: " + currentProcessId);
				writer.Write(Environment.NewLine);
				writer.Write(message);
				writer.Write(Environment.NewLine);
				writer.Write(Environment.NewLine);
				writer.Write(Environment.NewLine);
			}
			catch (IOException) { }
			finally
			{
				if (writer != null)
					writer.Close();
			}
		}

		/// <summary>
		/// Returns the full path to the current log file.
		/// </summary>
		public static string GetCurrentLogPath()
		{
			PInvokeAPI.SYSTEMTIME localTime = GetCurrentTime();
			string fileName = localTime.WMonth + "-" + localTime.WYear + "-Log.txt";
			string fullPath = Path.Combine(LogFileBasePath, fileName);
			return fullPath;
		}

		/// <summary>
		/// The local-time call fills the fields; if the native library is missing, the clock is
		/// read again per field and seconds stay zero.
		/// </summary>
		public static PInvokeAPI.SYSTEMTIME GetCurrentTime()
		{
			PInvokeAPI.SYSTEMTIME localTime = new PInvokeAPI.SYSTEMTIME();
			try
			{
				PInvokeAPI.GetLocalTime(ref localTime);
			}
			catch (DllNotFoundException)
			{
				localTime.WYear = (ushort)DateTime.Now.Year;
				localTime.WMonth = (ushort)DateTime.Now.Month;
				localTime.WDay = (ushort)DateTime.Now.Day;
				localTime.WHour = (ushort)DateTime.Now.Hour;
				localTime.WMinute = (ushort)DateTime.Now.Minute;
			}
			return localTime;
		}

		/// <summary>
		/// Deletes any log file that is two months old or older.
		/// </summary>
		public static void PurgeData()
		{
			//Iterate through all the log files in the base log file directory
			foreach (string filePath in GetLogFilePaths())
			{
				//Make sure it's a log file
				if (filePath.EndsWith("-Log.txt"))
				{
					// Keeps only the file name, then drops "-Log.txt", so "5-2012-Log.txt" yields
					// "5-2012".
					string monthYearString = Path.GetFileName(filePath);
					monthYearString = monthYearString.Substring(0, monthYearString.LastIndexOf("-"));

					// Parses "5-2012" as month then year, whatever the current culture; names that do not parse are skipped.
					DateTime monthYearToDelete;
					if (!DateTime.TryParseExact(monthYearString, "M-yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, out monthYearToDelete))
						continue;
					PInvokeAPI.SYSTEMTIME localTime = GetCurrentTime();
					DateTime currentTime = new DateTime(localTime.WYear, localTime.WMonth, localTime.WDay, localTime.WHour, localTime.WMinute, localTime.WSecond);

					//Subtract two months from the current time
					DateTime comparisionTime = currentTime.AddMonths(-2);

					//If the comparison time is greater than the current log file's date, delete this log file
					if (monthYearToDelete <= comparisionTime)
						File.Delete(filePath);
				}
			}
		}

		/// <summary>
		/// Returns a <see cref="List{T}"/> that contains all the full paths for the log files.
		/// </summary>
		public static List<string> GetLogFilePaths()
		{
			List<string> retVal = new List<string>();

			//Get all names of the files in the local directory
			string[] fileNames = Directory.GetFiles(LogFileBasePath);

			//Iterate through all files and return only the file paths for log files
			foreach (string filePath in fileNames)
			{
				// Only names ending in "-Log.txt" count, so other files in the folder are left
				// alone.
				if (filePath.EndsWith("-Log.txt"))
					retVal.Add(filePath);
			}

			return retVal;
		}

		#endregion
	}
}
