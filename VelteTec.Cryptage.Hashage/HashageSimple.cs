using System;
using System.Text;
using System.Runtime.InteropServices;
using System.Security;
using System.Security.Cryptography;
using VelteTec.Securite.DPAPI;

namespace VelteTec.Cryptage.Hashage
{
    /// <summary>
    /// Réalise un hashage de type SHA1. Aucune entrée logs ne devrait se faire dans
    /// cette DLL de bas-niveau. Les erreurs doivent être envoyées à l'exécutant.
    /// </summary>
    public class HashageSimple:ICryptage
    {
        /// <summary>
        /// Crée une empreinte unique (HASH) à partir d'une chaine de caractères. Le retour est encodé en base 64.
        /// </summary>
        /// <param name="source">La chaine à partir de laquelle vous désirez créer un HASH.</param>
        /// <returns>Le HASH en chaine de caractères.</returns>
        public string CreerHash(string source)
        {
            
            byte[] MDHash = null;           
            byte[] octets;
            SHA1CryptoServiceProvider sha1;

            UnicodeEncoding unicode = new UnicodeEncoding();
            //ENCODAGE DE LA VALEUR
            octets = unicode.GetBytes(source);

            //CREER LE HASH
            sha1 = new SHA1CryptoServiceProvider();

            MDHash = sha1.ComputeHash(octets);
            //CONVERTIR EN CHAINE
            return Convert.ToBase64String(MDHash);
        }
        /// <summary>
        /// Crée une empreinte unique (HASH) à partir de données protégées. Le retour est compatible a un binary(20)
        /// </summary>
        /// <param name="source">Les données protégées à partir desquelles vous désirez créer un HASH.</param>
        /// <returns>Le HASH en tableau d'octets.</returns>
        public byte[] CreerHash(byte[] source)
        {
            byte[] MDHash = null;
            byte[] aConvertir = null;            

            try
            {
                SHA1CryptoServiceProvider sha1;

                sha1 = new SHA1CryptoServiceProvider();

                aConvertir = ProtectionAPI.DeprotegerDonnees(source, 65);
               source=null;
                
                MDHash = sha1.ComputeHash(aConvertir);

                Array.Clear(aConvertir,0,aConvertir.Length);
                aConvertir = null;

                return MDHash;
                

            }
            finally
            {
                if (source != null)
                {
                    Array.Clear(source, 0, source.Length);
                    source = null;
                }
                if (aConvertir != null)
                {
                    Array.Clear(aConvertir, 0, aConvertir.Length);
                    aConvertir = null;
                }
            }


        }
        /// <summary>
        /// Crée une empreinte unique (HASH) à partir d'un mot de passe en SecureString, sur ses octets UTF-16
        /// comme les deux autres surcharges.
        /// </summary>
        /// <param name="source">Le mot de passe.</param>
        /// <returns>Le HASH en tableau d'octets.</returns>
        public byte[] CreerHash(SecureString source)
        {
            IntPtr ptr = Marshal.SecureStringToGlobalAllocUnicode(source);
            byte[] aConvertir = new byte[source.Length * 2];

            try
            {
                Marshal.Copy(ptr, aConvertir, 0, aConvertir.Length);

                return new SHA1CryptoServiceProvider().ComputeHash(aConvertir);
            }
            finally
            {
                Array.Clear(aConvertir, 0, aConvertir.Length);
                Marshal.ZeroFreeGlobalAllocUnicode(ptr);
            }
        }

        /// <summary>
        /// Rien à libérer : chaque CreerHash efface ses tampons avant de rendre la main.
        /// </summary>
        public void Dispose()
        {
        }
    }
}
