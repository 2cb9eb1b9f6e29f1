namespace GetStrokes
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.ServiceProcess;
    using System.Threading;
    using Anoto.Live.InkConverter;
    using Anoto.Live.PenAccess.Client;
    using Anoto.Live.PenAccess.Common;

    /// <summary>
    /// Sample showing how to get strokes from a pen.
    /// </summary>
    public class GetStrokesSample
    {
        /// <summary>
        /// Extension of files to add to the end of the strokes file
        /// </summary>
        private static readonly string[] FileEndings = new string[] { ".pgc", ".pgc2", ".stf2" ,".stf2cifrado"};
        
        /// <summary>
        /// String used to show progress bar
        /// </summary>
        private static readonly string ProgressString = "**********";

        /// <summary>
        /// The currently used pen. Null if no pen.
        /// </summary>
        private static IPen _currentPen;

        /// <summary>
        /// All the pens connected at startup
        /// </summary>
        private static IPen[] existingPens;

        /// <summary>
        /// Progress bar tracking 
        /// </summary>
        private static int _previousProgress = 0;

        /// <summary>
        /// Result from pen update info
        /// </summary>
        private static bool _updateInfoResult;

        private static string Directorio;

        /// <summary>
        /// ¿Hay que borrar el fichero STF2?
        /// </summary>
        private static bool borrarSTF2 = true;

        /// <summary>
        /// Se toma mientras se usa _currentPen: un bolígrafo que se conecta o se desconecta, o la
        /// comprobación periódica, espera a que termine lo del bolígrafo actual.
        /// </summary>
        private static readonly object bloqueoBoligrafo = new object();

        /// <summary>
        /// Sample info
        /// </summary>
        private static readonly string _info = "PELVALIA GET STROKES" + "\n" + "Pen Access Framework, version: " + PenManager.Version + "\n";

        public static void arrancarServicio ()
        {
            string estado;
            string servicio = "Anoto.PafWindowsService";

            ServiceController s = new ServiceController(servicio);

            try
            {
                estado = s.Status.ToString();
            }
            catch (Exception ex)
            {
                // When the service is missing, the method waits for Enter before returning, so an
                // unattended run stops here until someone presses it.
                escribirLog("INFO: Servicio No encontrado. Instale PenDirector. [exception=" + ex.Message + "]");
                Console.ReadLine();
                return;
            }

            escribirLog("Analizando Servicio: " + servicio +" Service status : " + estado);
            
            // Stopped and StopPending are both treated as needing a start. The non-short-circuit
            // "|" reads Status twice, and either read may refresh the value.
            if (s.Status.Equals(ServiceControllerStatus.Stopped) | s.Status.Equals(ServiceControllerStatus.StopPending))
            {
                // start the service if the current status is stopped
                try
                {
                    // Start the service if the current status is stopped.
                    escribirLog("Arrancando el servicio...");
                    s.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromMinutes(1));
                    s.Start();
                    // A service that does not reach Running within a minute is reported below and
                    // checked again on the next pass.
                    s.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromMinutes(1));
                    escribirLog("Estado del servicio " + s.Status.ToString());
                }
                catch (Exception ex)
                {
                    escribirLog("Error arrancando el servicio: " + ex.Message);
                }                
            }  
        }

        /// <summary>
        /// Sample which shows how to setup a connection to a pen, and then get strokes from the pen, synchronously and asynchronously.
        /// </summary>
        /// <param name="args">Unused</param>
        public static void Main(string[] args)
        {
            PenManager penManager = null;

            try
            {
                // The first argument is the target folder unless it is "noborrar". In that case,
                // and with no arguments, the folder is "..\tmp\" relative to the working
                // directory.
                if (args.Length == 0)
                {                    
                    Directorio = Environment.CurrentDirectory + @"\..\tmp\";
                }
                else
                {
                    if (String.Compare(args[0], "noborrar") != 0)
                    {
                        Directorio = args[0];
                    }
                    else
                    {
                        Directorio = Environment.CurrentDirectory + @"\..\tmp\";
                    }
                }

                // "noborrar" may appear in any position to keep the original STF2 files after
                // conversion.
                for (int i = 0; i < args.Length; i++)
                {
                    if (String.Compare(args[i], "noborrar") == 0)
                    {
                        escribirLog("No borrar STF2");
                        borrarSTF2 = false;
                    }
                }

                // Comprobar si el servicio está activo
                arrancarServicio();

                // Show connection information
                escribirLog(_info);
                // Show the folder elsewhere
                escribirLog("Carpeta de destino de los strokes: " + Directorio);
                
                // Create a new pen manager. This also starts pen enumeration and auto connection and automatically connecting to new pens.
                penManager = new PenManager();

                // Register a pen manager PenConnected event handler
                penManager.PenConnected += new PenConnectedDelegate(penManager_PenConnected);

                // Register a pen manager PenDisconnected event handler
                penManager.PenDisconnected += new PenDisconnectedDelegate(penManager_PenDisconnected);

                // Clear information about previously connected pen.
                ClearPenInfo();

                // Enumerate pens to check for already connected pen for fast support
                    try
                {
                    // Pens already connected at startup are processed here, because PenConnected
                    // may not fire for them.
                    existingPens = penManager.EnumeratePens();
                    string token = string.Empty;

                    for (int i = 0; i < existingPens.Length; i++)
                    {
                        lock (bloqueoBoligrafo)
                        {
                            _currentPen = existingPens[i];

                            _updateInfoResult = UpdatePenInfo();

                            // The token builds a comma-separated id list, e.g. "A, B", which is logged
                            // only when more than one pen is found.
                            if (String.Compare(token, string.Empty) == 0)
                            {
                                token = _currentPen.GetId();                           
                            }
                            else
                            {
                                token = token + ", " + _currentPen.GetId();
                            }

                            if (_currentPen != null && _updateInfoResult)
                            {
                                ProceedStrokes();
                            }
                        }
                    }
                    if (existingPens.Length > 1) 
                    { 
                        escribirLog("INFO: Varios bolígrafos conectados " + token);
                    }
                }
                catch (Exception exception)
                {
                        ShowError("Pen enumeration failed on startup.\n", exception);
                }
                // Loop to detect new connected pen
                int timeout = 0;
                // The program never leaves this loop on its own, so the handlers are removed in
                // finally only when an exception escapes.
                while (true)
                {
                    Thread.Sleep(1000);
                    timeout++;                    
                    // The counter goes up once per second, so the service check and pen
                    // enumeration run about every 180 seconds.
                    if (timeout > 180) 
                    {
                        timeout = 0;
                        // Cada 3 minutos vemos si el servicio está ok
                        arrancarServicio();
                        // This only re-reads pen info for connected pens. It does not download
                        // strokes; downloads happen on connect.
                        if (_currentPen == null)
                        {
                            escribirLog("INFO: Esperando bolígrafo");
                        }
                        else 
                        { 
                            lock (bloqueoBoligrafo)
                            {
                                existingPens = penManager.EnumeratePens();
                                string token = string.Empty;

                                // This leaves _currentPen set to the last enumerated pen.
                                for (int i = 0; i < existingPens.Length; i++)
                                {
                                    _currentPen = existingPens[i];
                                    UpdatePenInfo();

                                    if (String.Compare(token, string.Empty) == 0)
                                    {
                                        token = _currentPen.GetId();
                                    }
                                    else
                                    {
                                        token = token + ", " + _currentPen.GetId();
                                    }
                                }
                                if (existingPens.Length > 1) 
                                {
                                    escribirLog("INFO: Varios bolígrafos conectados " + token);
                                }
                            }
                        }
                    }                    
                }
            }
            catch(Exception e)
            {
                // Application starup failed. Will not continue.
                ShowError("Initialization failed. Application will not continue.", e);
                Console.ReadKey(true);
                return;
            }
            finally
            {
                if (penManager != null)
                {
                    // Remove pen manager PenConnected event handler
                    penManager.PenConnected -= new PenConnectedDelegate(penManager_PenConnected);

                    // Remove pen manager PenDisconnected event handler
                    penManager.PenDisconnected -= new PenDisconnectedDelegate(penManager_PenDisconnected);
                }
            }
        }

        public static void convertirPGC(string fichero)
        {
            // Numero de intentos
            int numeroIntentos = 5;
            // Milisegundos de espera entre intentos
            int espera = 1000;

            for (int i = 1; i <= numeroIntentos; i++)
            {
                try
                {
                    escribirLog("Convirtiendo fichero a pgc");

                    // Preparamos el fichero para convertir
                    using (FileStream input = File.Open(fichero, FileMode.Open))
                    {
                        // The converter returns an in-memory stream, so its position must be reset
                        // before copying, as done below.
                        using (MemoryStream output = InkConverter.ConvertStfToPgc11(input, Anoto.Live.InkConverter.ConversionOptions.AddStartDot, "Anoto Live Pen 2"))
                        {
                            // Si la conversión no tuvo datos solo cerramos el fichero
                            if (output.Length == 0)
                            {
                                escribirLog("No strokes en el fichero stf file.");
                            }
                            else
                            {
                                // Se guarda el fichero convertido
                                using (FileStream outputFile = new FileStream(fichero.Replace(".stf2", "converted.pgc"), FileMode.Create))
                                {
                                    output.Position = 0;
                                    output.CopyTo(outputFile);
                                    escribirLog("Conversión a pgc realizada " + fichero.Replace(".stf2", "converted.pgc"));
                                    // Cerramos el fichero original de paw                                
                                    input.Close();

                                    // Si procede, eliminamos el fichero original
                                    if (borrarSTF2)
                                    {
                                        File.Delete(fichero);
                                        escribirLog("Fichero Borrado " + fichero);
                                    }
                                }
                            }
                        }
                    }

                    // Si la operacion ha funcionado forzamos salida del bucle
                    i = numeroIntentos + 1;

                }
                catch (ArgumentException ex)
                {
                    escribirLog("Conversion failed with message: " + ex.Message);
                }

                catch (Exception ex) when (i <= numeroIntentos)
                {
                    escribirLog("Intento de lectura " + i + " File operation failed with message: " + ex.Message);
                    // Esperamos al siguiente intento
                    Thread.Sleep(espera);
                }
            }
        }

        /// <summary>
        /// Proceed getting strokes synchronously.
        /// </summary>
        private static void ProceedStrokes()
        {
            // Reset progress
            _previousProgress = 0;

            GetSynchronusStrokes(_currentPen);
        }

        /// <summary>
        /// Sample which show how to synchronously get strokes from a pen.
        /// </summary>
        /// <param name="pen">Pen to get strokes from</param>
        private static void GetSynchronusStrokes(IPen pen)
        {
            // Synchronous get strokes flow:
            // 1. Establish connection to the pen.
            // 2. Get all information from the pen.
            // 3. Register a progress event handler.
            // 4. Get strokes from the pen.
            // 5. Do processing of strokes.
            // 6. Save the strokes to file.
            // 7. Remove the strokes from the pen.
            // 8. End connection to the pen.

            try
            {
                // Register progress event handler
                pen.Progress += new ApiProgressDelegate(OnProgress);

                // Get strokes and do processing
                SaveStrokesToFile(pen.PenStrokes.GetStrokes());

                // Remove strokes from pen
                pen.PenStrokes.RemoveStrokes();
            }
            catch (Exception e)
            {
                ShowError("Failed to start getting strokes synchronously.", e);
            }
            finally
            {
                // remove progress event handler
                pen.Progress -= new ApiProgressDelegate(OnProgress);
            }
        }

        /// <summary>
        /// Sample which show how to asynchronously get strokes from a pen.
        /// </summary>
        /// <param name="pen">Pen to get strokes from</param>
        private static void GetAsynchronusStrokes(IPen pen)
        {
            // Asynchronous get strokes flow:
            // 1. Establish connection to the pen.
            // 2. Get all information from the pen.
            // 3. Register a progress event handler.
            // 4. Get strokes from the pen asynchronously by using the OnEndGetStrokes method as a delegate callback
            // 5. In the OnEnddGetStrokes, do processing of strokes.
            // 6. In the OnEnddGetStrokes, save the strokes to file.
            // 7. In the OnEnddGetStrokes, remove the strokes from the pen.
            // 8. In the OnEnddGetStrokes, end connection to the pen.

            escribirLog("Started getting strokes asynchronously.");

            try
            {
                // Register progress event handler
                pen.Progress += new ApiProgressDelegate(OnProgress);

                // Get strokes from the pen
                pen.PenStrokes.GetStrokes(OnEndGetStrokes, null);
            }
            catch (Exception e)
            {
                // The handler is removed here only on a synchronous failure. On success,
                // OnEndGetStrokes removes it.
                pen.Progress -= new ApiProgressDelegate(OnProgress);

                ShowError("Failed to start getting strokes asynchronously.", e);
            }
        }

        #region Callback functions

        /// <summary>
        /// Method which is called when a GetStrokes command has finished.
        /// </summary>
        /// <param name="result">A CallbackResult object which give the specific error message if the command failed</param>
        /// <param name="pen">The pen which return from the GetStrokes command</param>
        /// <param name="penStrokes">The strokes return from the pen</param>
        /// <param name="customObject">A custom object which can be set when a GetStrokes command is invoked.
        /// If no such object is specified then this object is always null.</param>
        private static void OnEndGetStrokes(CallbackResult result, IPen pen, IPenData[] penStrokes, object customObject)
        {
            // The progress handler is removed first, so it is gone on both the failure path and
            // the success path.
            pen.Progress -= new ApiProgressDelegate(OnProgress);

            if (!result.Succeeded)
            {
                ShowError("Get strokes failed.", result.Error);
                return;
            }

            try
            {
                // Process the strokes
                SaveStrokesToFile(penStrokes);

                // Remove the strokes from the pen
                pen.PenStrokes.RemoveStrokes();
            }
            catch (Exception ex)
            {
                ShowError(ex.Message, ex);                
            }
        }
        #endregion

        /// <summary>
        /// Sample showing how to iterate received strokes and store them to file.
        /// </summary>
        /// <param name="penStrokes">The strokes to handle</param>
        private static void SaveStrokesToFile(IPenData[] penStrokes)
        {
            // Check if no strokes were returned.
            if (penStrokes.Length == 0 || penStrokes[0].GetDataSize() == 0)
            {
               // A pen counts as empty when it has no data items or the first one has size zero.
               // In that case only the pen id, battery and clock are logged.
               escribirLog("INFO: Bolígrafo conectado: " + _currentPen.GetId().ToString() + " - " + (int) _currentPen.GetBatteryStatus () + "% de batería " + ((DateTime)_currentPen.PenProperties.GetProperty (PropertyID.PenTime)).ToLocalTime() + " - Bolígrafo Vacío");
               return;
            }

            string fileName = string.Empty;

            foreach (IPenData penData in penStrokes)
            {
               
                // Check if processing is needed for this file type
                try
                {
                    int tipo = (int) penData.GetDataType();
                    // Construct a filename. The file ending is dependent on the file type; a type
                    // beyond the known endings takes the last one.
                    fileName = Directorio + "\\" + _currentPen.GetId() + "-" + DateTime.Now.Ticks + FileEndings[Math.Min(tipo, FileEndings.Length - 1)];

                    // The last ending, ".stf2cifrado", and any type beyond it hold encrypted data,
                    // which is copied as it is.
                    if (tipo >= FileEndings.Length - 1)
                    {
                        escribirLog("DATOS CIFRADOS..");
                        // Guardamos los datos cifrados en un fichero
                        FileStream file = System.IO.File.Create(fileName);
                        penData.GetAsStream().CopyTo(file);
                        file.Close();
                        escribirLog("Trazos guardados ( " + fileName + " ).");
                    }
                    // Si el tamaño del documento es 53 o 72 no guardamos nada
                    else if (penData.GetDataSize() == 53 || penData.GetDataSize() == 72)
                    {
                        continue;
                    }
                    else
                    {
                        // Save the stroke according to the filename constructed, either as a PGC or as a STF file ( for the old STF version == 4 also convert it to PGC ).
                        penData.SaveToFile(fileName);
                        escribirLog("Trazos guardados ( " + fileName + " ).");

                        // Type 2 maps to ".stf2", so only STF2 files are converted to PGC; other
                        // types are kept as saved.
                        if (tipo == 2) { convertirPGC(fileName); }
                    }

                    // If you want to save the strokes into individual files you need to individual filenames for each of them.
                }
                catch (Exception e)
                {
                    // The original exception is wrapped into a message only, so its type and stack
                    // trace are lost. The first failure also stops the loop for the remaining
                    // items.
                    throw new System.Exception("Error saving strokes to file: " + fileName + "." + e.Message);
                }
            }
        }

        /// <summary>
        /// Sample showing how to handle progress events.
        /// </summary>
        /// <param name="pen">The pen this event concerns.</param>
        /// <param name="percent">A value between 0-100 which indicates the connection progress</param>
        private static void OnProgress(IPen pen, int percent)
        {
            // The check stops output once the bar is full (10 of 10 marks) and ignores 0%.
            if (percent == 0 || _previousProgress == 10) return;

            // calculate the current progress
            int current = percent / 10;

            // calculate the previous part of the progress string to show
            int previous = current - _previousProgress;

            // split the progress bar string into a partial string, the one to display
            string split = ProgressString.Substring(_previousProgress, previous);

            // save the current progress value
            _previousProgress = current;

            if (split != string.Empty)
            {
                // write the partial progress string
                Console.Write(split);
            }
        }

        #region Helper functions

        /// <summary>
        /// Method which clears the global pen information variabels.
        /// </summary>
        private static void ClearPenInfo()
        {
        }

        /// <summary>
        /// Method which handles showing errors.
        /// </summary>
        /// <param name="msg">Error message</param>
        /// <param name="e">Exception</param>
        private static void ShowError(string msg, Exception e)
        {
            escribirLog(msg);
            escribirLog("Message: " + e.Message);
            escribirLog("Stack Trace: " + e.StackTrace);
            
        }

        /// <summary>
        /// Method to update hour
        /// </summary>
        private static void EstablecerHoraBoligrafo()
        {
            try
            {
                DateTime horaActual1 = ((DateTime)_currentPen.PenProperties.GetProperty(PropertyID.PenTime)).ToLocalTime();
                escribirLog("Hora Boligrafo original: " + horaActual1.ToLongTimeString());
                // The pen clock is stored in UTC and converted to local time whenever it is shown.
                _currentPen.PenProperties.SetProperty(PropertyID.PenTime, DateTime.Now.ToUniversalTime());
                DateTime horaActual2 = ((DateTime)_currentPen.PenProperties.GetProperty(PropertyID.PenTime)).ToLocalTime();
                escribirLog("Hora Actualizada: " + horaActual2.ToLongTimeString());
            }
            catch (Exception ex)
            {
                escribirLog("Error al establecer la hora del bolígrafo: " + ex.Message);
            }
                    }

        /// <summary>
        /// Method which updates pen information and displays it.
        /// </summary>
        /// <returns>True if the information if properly updated, false otherwise.</returns>
        private static bool UpdatePenInfo()
        {
            IPenMemory penMemory;
            IPenStrokesPages penPages;

            try
            {
                ClearPenInfo();
                escribirLog("Pen Type: " + _currentPen.GetPenType().ToString() + 
                    " Firmware: " + _currentPen.GetFirmareVersion().ToString());
                   
                
                // Pens that cannot provide strokes return false, so no download is attempted for
                // them.
                if (!(_currentPen is IPenStrokes))
                {
                    escribirLog("Strokes not supported.");
                    return false;
                }

                penMemory = _currentPen as IPenMemory;
                if (penMemory != null)
                {
                    escribirLog("Memoria usada " + penMemory.GetUsedMemory() + " bytes. Total:" + penMemory.GetTotalMemory().ToString() + " bytes");
                }

                penPages = _currentPen as IPenStrokesPages;
                if (penPages != null)
                {
                    PageAddress[] pageList = penPages.GetPageList();
                    if (pageList.Length != 0)
                    {
                        escribirLog("\nAvailable pages:");
                        foreach (PageAddress page in pageList)
                        {
                            escribirLog(page.ToString());
                        }
                    }
                }
                escribirLog("INFO: Bolígrafo conectado: " + _currentPen.GetId().ToString() + " - " + _currentPen.GetBatteryStatus().ToString() + "% de batería " + ((DateTime)_currentPen.PenProperties.GetProperty(PropertyID.PenTime)).ToLocalTime());
                return true;
            }
            catch (Exception ex)
            {
                ShowError("Failed to retrieve some pen information.", ex);
                return false;
            }
        }
        #endregion

        #region Event handlers

        /// <summary>
        /// Method which is invoked when new pen is connected and ready to be used.
        /// </summary>
        /// <param name="pen">The newly connected pen</param>
        private static void penManager_PenConnected(IPen pen)
        {
            lock (bloqueoBoligrafo)
            {
                // The handler shares _currentPen with the main loop and with the other handlers; the
                // lock keeps it on this pen until its download is done.
                _currentPen = pen;

                // Log the bolígrafo to bolígrafos file
                escribirBoligrafoConectado(_currentPen.GetId().ToString());
                escribirLog("INFO: Bolígrafo conectado: " + _currentPen.GetId().ToString() + " - " + _currentPen.GetBatteryStatus().ToString() + "% de batería " + ((DateTime)_currentPen.PenProperties.GetProperty(PropertyID.PenTime)).ToLocalTime());

                _updateInfoResult = UpdatePenInfo();
            
                if (_updateInfoResult)
                {
                    // The clock is set before the download and only when the pen info could be read.
                    EstablecerHoraBoligrafo();
                    ProceedStrokes();
                }
            }
        }

        /// <summary>
        /// Method which is invoked when a new pen is disconnected.
        /// </summary>
        /// <param name="pen">The disconnected pen</param>
        private static void penManager_PenDisconnected(IPen pen)
        {
            lock (bloqueoBoligrafo)
            {
                escribirLog("INFO: Bolígrafo desconectado. " + pen.GetId().ToString());
                // This clears the current pen whichever pen disconnected.
                _currentPen = null;
                ClearPenInfo();
            }
        }

        private static void escribirLog(String texto)
        {
            // Mensaje por consola
            System.Console.WriteLine(texto);
            
            try
            {
                // The log file is opened and closed on every call and placed relative to the
                // working directory. A write failure is shown on the console only.
                System.IO.StreamWriter writer = new System.IO.StreamWriter("..\\GetStrokes.log", true);
                writer.WriteLine(System.DateTime.Now.ToString() + " " + texto);
                writer.Flush();
                writer.Close();
            }
            catch (Exception e)            
            {
                // No estoy muy confiado aquí, si hay algún error escribiendo el log mejor no decir nada.
                System.Console.WriteLine(e.Message); 
            }
        }

        private static void escribirBoligrafoConectado(String texto)
        {
            // Mensaje por consola
            System.Console.WriteLine(texto);

            try
            {
                // Each connected pen id is appended as one line with no timestamp.
                System.IO.StreamWriter writer = new System.IO.StreamWriter("..\\BoligrafosConectados.log", true);
                writer.WriteLine(texto);
                writer.Flush();
                writer.Close();
            }
            catch (Exception e)
            {
                // No estoy muy confiado aquí, si hay algún error escribiendo el log mejor no decir nada.
                System.Console.WriteLine(e.Message);
            }
        }
        #endregion
    }
}
