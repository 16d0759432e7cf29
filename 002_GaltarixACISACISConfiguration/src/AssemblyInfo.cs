// 003 (ACISRemote) releases its database objects through this part's ComDisposer.
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Galtarix.ACIS.Remote")]
