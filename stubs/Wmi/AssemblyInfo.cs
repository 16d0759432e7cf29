// The MOF compiler stand-in writes schema into this repository.
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Galtarix.Capture.WmiProvider.MofCompilerInterop")]
