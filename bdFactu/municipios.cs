/*
 * Represents one municipality row with change notification, collections of the records that point
 * to it, and a display label that joins its name with its province's name. Static helpers share
 * one lazily loaded cache of every municipality, with its province, for turning a code into a
 * name. They also turn a free-text town name and a postal code into a municipality code. That step
 * tries exact postal-code and name matches first, then scores candidates from the province given
 * by the postal code's first two digits by word overlap. When no candidate scores high enough it
 * inserts a new municipality and postal-code link through a fresh context, so the caller still
 * gets a code back.
 */
#pragma warning disable CS1591

namespace bdFactu.db
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;
    using Microsoft.EntityFrameworkCore;
    using Microsoft.VisualBasic;
    using PropertyChanged;
    using renveVik.Extensiones;

    /// <summary>
    /// The weaver attribute sits alongside hand-written setters; each setter returns early when the
    /// new value equals the old one (ordinal comparison for strings, object.Equals for collections
    /// and the province), so handlers only hear real changes.
    /// </summary>
    [AddINotifyPropertyChangedInterface]
    public class municipios : INotifyPropertyChanged
    {
        public string CodigoMunicipio { get { return _codigoMunicipio; } set { if (string.Equals(_codigoMunicipio, value, StringComparison.Ordinal)) return; _codigoMunicipio = value; OnPropertyChanged(nameof(CodigoMunicipio)); } }

        /// <summary>
        /// Null until set; the lookups below treat a null code and an empty one as equal.
        /// </summary>
        private string _codigoMunicipio = null;

        public string CodigoProvincia { get { return _codigoProvincia; } set { if (string.Equals(_codigoProvincia, value, StringComparison.Ordinal)) return; _codigoProvincia = value; OnPropertyChanged(nameof(CodigoProvincia)); } }

        private string _codigoProvincia;

        /// <summary>
        /// This collection and the next one hold the same albaranes type, split into records whose
        /// loading municipality is this one and records whose unloading municipality is this one.
        /// </summary>
        public virtual System.Collections.Generic.ICollection<albaranes> albaranesCodigoMunicipioCargaNavigation { get { return _albaranesCarga; } set { if (object.Equals(_albaranesCarga, value)) return; _albaranesCarga = value; OnPropertyChanged(nameof(albaranesCodigoMunicipioCargaNavigation)); } }

        /// <summary>
        /// Collections start as empty lists, so code can add to them on a new instance before
        /// anything is loaded.
        /// </summary>
        private System.Collections.Generic.ICollection<albaranes> _albaranesCarga = new System.Collections.Generic.List<albaranes>();

        public virtual System.Collections.Generic.ICollection<albaranes> albaranesCodigoMunicipioDescargaNavigation { get { return _albaranesDescarga; } set { if (object.Equals(_albaranesDescarga, value)) return; _albaranesDescarga = value; OnPropertyChanged(nameof(albaranesCodigoMunicipioDescargaNavigation)); } }

        private System.Collections.Generic.ICollection<albaranes> _albaranesDescarga = new System.Collections.Generic.List<albaranes>();

        public virtual System.Collections.Generic.ICollection<almacenes> almacenes { get { return _almacenes; } set { if (object.Equals(_almacenes, value)) return; _almacenes = value; OnPropertyChanged(nameof(almacenes)); } }

        private System.Collections.Generic.ICollection<almacenes> _almacenes = new System.Collections.Generic.List<almacenes>();

        public virtual System.Collections.Generic.ICollection<codigospostales> codigospostales { get { return _codigospostales; } set { if (object.Equals(_codigospostales, value)) return; _codigospostales = value; OnPropertyChanged(nameof(codigospostales)); } }

        private System.Collections.Generic.ICollection<codigospostales> _codigospostales = new System.Collections.Generic.List<codigospostales>();

        public virtual System.Collections.Generic.ICollection<entidades> entidades { get { return _entidades; } set { if (object.Equals(_entidades, value)) return; _entidades = value; OnPropertyChanged(nameof(entidades)); } }

        private System.Collections.Generic.ICollection<entidades> _entidades = new System.Collections.Generic.List<entidades>();

        public virtual System.Collections.Generic.ICollection<eventos> eventos { get { return _eventos; } set { if (object.Equals(_eventos, value)) return; _eventos = value; OnPropertyChanged(nameof(eventos)); } }

        private System.Collections.Generic.ICollection<eventos> _eventos = new System.Collections.Generic.List<eventos>();

        public virtual System.Collections.Generic.ICollection<facturas> facturas { get { return _facturas; } set { if (object.Equals(_facturas, value)) return; _facturas = value; OnPropertyChanged(nameof(facturas)); } }

        private System.Collections.Generic.ICollection<facturas> _facturas = new System.Collections.Generic.List<facturas>();

        /// <summary>
        /// Raises PoblacionYProvincia as well, because that label is computed from this name and
        /// has no setter of its own to notify.
        /// </summary>
        public string Nombre { get { return _nombre; } set { if (string.Equals(_nombre, value, StringComparison.Ordinal)) return; _nombre = value; OnPropertyChanged(nameof(PoblacionYProvincia)); OnPropertyChanged(nameof(Nombre)); } }

        private string _nombre;

        public string DC { get { return _dc; } set { if (string.Equals(_dc, value, StringComparison.Ordinal)) return; _dc = value; OnPropertyChanged(nameof(DC)); } }

        private string _dc;

        /// <summary>
        /// Also notifies the provincias alias and the combined label, since both read this
        /// navigation.
        /// </summary>
        public virtual provincias CodigoProvinciaNavigation { get { return _codigoProvinciaNavigation; } set { if (object.Equals(_codigoProvinciaNavigation, value)) return; _codigoProvinciaNavigation = value; OnPropertyChanged(nameof(provincias)); OnPropertyChanged(nameof(PoblacionYProvincia)); OnPropertyChanged(nameof(CodigoProvinciaNavigation)); } }

        private provincias _codigoProvinciaNavigation;

        /// <summary>
        /// Read-only alias of CodigoProvinciaNavigation; its change notification comes from that
        /// setter.
        /// </summary>
        public provincias provincias => CodigoProvinciaNavigation;

        /// <summary>
        /// Process-wide cache filled on first use by ObtienePoblacion, ObtieneProvincia or
        /// ObtieneListaPoblaciones. Only ObtieneListaPoblaciones sorts by Nombre, so the list's
        /// order depends on which of them ran first. Municipalities inserted later by
        /// CrearNuevoMunicipio are not added to it.
        /// </summary>
        public static List<municipios> ListaPoblaciones { get; set; }

        /// <summary>
        /// Excluded from the weaver because the value is derived; the Nombre and
        /// CodigoProvinciaNavigation setters raise its change instead.
        /// </summary>
        [DoNotNotify] public string PoblacionYProvincia
        {
            get
            {
                try
                {
                    // Names are compared exactly, with null read as empty. Nombre "Madrid" in
                    // province "Madrid" gives "Madrid", while "Alcalá" in province "Madrid" gives
                    // "Alcalá (Madrid)".
                    if ((Nombre ?? "") == (provincias.Nombre ?? ""))
                    {
                        return Nombre;
                    }
                    else
                    {
                        return Nombre + " (" + provincias.Nombre + ")";
                    }
                }
                catch (Exception)
                {
                    // When the province is not loaded, reading its Nombre throws, and the label
                    // falls back to an empty string.
                    return "";
                }
            }
        } // En el caso de que la población sea igual a la provincia, solo devolvemos una vez el nombre

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// CallerMemberName fills the name only for calls made without an argument; the setters
        /// here pass nameof explicitly.
        /// </summary>
        protected void OnPropertyChanged([System.Runtime.CompilerServices.CallerMemberName] string propertyName = null)
        {
            OnPropertyChanged(new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Virtual so a derived type can intercept every notification; the null-conditional call
        /// does nothing when there are no subscribers.
        /// </summary>
        protected virtual void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
        {
            PropertyChanged?.Invoke(this, eventArgs);
        }

        /// <summary>
        /// Returns the municipality name for a code, or an empty string when no cached entry
        /// matches; a null code matches an entry whose code is null or empty.
        /// </summary>
        public static string ObtienePoblacion(string CodigoPoblacion)
        {
            if (ListaPoblaciones is null)
            {
                // The context is used only for this one load; every later call reuses the cache.
                tscFactu bd = tscFactu.NuevoContexto();
                // Include loads each municipality's province along with it, so ObtieneProvincia
                // and PoblacionYProvincia can read the province from the cached entities.
                ListaPoblaciones = bd.municipios.Include(x => x.CodigoProvinciaNavigation).ToList();
            }

            if (ListaPoblaciones.Any(x => (x.CodigoMunicipio ?? "") == (CodigoPoblacion ?? "")))
            {
                return ListaPoblaciones.First(x => (x.CodigoMunicipio ?? "") == (CodigoPoblacion ?? "")).Nombre;
            }
            else
            {
                return "";
            }
        }

        /// <summary>         
        /// Devuelve el nombre de la provincia a partir del código de la población         
        /// </summary>         
        /// <param name="CodigoPoblacion"></param>         
        /// <returns></returns> 
        public static string ObtieneProvincia(string CodigoPoblacion)
        {
            if (ListaPoblaciones is null)
            {
                tscFactu bd = tscFactu.NuevoContexto();
                ListaPoblaciones = bd.municipios.Include(x => x.CodigoProvinciaNavigation).ToList();
            }

            if (ListaPoblaciones.Any(x => (x.CodigoMunicipio ?? "") == (CodigoPoblacion ?? "")))
            {
                // Reads the province that the Include loaded when the cache was filled.
                return ListaPoblaciones.First(x => (x.CodigoMunicipio ?? "") == (CodigoPoblacion ?? "")).provincias.Nombre;
            }
            else
            {
                return "";
            }
        }

        /// <summary>         
        /// Devuelve la lista de poblaciones         
        /// </summary>         
        /// <returns></returns>         
        public static List<municipios> ObtieneListaPoblaciones()
        {
            // Returns the shared list itself, so a caller that changes it changes what every later
            // lookup sees.
            if (ListaPoblaciones is null)
            {
                tscFactu db = tscFactu.NuevoContexto();
                ListaPoblaciones = db.municipios.Include(x => x.CodigoProvinciaNavigation).OrderBy(x => x.Nombre).ToList();
            }

            return ListaPoblaciones;
        }

        /// <summary>
        /// Returns an empty string when Poblacion is empty, or when there is no single exact match
        /// and the postal code is not five characters long. Otherwise every candidate in the
        /// province is scored, and only a perfect 100 reuses an existing municipality, also linking
        /// the postal code to it. Any lower best score creates a new municipality.
        /// </summary>
        public static string ObtieneCodigoMunicipioMasCoincidente(tscFactu bd, string CodigoPostal, string Poblacion)
        {
            try
            {
                if (Poblacion.NothingAVacio() == "")
                {
                    return "";
                }

                // Both the postal code and the exact municipality name must match; when several
                // rows match, this path falls through to the scoring below.
                List<codigospostales> codigospostales = bd.codigospostales.Where(x => (x.CodigoPostal == CodigoPostal) & (x.CodigoMunicipioNavigation.Nombre == Poblacion)).ToList();

                if (codigospostales.Count == 1)
                {
                    return codigospostales[0].CodigoMunicipio;
                }
                else if (CodigoPostal.Length == 5)
                {
                    // The first two characters of a five-character postal code are taken as the
                    // province code, so "28001" gives "28".
                    string codigoprovincia = CodigoPostal.Substring(0, 2);

                    // Every postal-code row of every municipality in the province becomes a
                    // candidate, so a municipality with several postal codes is scored once per
                    // row.
                    codigospostales = bd.municipios.Where(x => x.CodigoProvincia == codigoprovincia).SelectMany(x => x.codigospostales).ToList();
                    int indexModelo = 0;
                    int ModeloPuntos = 0;
                    if (codigospostales.Count == 0)
                    {
                        return "";
                    }

                    // The first candidate is always taken, and a later one replaces it only with a
                    // strictly higher score, so ties keep the earliest candidate.
                    for (int i = 0; i <= (codigospostales.Count - 1); i++)
                    {
                        int puntos = ComparaPalabras(codigospostales[i].CodigoMunicipioNavigation.Nombre, Poblacion);
                        if ((i == 0) || (ModeloPuntos < puntos))
                        {
                            indexModelo = i;
                            ModeloPuntos = puntos;
                        }
                    }

                    // 100 means every word of each name appears in the other, as with "Alcalá de
                    // Henares" against "alcala de henares".
                    if (ModeloPuntos == 100)
                    {
                        // Links the given postal code to the matched municipality, so the next
                        // call with the same pair finds it through the exact query above.
                        CrearNuevoCodigoPostal(CodigoPostal, codigospostales[indexModelo].CodigoMunicipio);
                        return codigospostales[indexModelo].CodigoMunicipio;
                    }
                    else
                    {
                        // Anything short of a perfect word match inserts a new municipality in the
                        // province instead of reusing a close one.
                        return CrearNuevoMunicipio(CodigoPostal, Poblacion);
                    }
                }
                else
                {
                    return "";
                }
            }
            catch (Exception ex)
            {
                // Rewraps any failure with the same message and the original as the inner
                // exception, so callers catch a plain Exception.
                throw new Exception(ex.Message, ex);
            }
        }

        /// <summary>
        /// Uses a looser rule than the other overload. A single row for the postal code wins
        /// whatever its municipality name. The province fallback reads the in-memory LMunicipios.
        /// The best candidate is accepted from a score of 50 up, without adding a postal-code link
        /// for it.
        /// </summary>
        public static string ObtieneCodigoMunicipioMasCoincidente(tscFactu bd, List<codigospostales> CodigosPostales, List<municipios> LMunicipios, string CodigoPostal, string Poblacion)
        {
            try
            {

                // Buscamos los códigos postales existentes con ese código postal
                List<codigospostales> codigospostales = bd.codigospostales.Where(x => (x.CodigoPostal == CodigoPostal)).ToList();

                // A single postal-code row is returned even when its municipality name differs
                // from Poblacion.
                if ((codigospostales.Count == 1))
                {
                    // Si solo hay una coincidencia (Código pos-tal), devolvemos ese valor
                    return codigospostales[0].CodigoMunicipio;
                }
                else
                {
                    // With several rows, those rows stay the candidates; only when there are none
                    // is a five-character postal code widened to its province. An LMunicipios
                    // entry whose codigospostales collection is empty adds no candidates.
                    if ((codigospostales.Count == 0) && (CodigoPostal.Length == 5))
                    {
                        // En el caso de que no haya resultados y se trate de un codigo postal, buscamos en las poblaciones de la provincia
                        string codigoprovincia = CodigoPostal.Substring(0, 2);

                        codigospostales = LMunicipios.Where(x => x.CodigoProvincia == codigoprovincia).SelectMany(x => x.codigospostales).ToList();
                    }

                    //Aqui comprobamos si hay alguna coincidencia de nombre
                    if (bd.codigospostales.Any(x => (x.CodigoPostal == CodigoPostal) & (x.CodigoMunicipioNavigation.Nombre == Poblacion)))
                    {
                        //Asignamos la población a la dirección mediante el código postal
                        return bd.codigospostales.First(x => (x.CodigoPostal == CodigoPostal) & (x.CodigoMunicipioNavigation.Nombre == Poblacion)).CodigoMunicipio;
                    }
                    else
                    {
                        // Buscamos en la lista la población con mayor coincidencia de nombre
                        int indexModelo = 0;
                        int ModeloPuntos = 0;
                        // With no candidates at all, for instance a short postal code with no
                        // rows, the result is empty and nothing is created.
                        if (codigospostales.Count == 0)
                        {
                            return "";
                        }

                        // As in the other overload, ties keep the earliest candidate.
                        for (int i = 0; i <= (codigospostales.Count - 1); i++)
                        {
                            int puntos = ComparaPalabras(codigospostales[i].CodigoMunicipioNavigation.Nombre, Poblacion);
                            if ((i == 0) || (ModeloPuntos < puntos))
                            {
                                indexModelo = i;
                                ModeloPuntos = puntos;
                            }

                        }

                        // Requires at least half of all words across both names to match. "San
                        // Martín de Valdeiglesias" against "San Martin" has 4 and 2 words and 2
                        // matches each way, so 400 / 6 = 66 and the existing municipality is used.
                        if (ModeloPuntos > 49)
                        {
                            return codigospostales[indexModelo].CodigoMunicipio;
                        }
                        else
                        {
                            // Below 50, a new municipality is inserted under the province given by
                            // this postal code's first two characters.
                            return CrearNuevoMunicipio(CodigoPostal, Poblacion);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message, ex);
            }
        }
        /// <summary>
        /// Returns the new code, or an empty string when the name is empty. Codes are the two-digit
        /// province, a letter and two digits, continuing from the highest existing code in the
        /// province.
        /// </summary>
        private static string CrearNuevoMunicipio(string CodigoPostal, string Municipio)
        {
            if (Municipio.NothingAVacio() == "")
            {
                return "";
            }

            tscFactu bd = tscFactu.NuevoContexto();
            string codpro = CodigoPostal.Substring(0, 2);
            // Needs at least one municipality already in the province; First throws on an empty
            // result.
            municipios munmax = bd.municipios.Where(x => x.CodigoProvincia == codpro).OrderByDescending(x => x.CodigoMunicipio).First();
            char ult;
            int ult2 = 0;
            // A digit in third position marks a plain numeric code, so the lettered series starts
            // at A00, and "28079" gives "28A00".
            if ("0123456789".Contains(munmax.CodigoMunicipio.Substring(2, 1)))
            {
                ult = 'A';
                ult2 = 0;
            }
            else
            {
                // A letter in third position continues its series: "28A05" gives "28A06", and
                // "28A99" rolls over to "28B00" through the next character code.
                ult = char.Parse(munmax.CodigoMunicipio.Substring(2, 1));
                ult2 = int.Parse(munmax.CodigoMunicipio.Substring(3)) + 1;
                if (ult2 > 99)
                {
                    ult = (char)(Strings.AscW(ult) + 1);
                    ult2 = 0;
                }
            }

            // PadLeft keeps the number at two digits, so 6 becomes "06".
            string codmun = codpro + ult + ult2.ToString().PadLeft(2, char.Parse("0"));
            // ExecuteSqlRaw sends the {0}-style arguments as parameters rather than pasting them
            // into the SQL text. The municipality row is inserted before the postal-code row that
            // refers to it.
            bd.Database.ExecuteSqlRaw("INSERT INTO municipios (`CodigoMunicipio`, `CodigoProvincia`, `Nombre`) VALUES ({0}, {1}, {2})", codmun, codpro, Municipio);
            bd.Database.ExecuteSqlRaw("INSERT INTO codigospostales (`CodigoMunicipio`, `CodigoPostal`) VALUES ({0}, {1})", codmun, CodigoPostal);
            return codmun;
        }

        /// <summary>
        /// Adds the postal code to an existing municipality unless that exact pair is already
        /// stored, so repeated calls leave a single row.
        /// </summary>
        private static void CrearNuevoCodigoPostal(string CodigoPostal, string CodigoMunicipio)
        {
            tscFactu bd = tscFactu.NuevoContexto();
            bool Existe = bd.codigospostales.Any(x => (x.CodigoMunicipio == CodigoMunicipio) & (x.CodigoPostal == CodigoPostal));
            if (!Existe)
            {
                bd.Database.ExecuteSqlRaw("INSERT INTO codigospostales (`CodigoMunicipio`, `CodigoPostal`) VALUES ({0}, {1})", CodigoMunicipio, CodigoPostal);
            }
        }

        /// <summary>
        /// Returns the share of shared words between two names, counting matches in both directions
        /// over the total word count, with integer division.
        /// </summary>
        private static int ComparaPalabras(string Cadena1, string Cadena2)
        {
            try
            {
                // Lowercases, strips acute accents from vowels, turns parentheses and hyphens into
                // word breaks and removes double quotes and commas, so "Vilanova i la Geltrú" and
                // "vilanova i la geltru" compare equal.
                Cadena1 = Cadena1.ToLower().Replace("á", "a").Replace("é", "e").Replace("í", "i").Replace("ó", "o").Replace("ú", "u").Replace("Ñ", "ñ").Replace("(", " ").Replace(")", " ").Replace("\"", "").Replace("-", " ").Replace(",", string.Empty).Trim();
                Cadena2 = Cadena2.ToLower().Replace("á", "a").Replace("é", "e").Replace("í", "i").Replace("ó", "o").Replace("ú", "u").Replace("Ñ", "ñ").Replace("(", " ").Replace(")", " ").Replace("\"", "").Replace("-", " ").Replace(",", string.Empty).Trim();
                // Splitting on single spaces leaves empty entries where spaces repeat, and the
                // filter drops them.
                var Split1 = Cadena1.Split(" ").Where(X => X != "");
                var Split2 = Cadena2.Split(" ").Where(X => X != "");
                int Matches = 0;

                // Repeated words each count: "a a" against "a" gives 2 + 1 = 3 matches over 3
                // words, which is 100.
                foreach (string Palabra in Split1)
                {
                    if (Split2.Contains(Palabra))
                        Matches += 1;
                }

                foreach (string Palabra in Split2)
                {
                    if (Split1.Contains(Palabra))
                        Matches += 1;
                }
                // "Villanueva del Pardillo" against "Villanueva" gives (1 + 1) * 100 / 4 = 50, the
                // threshold the second overload accepts.
                return (Matches * 100) / (Split1.Count() + Split2.Count());

            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message, ex);
            }
        }
    }
}
