/*
 * Writes timestamped lines to a log file kept per process and per day under the user's roaming
 * application data folder. The static constructor sets the file path from the process name and
 * today's date. Once per process it also deletes .log files in that folder last written more than
 * seven days before today. Each Log call tags the message with the time and calling method,
 * creates missing folders, appends the line and closes the file. Errors while writing are
 * swallowed.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Diagnostics;

namespace Lorvivex.Integracion.DigiIdentidad.EscanIdentidad
{
    class SimpleLog
    {
        private static string _logFilePath = string.Empty;
        public SimpleLog()
        {
        }
        static SimpleLog()
        {
            _logFilePath = string.Empty;
            Process currentProcess = Process.GetCurrentProcess();
            // For a process named App the file is App.<yyyyMMdd>.log. The date is fixed when the
            // class initializes, so a process running past midnight keeps writing to the first
            // day's file.
            _logFilePath = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"Lorvivex\QuameTra\Log"), currentProcess.ProcessName + "." + DateTime.Today.ToString("yyyyMMdd") + ".log");
            LimpiarLogsAntiguos(7);
        }
        private static void LimpiarLogsAntiguos(int limiteDiasAntiguedad)
        {
            try
            {
                // Every .log file in the folder counts, not only this process's. If the folder
                // does not exist yet, GetFiles throws and the empty catch absorbs it.
                string[] archivos = System.IO.Directory.GetFiles(LogDirectoryPath, "*.log");
                for (int i = 0; i <= archivos.Length - 1; i++)
                {
                    string strArchivo = archivos[i];
                    FileInfo info = new FileInfo(strArchivo);
                    // Age is measured from today's midnight. With a limit of 7, a file written
                    // seven days ago at noon is 6.5 days old and is kept, while any file from
                    // eight days ago is over 7 days old and is deleted.
                    if (DateTime.Today.Subtract(info.LastWriteTime).TotalDays > limiteDiasAntiguedad)
                    {
                        File.Delete(strArchivo);
                    }
                }
            }
            catch (Exception ex)
            {
            }
        }
        public static string LogDirectoryPath
        {
            get
            {
                return Path.GetDirectoryName(_logFilePath);
            }
        }
        /// <summary>
        /// Setting this redirects later writes, and LogDirectoryPath follows it, but the cleanup of
        /// old files has already run on the original folder.
        /// </summary>
        public static string LogFilePath
        {
            get
            {
                return _logFilePath;
            }
            set
            {
                _logFilePath = value;
            }
        }
        /// <summary>
        /// Walks up from the target, pushing each path whose parent is missing, until a parent
        /// exists, then creates downward by popping. For C:\A\B\C with only C:\A present, it pushes
        /// C:\A\B\C, creates C:\A\B, then pops and creates C:\A\B\C.
        /// </summary>
        private static void CreateDirectoryBubble(string strDirPath)
        {
            if (!Directory.Exists(strDirPath))
            {
                Stack<string> dirStack = new Stack<string>();
                while (true)
                {
                    string strParent = Path.GetDirectoryName(strDirPath);
                    if (!Directory.Exists(strParent))
                    {
                        dirStack.Push(strDirPath);
                        strDirPath = strParent;
                    }
                    else
                    {
                        Directory.CreateDirectory(strDirPath);
                        if (dirStack.Count == 0)
                            break;

                        strDirPath = dirStack.Pop();
                    }
                }
            }
        }
        /// <summary>
        /// Writes two lines: the message alone, then the full exception text with stack trace. Both
        /// show SimpleLog.Log as the caller, because this method is frame 1 for Log(string).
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
                System.Diagnostics.StackTrace stackTrace = new System.Diagnostics.StackTrace();
                // Frame 0 is this method, so frame 1 is whoever called Log; the header names that
                // method's declaring type and name.
                System.Reflection.MethodBase caller = stackTrace.GetFrames()[1].GetMethod();
                string strLogHeader = "[" + Microsoft.VisualBasic.CompilerServices.Conversions.ToString(DateTime.Now) + "]";
                strLogHeader = strLogHeader + "[" + caller.DeclaringType.Name + "." + caller.Name + "]";

                string strLogDir = Path.GetDirectoryName(_logFilePath);

                if (!Directory.Exists(strLogDir))
                {
                    CreateDirectoryBubble(strLogDir);
                }
                StreamWriter logFile = null;

                if (!File.Exists(_logFilePath))
                {
                    logFile = new StreamWriter(_logFilePath);
                }
                else
                {
                    logFile = File.AppendText(_logFilePath);
                }
                logFile.WriteLine(strLogHeader + " " + strMensaje);
                // Closed after each line so nothing stays buffered or locked between calls.
                logFile.Close();
            }
            catch (Exception ex)
            {
            }
        }
    }
}
