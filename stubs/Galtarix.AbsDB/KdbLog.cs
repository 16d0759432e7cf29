// Stand-in for the admin database's object layer (Galtarix.AbsDB): the database log scope. While
// it lives the engine logs its database errors; the IKdoLib stand-in throws them to the caller
// instead, so the scope holds nothing to log.
using System;

namespace Galtarix.AbsDB
{
    public class KdbLog : IDisposable
    {
        public void Dispose()
        {
        }
    }
}
