using System;
using System.Diagnostics;
using System.IO;
using System.Collections.Generic;

namespace Lorvivex.VelraNo.Actualizar
{
    internal class SimpleLog
    {
        private static string _logFilePath = string.Empty;

        static SimpleLog()
        {
            // Formamos la ruta del log tomando como base el nombre del módulo en ejecución
            Process proc = Process.GetCurrentProcess();
            // The path is AppData\Lorvivex\QuameTra\Log\<process>.<yyyyMMdd>.log. For
            // example, process "Upd" on 1 Sep 2016 writes Upd.20160901.log. The date is fixed when
            // the type initializes, so a run that crosses midnight keeps writing to the first
            // day's file.
            _logFilePath = Path.Combine(Path.Combine(
                   Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
                                        @"Lorvivex\QuameTra\Log"), proc.ProcessName + '.' + DateTime.Today.ToString("yyyyMMdd") + ".log");

            // Cleanup runs once per process, from the static constructor. If the log folder does
            // not exist yet, GetFiles throws and the error is ignored.
            LimpiarLogsAntiguos(7);
        }

        private static void LimpiarLogsAntiguos(Int32 limiteDiasAntiguedad)
        {
            try
            {
                // Borrar todos los logs mas viejos de {limiteDiasAntiguedad} días de antiguedad
                String[] archivos = Directory.GetFiles(LogDirectoryPath, "*.log");
                // The loop deletes all *.log files in the folder, whatever process wrote them.
                foreach (String archivo in archivos)
                {
                    FileInfo fi = new FileInfo(archivo);
                    // Age is measured from today's midnight to the last write. A file written
                    // eight and a half days ago at noon gives 8.5 > 7 and is deleted. Every *.log
                    // in the folder is checked, not only this process's logs.
                    if (DateTime.Today.Subtract(fi.LastWriteTime).TotalDays > limiteDiasAntiguedad)
                        File.Delete(archivo);
                }
            }
            catch (Exception ex)
            {
            }
        }

        public static string LogDirectoryPath
        { get { return System.IO.Path.GetDirectoryName(_logFilePath); } }

        /// <summary>
        /// Setting this changes where later Log calls write, but the old-log cleanup has already
        /// run on the initial folder.
        /// </summary>
        public static string LogFilePath
        { get { return _logFilePath; } set { _logFilePath = value; } }

        public SimpleLog() { }

        /// <summary>
        /// Crea la ruta del directorio completa
        /// </summary>
        /// <param name="strDirPath"></param>
        private static void CreateDirectoryBubble(string strDirPath)
        {
            // Walks up until it finds an existing parent, stacking the missing levels, then
            // creates them from the top down.
            if (!Directory.Exists(strDirPath))
            {
                Stack<string> z_pila = new Stack<string>();
                while (true)
                {
                    string z_padre = Path.GetDirectoryName(strDirPath);
                    if (!Directory.Exists(z_padre))
                    {
                        z_pila.Push(strDirPath);
                        strDirPath = z_padre;
                    }
                    else
                    {
                        Directory.CreateDirectory(strDirPath);

                        if (z_pila.Count == 0)
                            break;

                        strDirPath = z_pila.Pop();
                    }
                }
            }
        }
        /// <summary>
        /// Metodo encargado de registrar un log de errores
        /// </summary>
        public static void Log(Exception ex)
        {
            // Log standard exception message
            Log(ex.Message);
            // log full stack trace
            Log(ex.ToString());
        }
        /// <summary>
        /// Metodo encargado de registrar un log de errores
        /// </summary>
        /// <param name="strMensaje">String que indica el mensaje deseado</param>
        public static void Log(string strMensaje)
        {
            // Every failure is swallowed, so logging never throws to the caller.
            try
            {
                //  Get caller's method name:
                System.Reflection.MethodBase metodo =
                    new System.Diagnostics.StackTrace().GetFrames()[1].GetMethod();
                //  Get current hour:
                string strHora = "[" + (DateTime.Now) + "]";
                //  Form the message:
                strHora = strHora + "[" + metodo.DeclaringType.Name + "." + metodo.Name + "]";
                //  Obtenemos el directorio del log
                string z_directorio = Path.GetDirectoryName(_logFilePath);
                //  Comprobamos si existe
                if (!Directory.Exists(z_directorio))
                {
                    CreateDirectoryBubble(z_directorio);
                }
                // creamos el escritor
                StreamWriter sw = null;
                // Both branches leave the file open for appending new lines at the end.
                if (!File.Exists(_logFilePath))
                {
                    sw = new StreamWriter(_logFilePath);
                }
                else
                {
                    sw = File.AppendText(_logFilePath);
                }
                sw.WriteLine(strHora + " " + strMensaje);
                sw.Close();
            }
            catch (Exception ex)
            {
            }
        }
    }
}
