using System;
using System.Security;

namespace VelteTec.Cryptage
{
    /// <summary>
    /// Crée des empreintes à partir d'un mot de passe, sous forme de SecureString ou de données protégées.
    /// </summary>
    public interface ICryptage : IDisposable
    {
        byte[] CreerHash(SecureString source);

        byte[] CreerHash(byte[] source);
    }
}
