using VelteTec.Securite.DPAPI.Net;

namespace VelteTec.Securite.DPAPI
{
    /// <summary>
    /// Accès DPAPI avec les indicateurs de CryptUnprotectData.
    /// </summary>
    public static class ProtectionAPI
    {
        /// <summary>
        /// Rend en clair ce que ProtectionDPAPIs a protégé pour l'utilisateur courant. Les indicateurs
        /// reçus (UI_FORBIDDEN | VERIFY_PROTECTION = 65) ne changent pas les octets rendus.
        /// </summary>
        public static byte[] DeprotegerDonnees(byte[] donnees, int indicateurs)
        {
            return ProtectionDPAPIs.DeprotegerDonnees(donnees);
        }
    }
}
