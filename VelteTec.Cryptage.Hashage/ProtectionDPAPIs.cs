using System;
using System.Security.Cryptography;

namespace VelteTec.Securite.DPAPI.Net
{
    /// <summary>
    /// Protège des données avec DPAPI pour l'utilisateur courant : seul ce même utilisateur peut les relire,
    /// depuis n'importe quel processus.
    /// </summary>
    public static class ProtectionDPAPIs
    {
        public static byte[] ProtegerDonnees(byte[] donnees)
        {
            return ProtectedData.Protect(donnees, null, DataProtectionScope.CurrentUser);
        }

        public static byte[] DeprotegerDonnees(byte[] donnees)
        {
            return ProtectedData.Unprotect(donnees, null, DataProtectionScope.CurrentUser);
        }

        /// <summary>
        /// Remplace le tableau par sa version protégée et efface les octets en clair.
        /// ProtectionAPI.DeprotegerDonnees les rend.
        /// </summary>
        public static void ProtegerDonneesEnMemoire(ref byte[] donnees)
        {
            byte[] clair = donnees;
            donnees = ProtegerDonnees(clair);
            Array.Clear(clair, 0, clair.Length);
        }
    }
}
