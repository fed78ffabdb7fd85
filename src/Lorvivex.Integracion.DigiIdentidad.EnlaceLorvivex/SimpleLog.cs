/*
 * Appends timestamped lines, tagged with the calling method, to a per-process daily text file
 * under the user's application-data folder. The static constructor fixes the path and prunes old
 * logs once per process; Log then creates any missing folders and writes one line per call,
 * swallowing every error so logging never throws to its caller.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Reflection;


// Fichero de logText.
// LOG: Escribe sin mas. 
// logFilePath: Selecciona la ruta del fichero de texto

namespace Lorvivex.Integracion.DigiIdentidad.EnlaceLorvivex
{
    internal class SimpleLog
    {
        private static string _logFilePath = string.Empty;
        public SimpleLog()
        {
        }

        static SimpleLog()
        {
            Process currentProcess = Process.GetCurrentProcess();
            var tempPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            // The log file is %APPDATA%\Lorvivex\QuameTra\Log\<process
            // name>.<yyyyMMdd>.log. Each process writes its own file, and a new file starts each
            // day.
            _logFilePath = Path.Combine(Path.Combine(tempPath, @"Lorvivex\QuameTra\Log"), currentProcess.ProcessName + "." +
                DateTime.Today.ToString("yyyyMMdd") + ".log");
            // Runs once with the initial path, so a later change to LogFilePath triggers no
            // further clean-up.
            LimpiarLogsAntiguos(7);
        }

        private static void LimpiarLogsAntiguos(int limiteDiasAntiguedad)
        {
            try
            {
                string[] filePaths = Directory.GetFiles(LogDirectoryPath, "*.log");
                for (int i = 0; i < filePaths.Length; i++)
                {
                    string strFilePath = filePaths[i];
                    FileInfo fileInfo = new FileInfo(strFilePath);
                    // LastWriteTime is measured from midnight today: a file written 8.5 days
                    // before is deleted, one written 7 days before is kept. Any error, such as the
                    // folder not existing yet, silently ends the loop.
                    if (DateTime.Today.Subtract(fileInfo.LastWriteTime).TotalDays > limiteDiasAntiguedad)
                        File.Delete(strFilePath);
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

        public static string LogFilePath
        {
            get { return SimpleLog._logFilePath; }
            set { SimpleLog._logFilePath = value; }
        }

        /// <summary>
        /// Walks up, pushing each missing folder until one has an existing parent, then creates
        /// folders while popping back down. Example: with C:\A present, C:\A\B\C is pushed, C:\A\B
        /// created, C:\A\B\C popped and created, then the empty stack ends the loop.
        /// </summary>
        private static void CreateDirectoryBubble(string strDirPath)
        {
            if (!Directory.Exists(strDirPath))
            {
                Stack<string> dirStack = new Stack<string>();
                while (true)
                {
                    string padre = Path.GetDirectoryName(strDirPath);
                    if (!Directory.Exists(padre))
                    {
                        dirStack.Push(strDirPath);                        
                        strDirPath = padre;
                    }
                    else{
                        Directory.CreateDirectory(strDirPath);
                        if (dirStack.Count == 0)
                            break;
                        strDirPath = dirStack.Pop();
                    }
                }
            }
        }

        // Escribe cualquier mensaje al fichero
        public static void Log(System.Exception ex)
        {
            // Writes two entries, the message and the full text with stack trace; for both, frame
            // 1 seen by Log(string) is this method, so the tag reads SimpleLog.Log.
            Log(ex.Message);
            Log(ex.ToString());
        }

        public static void Log(string strMensaje)
        {
            try
            {
                // Frame 0 is Log itself, so frame 1 is the caller, giving lines like [date
                // time][IntegracionMain.Desinstalar] message.
                var callerMethod = new System.Diagnostics.StackTrace().GetFrames()[1].GetMethod();
                string strAppendMensaje = "[" + DateTime.Now + "]";
                strAppendMensaje += "[" + callerMethod.DeclaringType.Name + "." + callerMethod.Name + "]";
                string fileFolderPath = Path.GetDirectoryName(_logFilePath);
                if (!Directory.Exists(fileFolderPath))
                {
                    CreateDirectoryBubble(fileFolderPath);
                }
                StreamWriter sw = null;
                // A missing file is created by the StreamWriter, an existing one appended to; the
                // writer is opened and closed for each entry.
                if (!File.Exists(_logFilePath))
                {
                    sw = new StreamWriter(_logFilePath);
                }
                else
                {
                    sw = File.AppendText(_logFilePath);
                }
                sw.WriteLine(strAppendMensaje + " " + strMensaje);
                sw.Close();
            }
            catch (System.Exception exc)
            {

            }
        }
    }
}
