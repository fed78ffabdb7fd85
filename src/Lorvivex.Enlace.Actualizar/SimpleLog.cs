/*
 * Static logger that appends timestamped lines to one file per process per day under the roaming
 * AppData folder. The static constructor sets the path and deletes .log files older than seven
 * days. Each Log call creates missing folders, tags the line with the calling type and method, and
 * swallows any failure so that logging never throws.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Reflection;

namespace Lorvivex.Enlace.Actualizar
{
	internal class SimpleLog
	{

		/// <summary>
		/// Set by the static constructor; the LogFilePath setter can redirect later writes, and
		/// LogDirectoryPath is derived from it.
		/// </summary>
		private static string _logFilePath;

		public SimpleLog()
		{
		}

		static SimpleLog()
		{
			SimpleLog._logFilePath = string.Empty;
			Process currentProcess = Process.GetCurrentProcess();
			// The file name is the process name plus today's date as yyyyMMdd plus ".log", so each
			// process gets a new file every day.
			SimpleLog._logFilePath = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex\\QuameTra\\Log"), string.Concat(currentProcess.ProcessName, ".", DateAndTime.Today.ToString("yyyyMMdd"), ".log"));
			// Cleanup runs once per process at type initialization. If the folder does not exist
			// yet, GetFiles throws and the catch ignores it.
			SimpleLog.LimpiarLogsAntiguos(7);
		}

		private static void LimpiarLogsAntiguos(int limiteDiasAntiguedad)
		{
			try
			{
				string[] files = Directory.GetFiles(SimpleLog.LogDirectoryPath, "*.log");
				for (int i = 0; i < files.Length; i = checked(i + 1))
				{
					string filePath = files[i];
					FileInfo fileInfo = new FileInfo(filePath);
					// The comparison uses Today (midnight), not Now. A file last written at noon
					// eight days ago gives 7.5 days and is deleted; any file written seven days
					// ago gives less than 7 and is kept.
					if (DateAndTime.Today.Subtract(fileInfo.LastWriteTime).TotalDays > limiteDiasAntiguedad)
					{
						File.Delete(filePath);
					}
				}
			}
			catch (Exception exception1)
			{
				ProjectData.SetProjectError(exception1);
				ProjectData.ClearProjectError();
			}
		}

		public static string LogDirectoryPath
		{
			get
			{
				return Path.GetDirectoryName(SimpleLog._logFilePath);
			}
		}

		public static string LogFilePath
		{
			get
			{
				return SimpleLog._logFilePath;
			}
			set
			{
				SimpleLog._logFilePath = value;
			}
		}

		/// <summary>
		/// Walks upward, pushing each missing folder, until it finds an existing parent. It then
		/// creates folders downward, popping them one at a time.
		/// </summary>
		private static void CreateDirectoryBubble(string strDirPath)
		{
			if (!Directory.Exists(strDirPath))
			{
				Stack<string> dirStack = new Stack<string>();
				while (true)
				{
					string directoryName = Path.GetDirectoryName(strDirPath);
					if (!Directory.Exists(directoryName))
					{
						dirStack.Push(strDirPath);
						strDirPath = directoryName;
					}
					else
					{
						Directory.CreateDirectory(strDirPath);
						if (dirStack.Count == 0)
						{
							break;
						}
						strDirPath = dirStack.Pop();
					}
				}
			}
		}

		/// <summary>
		/// Writes two entries, the message and then the full exception text. Both headers name
		/// SimpleLog.Log, because frame 1 here is this method, not its caller.
		/// </summary>
		public static void Log(Exception ex)
		{
			SimpleLog.Log(ex.Message);
			SimpleLog.Log(ex.ToString());
		}

		public static void Log(string strMensaje)
		{
			try
			{
				// Frame 0 is Log itself, so frame 1 is the method that called Log.
				MethodBase method = (new StackTrace()).GetFrames()[1].GetMethod();
				string header = string.Concat("[", Conversions.ToString(DateAndTime.Now), "]");
				header = string.Concat(header, "[", method.DeclaringType.Name, ".", method.Name, "]");
				string directoryName = Path.GetDirectoryName(SimpleLog._logFilePath);
				if (!Directory.Exists(directoryName))
				{
					SimpleLog.CreateDirectoryBubble(directoryName);
				}
				StreamWriter streamWriter = null;
				if (!File.Exists(SimpleLog._logFilePath))
				{
					streamWriter = new StreamWriter(SimpleLog._logFilePath);
				}
				else
				{
					streamWriter = File.AppendText(SimpleLog._logFilePath);
				}
				streamWriter.WriteLine(string.Concat(header, " ", strMensaje));
				// The writer is closed after each line, so the file is not held open between
				// calls.
				streamWriter.Close();
			}
			catch (Exception exception1)
			{
				ProjectData.SetProjectError(exception1);
				ProjectData.ClearProjectError();
			}
		}
	}
}
