/*
 * Runs the built GetStrokes.exe under mono as a separate process in a fresh temp folder and checks
 * its results only from the outside: the files saved in destino\, the two logs it appends one
 * level above its working folder, and the folders under app\boligrafos, where each subfolder is
 * one connected pen. The fixture builds the folders and starts and stops the process, and each
 * test connects pens, starts the program and polls until the expected files or log lines appear.
 * Parallel runs are disabled at assembly level, so only one program instance runs at a time.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GetStrokes.Tests
{
    /// <summary>
    /// GetStrokes.exe arrancado con mono en una carpeta temporal (app\ con el programa y el
    /// sustituto de bolígrafos, destino\ para los trazos), con la entrada cerrada.
    /// </summary>
    public sealed class Ejecucion : IDisposable
    {
        /// <summary>
        /// A new GUID per run keeps every test's folders, logs and saved files apart.
        /// </summary>
        public readonly string Carpeta = Path.Combine(Path.GetTempPath(), "getstrokes-" + Guid.NewGuid().ToString("N"));
        private Process proceso;

        public Ejecucion()
        {
            Directory.CreateDirectory(Ruta("app", "boligrafos"));
            Directory.CreateDirectory(Ruta("destino"));
            // Everything next to the test assembly, including the program and its libraries, is
            // copied into app\, which becomes the program's working folder.
            foreach (string fichero in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory))
            {
                File.Copy(fichero, Ruta("app", Path.GetFileName(fichero)));
            }
        }

        public string Ruta(params string[] partes) { return Path.Combine(new[] { Carpeta }.Concat(partes).ToArray()); }

        /// <summary>Conecta un bolígrafo: su carpeta se llena aparte y se mueve a boligrafos\.</summary>
        public void Conectar(string id, params (string nombre, string contenido)[] memoria)
        {
            // The files are written in a side folder and then moved, so the program never sees a
            // half-filled pen folder.
            string aparte = Ruta(id);
            Directory.CreateDirectory(aparte);
            foreach (var (nombre, contenido) in memoria) File.WriteAllText(Path.Combine(aparte, nombre), contenido);
            Directory.Move(aparte, Ruta("app", "boligrafos", id));
        }

        public void Arrancar(string argumentos)
        {
            // With the working folder app\, the program's "..\GetStrokes.log" lands in Carpeta,
            // which is where Log reads it.
            var inicio = new ProcessStartInfo("mono", "GetStrokes.exe " + argumentos)
            {
                WorkingDirectory = Ruta("app"),
                UseShellExecute = false,
                RedirectStandardInput = true,
                RedirectStandardOutput = true,
            };
            // This mono setting lets the program's backslash paths resolve on a non-Windows file
            // system.
            inicio.EnvironmentVariables["MONO_IOMAP"] = "all";
            proceso = Process.Start(inicio);
            // Closing stdin makes any Console.ReadLine in the program return at once instead of
            // blocking.
            proceso.StandardInput.Close();
            // Output is read and thrown away so the redirected pipe never fills and stalls the
            // program.
            proceso.OutputDataReceived += (s, e) => { };
            proceso.BeginOutputReadLine();
        }

        public string Log() { return Leer(Ruta("GetStrokes.log")); }

        public static string Leer(string fichero)
        {
            try
            {
                // ReadWrite sharing allows reading while the program may still hold the log open
                // for appending.
                using (var lector = new StreamReader(new FileStream(fichero, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)))
                {
                    return lector.ReadToEnd();
                }
            }
            catch (IOException) { return ""; }
        }

        /// <summary>
        /// Names are sorted so tests can rely on their order.
        /// </summary>
        public string[] Destino() { return Directory.GetFiles(Ruta("destino")).Select(Path.GetFileName).OrderBy(n => n).ToArray(); }

        public static void Esperar(Func<bool> condicion, string que, int segundos = 30)
        {
            DateTime limite = DateTime.Now.AddSeconds(segundos);
            // The condition is checked every 200 ms; the default deadline is 30 seconds.
            while (!condicion())
            {
                if (DateTime.Now > limite) throw new TimeoutException("No se llegó a " + que);
                Thread.Sleep(200);
            }
        }

        public void Dispose()
        {
            // The process never exits on its own, so it is killed before its folder is deleted.
            if (proceso != null && !proceso.HasExited) { proceso.Kill(); proceso.WaitForExit(); }
            try { Directory.Delete(Carpeta, true); } catch (IOException) { }
        }
    }

    public class GetStrokesTests
    {
        private const string Stf2 = "STF2Anoto STF\n10.20.30.5 1,1 2,2\n";
        private const string Pgc = "PGC\n10.20.30.7 3,3\n";

        [Fact]
        public void UnBoligrafoPresenteAlInicioSeDescargaConvierteYVacia()
        {
            using (var ejecucion = new Ejecucion())
            {
                // The STF2 item is converted and then deleted, because noborrar is not given, so
                // two files remain: the converted PGC and the copied PGC.
                ejecucion.Conectar("PEN-1", ("a.stf2", Stf2), ("b.pgc", Pgc));
                ejecucion.Arrancar("\"" + ejecucion.Ruta("destino") + "\"");
                Ejecucion.Esperar(() => ejecucion.Destino().Length == 2 && ejecucion.Destino().Any(n => n.EndsWith("converted.pgc")), "los trazos guardados");
                string[] guardados = ejecucion.Destino();
                Assert.All(guardados, n => Assert.Matches(@"^PEN-1-\d+(converted\.pgc|\.pgc)$", n));
                string convertido = File.ReadAllText(Path.Combine(ejecucion.Ruta("destino"), guardados.Single(n => n.EndsWith("converted.pgc"))));
                // The expected conversion repeats the first point, 1,1, which matches the
                // AddStartDot option.
                Assert.StartsWith("PGC\n10.20.30.5 1,1 1,1 2,2", convertido);
                Assert.Equal(Pgc, File.ReadAllText(Path.Combine(ejecucion.Ruta("destino"), guardados.Single(n => !n.EndsWith("converted.pgc")))));
                // An empty pen folder shows that RemoveStrokes ran after saving.
                Ejecucion.Esperar(() => Directory.GetFiles(ejecucion.Ruta("app", "boligrafos", "PEN-1")).Length == 0, "el bolígrafo vaciado");
                string log = ejecucion.Log();
                Assert.Contains("Pen Type: Anoto Live Pen 2", log);
                Assert.Contains("INFO: Bolígrafo conectado: PEN-1 - 100% de batería", log);
                Assert.Contains("Carpeta de destino de los strokes: " + ejecucion.Ruta("destino"), log);
            }
        }

        [Fact]
        public void ConNoborrarElStf2QuedaJuntoASuPgc()
        {
            using (var ejecucion = new Ejecucion())
            {
                ejecucion.Conectar("PEN-2", ("a.stf2", Stf2));
                ejecucion.Arrancar("\"" + ejecucion.Ruta("destino") + "\" noborrar");
                Ejecucion.Esperar(() => ejecucion.Destino().Length == 2, "el STF2 y su PGC");
                string[] guardados = ejecucion.Destino();
                // This relies on the sorted order putting the kept STF2 name first, with its PGC
                // name derived by the same replacement the program uses.
                Assert.Equal(guardados[0].Replace(".stf2", "converted.pgc"), guardados[1]);
                Assert.Contains("No borrar STF2", ejecucion.Log());
            }
        }

        [Fact]
        public void LosBoligrafosQueSeConectanDespuesSeDescarganYSeOlvidanAlIrse()
        {
            using (var ejecucion = new Ejecucion())
            {
                ejecucion.Arrancar("\"" + ejecucion.Ruta("destino") + "\"");
                Ejecucion.Esperar(() => ejecucion.Log().Contains("Carpeta de destino"), "el inicio");
                // The 53-character item is skipped by the size rule, and the .stf2cifrado item is
                // copied unchanged, so only two files are expected.
                ejecucion.Conectar("PEN-3", ("b.pgc", Pgc), ("c.pgc", new string('x', 53)), ("d.stf2cifrado", new string('y', 53)));
                Ejecucion.Esperar(() => ejecucion.Destino().Length == 2, "los trazos del bolígrafo nuevo");
                Assert.Equal(Pgc, File.ReadAllText(Path.Combine(ejecucion.Ruta("destino"), ejecucion.Destino().Single(n => n.EndsWith(".pgc")))));
                Assert.Equal(new string('y', 53), File.ReadAllText(Path.Combine(ejecucion.Ruta("destino"), ejecucion.Destino().Single(n => n.EndsWith(".stf2cifrado")))));
                Assert.Contains("DATOS CIFRADOS", ejecucion.Log());
                // Only PEN-3 is listed, because PEN-4 connects later in this test.
                Assert.Equal("PEN-3", File.ReadAllText(ejecucion.Ruta("BoligrafosConectados.log")).Trim());
                Assert.Contains("Hora Actualizada", ejecucion.Log());

                // A pen with no files takes the empty-pen path, which logs "Bolígrafo Vacío" and
                // saves nothing.
                ejecucion.Conectar("PEN-4");
                Ejecucion.Esperar(() => ejecucion.Log().Contains("Bolígrafo Vacío"), "el bolígrafo vacío");
                Assert.Contains("INFO: Bolígrafo conectado: PEN-4", ejecucion.Log());

                // Removing the folder disconnects the pen; the count of saved files must stay at
                // two.
                Directory.Delete(ejecucion.Ruta("app", "boligrafos", "PEN-3"), true);
                Ejecucion.Esperar(() => ejecucion.Log().Contains("INFO: Bolígrafo desconectado. PEN-3"), "la desconexión");
                Assert.Equal(2, ejecucion.Destino().Length);
            }
        }

        [Fact]
        public void UnBoligrafoQueSeConectaDuranteOtraDescargaNoCambiaSusNombres()
        {
            using (var ejecucion = new Ejecucion())
            {
                ejecucion.Arrancar("\"" + ejecucion.Ruta("destino") + "\"");
                Ejecucion.Esperar(() => ejecucion.Log().Contains("Carpeta de destino"), "el inicio");
                // With 3000 items, PEN-5's download lasts long enough for PEN-6 to connect during
                // it. The lock makes PEN-6 wait, so every PEN-5 file keeps its own id in its name.
                ejecucion.Conectar("PEN-5", Enumerable.Range(0, 3000).Select(n => ("p" + n + ".pgc", Pgc)).ToArray());
                Ejecucion.Esperar(() => ejecucion.Log().Contains("Trazos guardados"), "la descarga de PEN-5");
                ejecucion.Conectar("PEN-6", ("b.pgc", Pgc));
                Ejecucion.Esperar(() => ejecucion.Destino().Length == 3001, "los trazos de los dos bolígrafos", 120);
                Assert.Equal(3000, ejecucion.Destino().Count(n => n.StartsWith("PEN-5-")));
            }
        }
    }
}
