' Build file: lets the VB test project reach Pronto's Friend members.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("VbTests")>
