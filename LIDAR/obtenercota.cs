using System;
using System.IO;
using System.Net;
using System.Xml.XPath;
using System.Collections.Generic;
using System.Reflection;
using System.Globalization;
using ConfigLoader;

namespace LIDAR
{
    /// <summary>
    /// Obtiene una cota de un punto dado mediante acceso WCS a servicio del CNIG
    /// </summary>
    /// <remarks>
    /// ObtenerCota se apoya en un fichero de configuración tipo XML que debe estar presente en el directorio de trabajo
    /// (directorio de la aplicación .NET que llama al método de la clase).
    /// Los ficheros de configuración pueden ser locales o remotos.
    /// </remarks>
    public class ObtenerCota
    {
        /// <summary>
        /// Indica el tipo de modelo a la hora de obtener la cota
        /// </summary>
        public enum ModeloLidar
        {
            /// <summary>MLS: Modelo Digital Superficie</summary>
            Suelo=0,
            /// <summary>MLT: Modelo Digital Terreno</summary>
            Vuelo=1
        }

        /// <summary>
        /// Indica el tipo de proyección de las coordenadas que se pasan a la aplicación
        /// </summary>
        public enum TipoSRS
        {
            /// <summary>ED-1950 huso 30 Norte y las latitudes y altitudes se expresan en grados sexagesimales, minutos sexagesimales y segundos sexagesimales, con dos decimales.</summary>
            EPSG23030,

            /// <summary>WGS-84, proyección del sistema de posicionamiento GPS. Las latitudes y longitudes se expresan en grados decimales, con 11 decimales.</summary>
            EPSG4326,

            /// <summary>ETRS-89 huso 30 Norte y las latitudes y altitudes se expresan en grados sexagesimales, minutos sexagesimales y segundos sexagesimales, con dos decimales</summary>
            EPSG25830,

            /// <summary>Google Mercator </summary>
            EPSG900913
        }

        #region Variables estáticas que se incializan/recuperan en getConfig()

        static private string pServiceURL;
        static private List<string> pAnnosLidar;
        static private System.Data.DataTable pTiposCotas;

        /// <summary>
        /// Años con información Modelo de Lidar cargado, tomados del fichero de configuración ajustado por el usuario.
        /// </summary>
        static public List<string> AnnosLidar
        {
            get
            {
                // Returns a copy so callers cannot change the list loaded from the settings file.
                return new List<string>(pAnnosLidar);
            }
        }
        /// <summary>
        /// Marco altimétrico con información cargada tomado del fichero de configuración.
        /// </summary>
        /// <remarks>
        /// Datatable devuelto tiene dos columnas,
        /// - texto : contiene el nombre del marco altimétrico para mostrar a usuario
        /// - tipo : contiene el nombre de tipo de cota empleado por el servicio WCS
        /// </remarks>
        static public System.Data.DataTable MarcoAltimetrico
        {
            get
            {
                // Returns a copy so callers do not share the filter or rows of the internal table.
                return pTiposCotas.Copy();
            }
        }

        /// <summary>
        /// Recupera de los ficheros de configuración los parámetros necesarios para la ejecución del proceso
        /// </summary>
        /// <remarks>Se ejecuta al inicializar la clase obteniendo los parámetors necesarios del fichero de configuracion</remarks>
        static private void getConfig()
        {
            var localConfig =new XPathDocument(getConfigFilePath());
            XPathNavigator xnav= localConfig.CreateNavigator();
            xnav.MoveToRoot();
            try {
                xnav.MoveToFirstChild();
                //si en el fichero de configuración indica un servicio WebSource, se recogerá la URL y consumirá ese servicio como un recurso local
                string webSource = xnav.GetAttribute("WebSource", string.Empty);
                // A remote settings file that cannot be read is ignored and the local file is used
                // instead. Only the root's WebSource attribute is consulted, and only from the
                // local file.
                try {
                    if (!string.IsNullOrEmpty(webSource)) {
                        var remoteConfig =new XPathDocument(webSource);
                        xnav= remoteConfig.CreateNavigator();
                    }
                }
                catch (Exception) {
                }
                //Recupera la URL del servicio WCS del CNIG
                xnav.MoveToRoot();
                // If ServiceURL is missing, SelectSingleNode returns null and the access throws.
                // That error is wrapped in a LidarException and stops the static constructor.
                pServiceURL = xnav.SelectSingleNode("/Configuration/ServiceURL").Value;
                //Recupera los años de la versión del PNOA Lidar cargados
                var versionNodes = xnav.Select("/Configuration/versions/version");
                pAnnosLidar = new List<string>();
                while (versionNodes.MoveNext()) {
                    pAnnosLidar.Add(versionNodes.Current.Value);
                }
                //Recupera valores del marco altimétrico
                var heightValueNodes = xnav.Select("/Configuration/height_values/value");
                pTiposCotas = new System.Data.DataTable();
                pTiposCotas.Columns.Add("tipo", typeof(string));
                pTiposCotas.Columns.Add("texto", typeof(string));
                while (heightValueNodes.MoveNext()) {
                    System.Data.DataRow drTipo = pTiposCotas.NewRow();
                    drTipo["tipo"] = heightValueNodes.Current.GetAttribute("z", "");
                    drTipo["texto"] = heightValueNodes.Current.Value;
                    pTiposCotas.Rows.Add(drTipo);
                }
            }
            catch (Exception ex) {
                throw new LidarException(ex.Message, ex);
            }
        }

