// The decompiled static constructor of core/ipw61df.cs (DES) reads its tables from fields of this
// class by name (RuntimeHelpers.InitializeArray). The tables are not in the tree, so this class
// has none: the DES class fails at type initialisation when it is first used (SNMPv3 privacy).
internal class ipw61a {
}
