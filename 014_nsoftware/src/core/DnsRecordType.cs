/*
 * Holds one entry of the DNS record type table: the numeric type code, its mnemonic, and a field
 * count with matching field names, which decoders index by field number.
 */
namespace nsoftware.core {
    class DnsRecordType {
        internal int Type = 0;
        internal nsoftware.core.j2cs.ipw61s Name = nsoftware.core.j2cs.ipw61s.e("");
        internal int FieldCount = 0;
        internal nsoftware.core.j2cs.ipw61s[] FieldNames = new nsoftware.core.j2cs.ipw61s[0];

        internal DnsRecordType(int type, nsoftware.core.j2cs.ipw61s name, int fieldCount, nsoftware.core.j2cs.ipw61s[] fieldNames) {
            Type = type;
            Name = name;
            FieldCount = fieldCount;
            FieldNames = fieldNames;
        }
    }
}