        /// <summary>
        /// Any exception here surfaces as a TypeInitializationException. After that, every use of
        /// the class keeps failing for the life of the process.
        /// </summary>
        static ObtenerCota()
            // Inicializa en estático obteniendo variables del fich. de configuración
        {
            getConfig();
            return;
        }
        #endregion

        /// <summary>
        /// Recupera la ruta del documento de configuración.
        /// </summary>
        /// <remarks>Espera que el doc. de config. se llame "config" y se encuentre en el diretorio de la aplicación.</remarks>
        public static string getConfigFilePath()
        {
            Assembly thisAssembly = Assembly.GetExecutingAssembly();
            // Strips the text after the last '.' in the assembly path and appends "config".
            // Example: "C:\app\Lidar.dll" becomes "C:\app\Lidar.config". A path with no dot gives
            // a split of one element, so the whole path is removed and only "config" remains.
            return thisAssembly.Location.Substring(0, thisAssembly.Location.Length - thisAssembly.Location.Split('.')[thisAssembly.Location.Split('.').GetUpperBound(0)].Length) + "config";
        }
        /// <summary>
        /// Accede al servicio WCS del CNIG indicándole las coordenadas del punto
        /// </summary>
        /// <param name="X">Coordenada X del punto</param>
        /// <param name="Y">Coordenada Y  del punto</param>
        /// <param name="MarcoAltimetrico"> Tipo de cota deseada. Viene indicada dentro de las disponibles en el fichero de configuracion</param>
        /// <param name="TipoSRS"> Indica el sistema de referencia en el que vienen las coordenadas pasadas al método</param>
        /// <param name="ModeloLidar"> Tipo de Modelo de Lidar a considerar</param>
        /// <param name="Anno"> Año del mejor vuelo Lidar disponible</param>
        public static double getCota(double X, double Y, string MarcoAltimetrico, TipoSRS TipoSRS, ModeloLidar ModeloLidar, string Anno)
        {
            String ReqURL = pServiceURL;
            // A '?' at position 0 is not treated as an existing query string, so a second '?' is
            // appended in that case.
            if (ReqURL.IndexOf("?") > 0) {
                ReqURL += "&";
            }
            else {
                ReqURL += "?";
            }

            //coordenadas del punto, invariante para conversion correcta de comas decimales II
            ReqURL += "x=" + X.ToString(CultureInfo.InvariantCulture);
            ReqURL += "&y=" + Y.ToString(CultureInfo.InvariantCulture);

            //Vemos qué cota solicita: Como tengo un dataview en memoria de las cotas posibles cargadas en el config filtro por si el atributo está presente

            System.Data.DataView tiposCotaDV = pTiposCotas.DefaultView;
            // Single quotes are doubled so the value stays inside the DataView filter literal. A
            // null marco is treated as an empty string, which only matches a row whose "tipo" is
            // empty.
            tiposCotaDV.RowFilter = "tipo = '" + (MarcoAltimetrico ?? "").Replace("'", "''") + "'";

            // Exactly one matching row is required. Duplicate "z" values in the settings file make
            // every request for that datum fail, just like an unknown datum does.
            if (tiposCotaDV.Count == 1) {
                // The datum text is appended to the query without escaping. It is only accepted
                // when it matches a value from the settings file.
                ReqURL += "&z=" + MarcoAltimetrico;
            }
            else {
                //si no está el marco altimétrico, se lanza una excepción
                throw new LidarException(Config.Lang.getText4Key("LIDAR.BadCota"), null);
            }
            // The filter is cleared because DefaultView belongs to the shared static table.
            // Leaving it set would narrow any later use of that view. On the throw path above,
            // this line is not reached and the filter stays set.
            tiposCotaDV.RowFilter = "";
                
            //establecemos el sistema de referencia de trabajo
            switch (TipoSRS) {
                case TipoSRS.EPSG23030:
                    ReqURL += "&srs=epsg:23030";
                    break;
                case TipoSRS.EPSG25830:
                    ReqURL += "&srs=epsg:25830";
                    break;
                case TipoSRS.EPSG4326:
                    ReqURL += "&srs=epsg:4326";
                    break;
                case TipoSRS.EPSG900913:
                    ReqURL += "&srs=epsg:900913";
                    break;
                default:
                    throw new LidarException(Config.Lang.getText4Key("LIDAR.BadSRS"), null);
            }

            //establecemos el modelo de lidar a considerar: Superficie o Terreno
            if (ModeloLidar == ModeloLidar.Suelo) {
                ReqURL += "&l=s";

            }
            else if (ModeloLidar == ModeloLidar.Vuelo) {
                ReqURL += "&l=v";
            }
            else {
                throw new LidarException(Config.Lang.getText4Key("LIDAR.BadTipo"), null);
            }
            
            // Anno is appended as given, with no check against AnnosLidar and no escaping. A null
            // value appends an empty "a=".
            ReqURL += "&a="+Anno;

            //Pedimos al servicio la cota, volcamos en un double teniendo en cuenta la coma decimal y lo retornamos
            string strCota = getServiceResponse(ReqURL);
            
            double Result = 0;
            try {
                 // Commas become dots before parsing with the invariant culture, so "123,45" and
                 // "123.45" both give 123.45. Text with both a thousands separator and a decimal
                 // comma would not parse as intended.
                 Result = double.Parse(strCota.Replace(",", "."), CultureInfo.InvariantCulture);
            }
            catch (Exception) {
                // The raw service text is added to the message so a non-numeric reply, such as an
                // error page, can be seen. The original parse exception is not kept as the inner
                // exception.
                throw new LidarException(Config.Lang.getText4Key("LIDAR.BadResponseFormat") + "\r\n\r\n"+ strCota , null);
            }
            return Result;

        }

