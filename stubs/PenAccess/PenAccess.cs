// Sustituto del acceso a bolígrafos de Anoto (Pen Access Framework), un dispositivo que no
// hay aquí. Cada carpeta bajo boligrafos\, junto a esta biblioteca, es un bolígrafo conectado
// con su id por nombre; sus ficheros son la memoria del bolígrafo, con el tipo según la
// extensión (.pgc 0, .pgc2 1, .stf2 2, .stf2cifrado 3). Una carpeta que aparece lanza
// PenConnected y una que se va, PenDisconnected. Solo tiene los miembros que llama GetStrokes.
namespace Anoto.Live.PenAccess.Common
{
    using System;
    using System.IO;

    public enum PropertyID { PenTime }

    public enum PenDataType { Pgc = 0, Pgc2 = 1, Stf2 = 2, Stf2Cifrado = 3 }

    public delegate void ApiProgressDelegate(IPen pen, int percent);

    public delegate void GetStrokesCallback(CallbackResult result, IPen pen, IPenData[] penStrokes, object customObject);

    public class CallbackResult
    {
        public bool Succeeded { get; internal set; }
        public Exception Error { get; internal set; }
    }

    public class PageAddress
    {
        private readonly string address;

        public PageAddress(string address) { this.address = address; }

        public override string ToString() { return address; }
    }

    public interface IPenProperties
    {
        object GetProperty(PropertyID id);
        void SetProperty(PropertyID id, object value);
    }

    public interface IPenData
    {
        PenDataType GetDataType();
        long GetDataSize();
        void SaveToFile(string fileName);
        Stream GetAsStream();
    }

    public interface IPenStrokesCommands
    {
        IPenData[] GetStrokes();
        void GetStrokes(GetStrokesCallback callback, object customObject);
        void RemoveStrokes();
    }

    public interface IPen
    {
        event ApiProgressDelegate Progress;
        string GetId();
        int GetBatteryStatus();
        string GetPenType();
        string GetFirmareVersion();
        IPenProperties PenProperties { get; }
        IPenStrokesCommands PenStrokes { get; }
    }

    public interface IPenStrokes { }

    public interface IPenMemory
    {
        long GetUsedMemory();
        long GetTotalMemory();
    }

    public interface IPenStrokesPages
    {
        PageAddress[] GetPageList();
    }
}

