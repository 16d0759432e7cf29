// Stand-in for the admin database's object layer (Galtarix.AbsDB): the administration module's
// session, which hands its plug-ins the open site database.
using System;
using Galtarix.IKdoLib;

namespace Galtarix.AbsDB
{
    public interface AbsAdminSession
    {
        IKdoDatabase GetKdoDatabase(string strActivate);
    }

    public class AbsAdminSessionClass : AbsAdminSession
    {
        /// <summary>The site's database, opened with the caller's activation password.</summary>
        public IKdoDatabase GetKdoDatabase(string strActivate)
        {
            IKdoDatabase oDatabase = new KdoDatabaseClass();
            oDatabase.ActivatePassword = strActivate;
            oDatabase.Open();
            return oDatabase;
        }
    }
}