        /// <summary>
        /// Realiza la petición al WCS del CNIG 
        /// </summary>
        private static string getServiceResponse(string AccessURL)
        {
            try {
                //si estamos tras un proxy, le indicamos los parámetros de conexión
                WebRequest objRequest = WebRequest.Create(AccessURL);
                // Uses a non-short-circuit '&', so the service lookup runs even when the global
                // proxy setting is off.
                if ((Config.UseProxy & Config.Services.ItemById(Config.ActServiceID).UseProxy)) {
                    objRequest.PreAuthenticate = true;
                    if (!string.IsNullOrEmpty(Config.Services.getProxyBypassList())) {
                        // The bypass list is split on ';'. The true argument also bypasses the
                        // proxy for local addresses.
                        objRequest.Proxy = new WebProxy(Config.ProxyServer + ":" + Config.ProxyPort, true, Config.Services.getProxyBypassList().Split(';'));
                    }
                    else {
                        objRequest.Proxy = new WebProxy(Config.ProxyServer + ":" + Config.ProxyPort, true);
                    }

                    objRequest.Proxy.Credentials = new NetworkCredential(Config.ProxyUser, Config.ProxyPwd);
                    objRequest.Credentials = new NetworkCredential(Config.ProxyUser, Config.ProxyPwd);
                }
                // This sets the protocols process-wide, for every later connection in the
                // application, and it excludes TLS 1.0.
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;
                //pedimos al servicio
                using (HttpWebResponse objResponse = (HttpWebResponse)objRequest.GetResponse())
                // The response is read with StreamReader's default encoding detection. If
                // ReadToEnd throws, the using blocks still close the streams.
                using (StreamReader objSR = new StreamReader(objResponse.GetResponseStream())) {
                    string content = objSR.ReadToEnd();
                    //retornamos
                    return content;
                }
            }
            catch (Exception ex) {
                // Every failure, including HTTP error statuses raised by GetResponse, is rethrown
                // as a LidarException with the same message.
                throw new LidarException(ex.Message, ex);
            }

        }


    }
    /// <summary>
    /// Extiende el tipo Exception para enviar mensajes específicos del proceso
    /// </summary>
    public class LidarException : Exception
    {
        string pMessage;
        Exception pInnerException;

        public LidarException(string message, Exception InnerException) : base(message, InnerException)
        // Constructor
        {
            pMessage = message;
            pInnerException = InnerException;
        }

        /// <summary>
        /// Message returns the text that was passed in, never the base exception's text. A null
        /// message stays null.
        /// </summary>
        public override string Message
        // Redefinimos esta proiedad para enviar la notificación del error
        {
            get { return pMessage; }
        }

        /// <summary>
        /// This hides the base InnerException rather than overriding it. The base constructor is
        /// given the same inner exception, so code holding the object as an Exception sees it too.
        /// </summary>
        public new Exception InnerException
        // Objeto Exception englobado devuelto por el proceso que ha generado el error
        {
            get { return pInnerException; }
        }
    }
}