namespace Anoto.Live.PenAccess.Client
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Threading;
    using Anoto.Live.PenAccess.Common;

    public delegate void PenConnectedDelegate(IPen pen);

    public delegate void PenDisconnectedDelegate(IPen pen);

    /// <summary>Vigila boligrafos\ cada medio segundo.</summary>
    public class PenManager
    {
        public static readonly string Version = "sustituto 1.0";

        private static readonly string[] Extensiones = { ".pgc", ".pgc2", ".stf2", ".stf2cifrado" };

        private readonly string carpeta = Path.Combine(Path.GetDirectoryName(typeof(PenManager).Assembly.Location), "boligrafos");
        private readonly Dictionary<string, Pen> conectados = new Dictionary<string, Pen>();
        private readonly Timer vigilancia;

        public event PenConnectedDelegate PenConnected;
        public event PenDisconnectedDelegate PenDisconnected;

        public PenManager()
        {
            Directory.CreateDirectory(carpeta);
            foreach (string boligrafo in Directory.GetDirectories(carpeta))
            {
                conectados[boligrafo] = new Pen(boligrafo);
            }
            vigilancia = new Timer(Vigilar, null, 500, 500);
        }

        public IPen[] EnumeratePens()
        {
            lock (conectados)
            {
                return conectados.Values.ToArray<IPen>();
            }
        }

        private void Vigilar(object estado)
        {
            var llegados = new List<Pen>();
            var idos = new List<Pen>();
            lock (conectados)
            {
                string[] presentes = Directory.GetDirectories(carpeta);
                foreach (string boligrafo in presentes.Where(b => !conectados.ContainsKey(b)))
                {
                    conectados[boligrafo] = new Pen(boligrafo);
                    llegados.Add(conectados[boligrafo]);
                }
                foreach (string boligrafo in conectados.Keys.Except(presentes).ToList())
                {
                    idos.Add(conectados[boligrafo]);
                    conectados.Remove(boligrafo);
                }
            }
            llegados.ForEach(p => PenConnected?.Invoke(p));
            idos.ForEach(p => PenDisconnected?.Invoke(p));
        }

        private class Pen : IPen, IPenStrokes, IPenMemory, IPenStrokesPages, IPenProperties, IPenStrokesCommands
        {
            private readonly string carpeta;
            private object reloj = DateTime.UtcNow;

            public Pen(string carpeta) { this.carpeta = carpeta; }

            public event ApiProgressDelegate Progress;

            public string GetId() { return Path.GetFileName(carpeta); }
            /// <summary>
            /// Always 100 in this stub, whatever is in the folder, whereas a real pen reports its
            /// own battery state.
            /// </summary>
            public int GetBatteryStatus() { return 100; }
            public string GetPenType() { return "Anoto Live Pen 2"; }
            public string GetFirmareVersion() { return Version; }
            public IPenProperties PenProperties { get { return this; } }
            public IPenStrokesCommands PenStrokes { get { return this; } }

            /// <summary>
            /// The id is ignored: the stub keeps one value per pen, starting at the UTC time the
            /// Pen object was created. Every reconnection builds a new Pen, so a value set earlier
            /// is lost.
            /// </summary>
            public object GetProperty(PropertyID id) { return reloj; }
            public void SetProperty(PropertyID id, object value) { reloj = value; }

            private FileInfo[] Memoria()
            {
                return new DirectoryInfo(carpeta).GetFiles().Where(f => Extensiones.Contains(f.Extension.ToLowerInvariant())).OrderBy(f => f.Name).ToArray();
            }

            public IPenData[] GetStrokes()
            {
                FileInfo[] ficheros = Memoria();
                var datos = new List<IPenData>();
                for (int i = 0; i < ficheros.Length; i++)
                {
                    datos.Add(new PenData(ficheros[i].FullName, (PenDataType)Array.IndexOf(Extensiones, ficheros[i].Extension.ToLowerInvariant())));
                    Progress?.Invoke(this, (i + 1) * 100 / ficheros.Length);
                }
                return datos.ToArray();
            }

            public void GetStrokes(GetStrokesCallback callback, object customObject)
            {
                ThreadPool.QueueUserWorkItem(_ =>
                {
                    var resultado = new CallbackResult { Succeeded = true };
                    IPenData[] datos = new IPenData[0];
                    try { datos = GetStrokes(); }
                    catch (Exception e) { resultado.Succeeded = false; resultado.Error = e; }
                    callback(resultado, this, datos, customObject);
                });
            }

            public void RemoveStrokes()
            {
                foreach (FileInfo fichero in Memoria()) fichero.Delete();
            }

            public long GetUsedMemory() { return Memoria().Sum(f => f.Length); }
            /// <summary>
            /// Fixed at 4 MB in this stub rather than read from a pen, so GetUsedMemory can exceed
            /// it if the folder holds more.
            /// </summary>
            public long GetTotalMemory() { return 4 * 1024 * 1024; }

            /// <summary>Las direcciones de página de los trazos en memoria (primer campo de cada línea).</summary>
            public PageAddress[] GetPageList()
            {
                return Memoria().SelectMany(f => File.ReadAllLines(f.FullName).Skip(1))
                    .Select(l => l.Split(' ')[0]).Where(p => p.Split('.').Length == 4)
                    .Distinct().Select(p => new PageAddress(p)).ToArray();
            }
        }

        private class PenData : IPenData
        {
            private readonly byte[] contenido;
            private readonly PenDataType tipo;

            public PenData(string fichero, PenDataType tipo)
            {
                contenido = File.ReadAllBytes(fichero);
                this.tipo = tipo;
            }

            public PenDataType GetDataType() { return tipo; }
            public long GetDataSize() { return contenido.Length; }
            public void SaveToFile(string fileName) { File.WriteAllBytes(fileName, contenido); }
            public Stream GetAsStream() { return new MemoryStream(contenido); }
        }
    }
}
