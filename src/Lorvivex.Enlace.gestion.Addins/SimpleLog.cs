/*
 * A static file logger. The static constructor picks a per-process, per-day file under the user's
 * application data folder and deletes .log files there older than seven days. Log appends one line
 * stamped with the time and the calling method, creating missing folders first. Errors are
 * swallowed. Reassigning LogFilePath redirects later writes, but cleanup ran once against the
 * first folder.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Reflection;

namespace Lorvivex.Enlace.gestion.Addins
{
	internal class SimpleLog
	{
		private static string _logFilePath;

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

		static SimpleLog()
		{
			SimpleLog._logFilePath = string.Empty;
			Process currentProcess = Process.GetCurrentProcess();
			// The name follows ProcessName.yyyyMMdd.log and is fixed at type initialization, so a
			// process running past midnight keeps its first day's file.
			SimpleLog._logFilePath = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex\\QuameTra\\Log"), currentProcess.ProcessName + "." + DateTime.Today.ToString("yyyyMMdd") + ".log");
			SimpleLog.LimpiarLogsAntiguos(7);
		}

		private static void LimpiarLogsAntiguos(int limiteDiasAntiguedad)
		{
			try
			{
				// If the folder does not exist yet this throws and nothing is deleted; a file that
				// cannot be deleted also ends the loop early.
				string[] files = Directory.GetFiles(SimpleLog.LogDirectoryPath, "*.log");
				checked
				{
					for (int index = 0; index < files.Length; index++)
					{
						string filePath = files[index];
						FileInfo fileInfo = new FileInfo(filePath);
						// Measured from today's midnight: with a limit of 7, a file last written
						// at noon seven days ago gives 6.5 and stays, while one from eight days
						// ago gives 7.5 and is deleted.
						if (DateTime.Today.Subtract(fileInfo.LastWriteTime).TotalDays > (double)limiteDiasAntiguedad)
						{
							File.Delete(filePath);
						}
					}
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				ProjectData.ClearProjectError();
			}
		}

		public static void Log(Exception ex)
		{
			SimpleLog.Log(ex.Message);
			SimpleLog.Log(ex.ToString());
		}

		public static void Log(string strMensaje)
		{
			try
			{
				// Frame 1 is Log's caller; calls through Log(Exception) therefore show
				// SimpleLog.Log in the header.
				MethodBase method = new StackTrace().GetFrames()[1].GetMethod();
				string header = "[" + Conversions.ToString(DateTime.Now) + "]";
				header = header + "[" + method.DeclaringType.Name + "." + method.Name + "]";
				string directoryName = Path.GetDirectoryName(SimpleLog._logFilePath);
				if (!Directory.Exists(directoryName))
				{
					SimpleLog.CreateDirectoryBubble(directoryName);
				}
				StreamWriter streamWriter;
				if (!File.Exists(SimpleLog._logFilePath))
				{
					streamWriter = new StreamWriter(SimpleLog._logFilePath);
				}
				else
				{
					streamWriter = File.AppendText(SimpleLog._logFilePath);
				}
				streamWriter.WriteLine(header + " " + strMensaje);
				streamWriter.Close();
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				ProjectData.ClearProjectError();
			}
		}

		private static void CreateDirectoryBubble(string strDirPath)
		{
			if (!Directory.Exists(strDirPath))
			{
				Stack<string> stack = new Stack<string>();
				// Climbs toward the root, stacking each missing level, then creates them from the
				// topmost down.
				while (true)
				{
					string directoryName = Path.GetDirectoryName(strDirPath);
					if (directoryName != null && !Directory.Exists(directoryName))
					{
						stack.Push(strDirPath);
						strDirPath = directoryName;
					}
					else
					{
						Directory.CreateDirectory(strDirPath);
						if (stack.Count == 0)
						{
							break;
						}
						strDirPath = stack.Pop();
					}
				}
			}
		}
	}
}
