/*
 * Appends timestamped lines, tagged with the calling type and method, to a daily log file for each
 * process under the roaming application data folder. The static constructor fixes the file name
 * and deletes old logs once. Log then creates any missing folders and writes one line per call.
 * Errors in cleanup and writing are swallowed, so neither throws to callers.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Diagnostics;
using System.Reflection;

namespace Lorvivex.DigiIdentidad
{
	class SimpleLog
	{
		static string _logFilePath;

		static SimpleLog()
		{
			_logFilePath = string.Empty;
			Process oPrr = Process.GetCurrentProcess();
			string vRutaArchivo = string.Empty;
			vRutaArchivo = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"Lorvivex\QuameTra\Log");
			// The date is read once, so a process running past midnight keeps writing to the first
			// day's file.
			_logFilePath = Path.Combine(vRutaArchivo, oPrr.ProcessName + "." + DateTime.Today.ToString("yyyyMMdd") + ".log");
			LimpiarLogsAntiguos(7);
		}

		private static void LimpiarLogsAntiguos(int limiteDiasAntiguedad)
		{
			try
			{
				string[] archivosLog = Directory.GetFiles(LogDirectoryPath, "*.log");
				foreach (string itemLog in archivosLog)
				{
					FileInfo itemInfo = new FileInfo(itemLog);
					// Age is measured from today's midnight. For example, a file last written at
					// 10:00 eight days earlier is 7.58 days old, which is over the limit of 7, so
					// it is deleted.
					if ((DateTime.Today.Subtract(itemInfo.LastWriteTime).TotalDays) > limiteDiasAntiguedad) File.Delete(itemLog);
				}
			}
			catch (Exception)
			{
			}
		}

		public static string LogDirectoryPath
		{
			get { return Path.GetDirectoryName(_logFilePath); }
		}

		public static string LogFilePath
		{
			get { return _logFilePath; }
			set { _logFilePath = value; }
		}

		/// <summary>
		/// Walks up, pushing missing folders, until a parent exists, then creates them top-down.
		/// With only A present, A\B\C pushes C, creates B, then pops and creates C.
		/// </summary>
		private static void CreateDirectoryBubble(string strDirPath)
		{
			if (Directory.Exists(strDirPath)) return;
			Stack<String> newDirPaths = new Stack<String>();
			while (true)
			{
				string padreNoExistente = Path.GetDirectoryName(strDirPath);
				if (!Directory.Exists(padreNoExistente))
				{
					newDirPaths.Push(strDirPath);
					strDirPath = padreNoExistente;
					continue;
				}
				Directory.CreateDirectory(strDirPath);
				//Todos los padres ya existen creados
				if (newDirPaths.Count == 0) return;
				//continuar con el siguiente padre
				strDirPath = newDirPaths.Pop();
			}
		}

		public static void Log(string strMensaje)
		{
			try
			{
				StackTrace LaTraza = new StackTrace();
				StackFrame[] LosPasos = LaTraza.GetFrames();
				// Frame 1 is Log's caller, which gives headers like
				// [time][DigiIdentidadMain.getBranchDisponible].
				StackFrame UnPaso = LosPasos[1];
				MethodBase MetodoBase = UnPaso.GetMethod();
				string Cabecera = "[" + System.DateTime.Now + "]";
				Cabecera += "[" + MetodoBase.DeclaringType.Name + "." + MetodoBase.Name + "]";
				string path = System.IO.Path.GetDirectoryName(_logFilePath);
				if (!Directory.Exists(path)) CreateDirectoryBubble(path);
				StreamWriter log;
				if (!File.Exists(_logFilePath))
				{
					log = new StreamWriter(_logFilePath);
				}
				else
				{
					log = File.AppendText(_logFilePath);
				}
				log.WriteLine(Cabecera + " " + strMensaje);
				log.Close();
			}
			catch (Exception)
			{
			}
		}
	}
}
