/*
 * Builds a DNS query for a domain name, passes its bytes to the inherited dy call, and parses the
 * reply packet given to c7 into per-record offsets, types and TTLs. p writes the header, the
 * label-encoded question and the type and class bytes. c7 reads the header counts and RCODE, walks
 * past the questions, and stores where each resource record's name and data start, up to 256
 * records. Accessors select records by a 1-based number within the section chosen by cv, and hk
 * decodes fields on demand from the stored response bytes using recordTypes. i7 and c8 forward
 * results to the ipw61do owner when there is one.
 */
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core {

    /// <summary>The DNS client component is used to perform DNS queries.</summary>
    class ipw61n : ipw61d8 {
        /// <summary>
        /// Set only when the constructor's parent is an ipw61do; while it is null, i7 and c8
        /// forward nothing.
        /// </summary>
        private ipw61do owner;

        /// <summary>
        /// Lookup table from DNS type code to mnemonic and field names. cx, c0 and c3 search it
        /// linearly by Type, and FieldNames is indexed by fieldIndex minus one. Codes 22 to 27 and
        /// 29 to 32 are absent, so such records report zero fields and an empty type name. The PTR
        /// field and RP's second field have empty names.
        /// </summary>
        private DnsRecordType[] recordTypes = new DnsRecordType[] {new DnsRecordType(1, ipw61s.e("A"), 1, new ipw61s[1] { ipw61s.e("ADDRESS") }),
            new DnsRecordType(2, ipw61s.e("NS"), 1, new ipw61s[1] { ipw61s.e("DNAME") }),
            new DnsRecordType(3, ipw61s.e("MD"), 1, new ipw61s[1] { ipw61s.e("MADNAME") }),
            new DnsRecordType(4, ipw61s.e("MF"), 1, new ipw61s[1] { ipw61s.e("MADNAME") }),
            new DnsRecordType(5, ipw61s.e("CNAME"), 1, new ipw61s[1] { ipw61s.e("CNAME") }),
            new DnsRecordType(6, ipw61s.e("SOA"), 7, new ipw61s[7] { ipw61s.e("MNAME"), ipw61s.e("RNAME"), ipw61s.e("SERIAL"), ipw61s.e("REFRESH"), ipw61s.e("RETRY"), ipw61s.e("EXPIRE"), ipw61s.e("MINIMUM") }),
            new DnsRecordType(7, ipw61s.e("MB"), 1, new ipw61s[1] { ipw61s.e("MADNAME") }),
            new DnsRecordType(8, ipw61s.e("MG"), 1, new ipw61s[1] { ipw61s.e("MGMNAME") }),
            new DnsRecordType(9, ipw61s.e("MR"), 1, new ipw61s[1] { ipw61s.e("NEWNAME") }),
            new DnsRecordType(10, ipw61s.e("NULL"), 0, new ipw61s[0] {}),
            new DnsRecordType(11, ipw61s.e("WKS"), 3, new ipw61s[3] { ipw61s.e("ADDRESS"), ipw61s.e("PROTOCOL"), ipw61s.e("SERVICEMAP") }),
            new DnsRecordType(12, ipw61s.e("PTR"), 1, new ipw61s[1] { ipw61s.e("") }),
            new DnsRecordType(13, ipw61s.e("HINFO"), 2, new ipw61s[2] { ipw61s.e("CPU"), ipw61s.e("OS") }),
            new DnsRecordType(14, ipw61s.e("MINFO"), 2, new ipw61s[2] { ipw61s.e("RMAILBX"), ipw61s.e("EMAILBX") }),
            new DnsRecordType(15, ipw61s.e("MX"), 2, new ipw61s[2] { ipw61s.e("PREFERENCE"), ipw61s.e("EXCHANGE") }),
            new DnsRecordType(16, ipw61s.e("TXT"), 1, new ipw61s[1] { ipw61s.e("TXT") }),
            new DnsRecordType(17, ipw61s.e("RP"), 2, new ipw61s[2] { ipw61s.e("MBOXDNAME"), ipw61s.e("") }),
            new DnsRecordType(18, ipw61s.e("AFSDB"), 2, new ipw61s[2] { ipw61s.e("SUBTYPE"), ipw61s.e("HOSTNAME") }),
            new DnsRecordType(19, ipw61s.e("X25"), 1, new ipw61s[1] { ipw61s.e("PSDNADDRESS") }),
            new DnsRecordType(20, ipw61s.e("ISDN"), 1, new ipw61s[1] { ipw61s.e("ISDNADDRESS") }),
            new DnsRecordType(21, ipw61s.e("RT"), 2, new ipw61s[2] { ipw61s.e("PREFERENCE"), ipw61s.e("INTERMEDIATE") }),
            new DnsRecordType(28, ipw61s.e("AAAA"), 1, new ipw61s[1] { ipw61s.e("ADDRESS") }),
            new DnsRecordType(33, ipw61s.e("SRV"), 4, new ipw61s[4] { ipw61s.e("PRIORITY"), ipw61s.e("WEIGHT"), ipw61s.e("PORT"), ipw61s.e("TARGET") })
        };

        /// <summary>The domain name to query.</summary>
        private ipw61s domainName = ipw61bp.d;
        /// <summary>The record type requested by the query.</summary>
        private int queryType = 1;

        /// <summary>Causes the query to request a recursive response from the server.</summary>
        private bool recursive = true;

        /// <summary>The field index used when reading record fields.</summary>
        private int fieldIndex = 1;
        /// <summary>Specifies the current record source.</summary>
        private int recordSource = 0;
        /// <summary>Number of records in each section of the DNS message.</summary>
        private int[] recordCounts = new int[3];

        /// <summary>The status code returned by the server.</summary>
        private int status = 0;
        /// <summary>'OK' or an error message describing the status.</summary>
        private ipw61s statusDescription = ipw61bp.d;

        /// <summary>Raw byte data container for the response.</summary>
        private ipw61j response = new ipw61j();
        /// <summary>Raw byte data container for a parsed name.</summary>
        private ipw61j nameBuffer = new ipw61j();
        /// <summary>Raw byte data container for a parsed field.</summary>
        private ipw61j fieldBuffer = new ipw61j();

        /// <summary>Type of individual records.</summary>
        private int[] recordTypeCodes = new int[256];
        /// <summary>Time to live of individual records.</summary>
        private int[] recordTtls = new int[256];
        /// <summary>Index in response where the name of each record begins.</summary>
        private int[] nameOffsets = new int[256];
        /// <summary>Index in response where the data of each record begins.</summary>
        private int[] dataOffsets = new int[256];

        /// <summary>Creates an instance of the component.</summary>
        public ipw61n(object parent, object context) : base(parent, context) {
            // Only an ipw61do parent is kept as owner; any other parent leaves events unforwarded.
            if (parent is ipw61do) {
                owner = (ipw61do)parent;
            }
            // Reset does not touch recursive, so this ce(true) call decides the initial
            // recursion-desired setting.
            ce(true);
            Reset();
            // An ipw61bn thrown by cj(true) is swallowed so construction still completes.
            try {
                cj(true);
            } catch (ipw61bn) {
            }
        }

        /// <summary>
        /// Restores defaults of status 0, field 1, answer section and query type 1, and zeroes all
        /// 256 per-record slots and the three section counts. domainName, recursive and the
        /// response bytes are left as they are.
        /// </summary>
        private void Reset() {
            status = 0;
            statusDescription = ipw61bp.d;
            fieldIndex = 1;
            recordSource = 0;
            queryType = 1;
            for (int index = 0; index < 256; index++) {
                recordTypeCodes[index] = 0;
                recordTtls[index] = 0;
                nameOffsets[index] = 0;
                dataOffsets[index] = 0;
            }
            recordCounts[0] = 0;
            recordCounts[1] = 0;
            recordCounts[2] = 0;
        }

        /// <summary>Performs a DNS Query.</summary>
        /// <returns>void</returns>
        public void p(ipw61s name) {
            // The matching ipw61g.c call in the finally block pairs with this one on every exit,
            // including the early returns and thrown errors below.
            nsoftware.core.j2cs.ipw61g.d(((ipw61bp)this).s);
            try {
                // Clearing the description matters because the wait loop below keeps calling hc
                // until statusDescription changes, and c7 assigns "OK" or an error text to it.
                statusDescription = ipw61bp.d;
                domainName = name;
                // domainName is already updated at this point, so eh reports the empty name even
                // though no query is built.
                if (domainName.s() == 0) {
                    cg(false);
                    return;
                }
                ipw61s message;
                // Error 224 is raised when ej() reports zero, before any packet is built.
                if (ej().s() == 0) {
                    message = ipw61s.e("Could not determine DNS Server address. Please supply in DNSServer property.");
                    throw new ipw61bn(224, message);
                }
                if (!c2()) {
                    cg(true);
                }
                ipw61j query = new ipw61j();
                // The header follows the DNS message layout: the ID from base.c, high byte first
                // (0x1234 gives 0x12 then 0x34), then a flags byte whose lowest bit is RD, a zero
                // flags byte, and four 16-bit counts where only the question count is 1.
                query.a((byte)((base.c & 0xFF00) >> 8));
                query.a((byte)(base.c & 0xFF));             // Message ID
                query.a((byte)(recursive ? 1 : 0));         // Recursion Desired
                query.a(0);
                query.a(0);
                query.a(1);                                 // Questions = 1
                query.a(0);
                query.a(0);                                 // Answer RRs = 0
                query.a(0);
                query.a(0);                                 // Authority RRs = 0
                query.a(0);
                query.a(0);                                 // Additional RRs = 0
                int position = 0;
                int labelStart;
                byte[] nameBytes = ipw61b2.t(this.domainName);
                while (position < nameBytes.Length) {
                    labelStart = position;
                    while (position < nameBytes.Length && nameBytes[position] != (byte)'.') {
                        position++;
                    }
                    query.a((byte)(position - labelStart));
                    query.e(nameBytes, labelStart, position);
                    // Stepping over the dot starts the next label after it; a trailing dot ends
                    // the loop without adding an empty label.
                    if (position < nameBytes.Length) {
                        position++;
                    }
                }
                // The zero after the last label ends the encoded name. QTYPE's high byte is
                // written as 0 and its low byte is queryType cast to byte, so type 33 (SRV) goes
                // out as 0x00 0x21. QCLASS is 0x00 0x01, class IN.
                query.a(0);
                query.a(0);
                query.a((byte)queryType);                   // QTYPE
                query.a(0);                                 // QCLASS = IN
                query.a(1);
                // The ID advances after each query and is masked to 15 bits, so 32767 wraps to 0
                // for the next query.
                base.c++;
                base.c &= 32767;
                az();
                dy(query.ab());
                // When ab() returns zero, p returns right after dy without waiting for a reply.
                if (ab() == 0) {
                    return;
                }
                while (statusDescription.s() == 0) {
                    hc();
                }
                if (statusDescription.s() == 0) {
                    ipw61s timeoutMessage = ipw61s.e("Timeout.");
                    throw new ipw61bn(201, timeoutMessage);
                }
            } finally {
                nsoftware.core.j2cs.ipw61g.c(((ipw61bp)this).s);
            }
        }

        /// <summary>
        /// Maps a 1-based record number within the current section to a 0-based slot in the shared
        /// arrays, which c7 fills with answers first, then authority records, then additional
        /// records. With 2 answers and 3 authority records, record 1 of source 1 maps to slot 2+1-1
        /// = 2. Callers range-check with c5 first. The default branch applies only to a
        /// recordSource outside 0 to 2, which cv rejects.
        /// </summary>
        private int RecordOffset(int record) {
            int offset;
            switch (recordSource) {
                case 0:
                    offset = record - 1;
                    break;
                case 1:
                    offset = recordCounts[0] + record - 1;
                    break;
                case 2:
                    offset = recordCounts[0] + recordCounts[1] + record - 1;
                    break;
                default:
                    offset = record;
                    break;
            }
            return offset;
        }

        /// <summary>Sets the remote host, closing the socket first if it is open.</summary>
        /// <returns>void</returns>
        public void o(ipw61s host) {
            // cg(false) runs only while c2() is true, and it runs before base.o receives the new
            // host.
            if (c2()) {
                cg(false);
            }
            base.o(host);
        }

        /// <summary>Returns the number of records in the current record source.</summary>
        /// <returns>integer</returns>
        public int eg() {
            // c7 clamps these counts to the records it actually parsed, so a count can be lower
            // than the header's count for a truncated packet or a reply with over 256 records.
            int count = this.recordCounts[this.recordSource];
            return count;
        }

        /// <summary>Checks if the specified record index is valid for the current record source.</summary>
        /// <returns>void</returns>
        public void c5(int record) {
            // Record numbers are 1-based. Zero, negatives and anything past eg() for the current
            // source raise error 220. Every per-record accessor reaches this check before it reads
            // the slot arrays.
            if (record < 1 || record > eg()) {
                ipw61s message = ipw61s.e("Invalid record index (out of range).");
                throw new ipw61bn(220, message);
            }
        }

        /// <summary>Data of the specified record in the current record source.</summary>
        /// <returns>byte[]</returns>
        /// <remarks>This is the raw data and may contain multiple fields, and zero terminations.</remarks>
        public byte[] cz(int record) {
            // Field 0 takes the early branch in hk, which returns response.o at the position just
            // past the record's RDLENGTH, for any record type.
            byte[] data = hk(record, 0);
            return data;
        }

        /// <summary>Sets the record type to query for.</summary>
        /// <returns>void</returns>
        public void cy(int type) {
            // Read by p when it writes QTYPE; the constructor's Reset sets it to 1 (A).
            queryType = type;
        }

        /// <summary>Returns the record type to query for.</summary>
        /// <returns>integer</returns>
        public int ee() {
            int type = queryType;
            return type;
        }

        /// <summary>Returns the domain name of the last query.</summary>
        /// <returns>ipw61s</returns>
        public ipw61s eh() {
            // p assigns this before checking for an empty name, so it reflects the last call even
            // when nothing was sent.
            ipw61s name = domainName;
            return name;
        }

        /// <summary>Sets whether the server is asked to resolve the query recursively.</summary>
        /// <returns>void</returns>
        public void ce(bool value) {
            // p reads this when it sets the RD bit of the header.
            recursive = value;
        }

        /// <summary>Returns whether the server is asked to resolve the query recursively.</summary>
        /// <returns>boolean</returns>
        public bool ec() {
            bool value = recursive;
            return value;
        }

        /// <summary>The status returned from the server as part of the response.</summary>
        /// <returns>integer</returns>
        /// <remarks>'Bad formatted DNS packet' = 1,
        /// 'Server failed to complete the DNS request' = 2,
        /// 'Domain name referenced in the query does not exist' = 3,
        /// 'Function for specified name not supported' = 4,
        /// 'Server refused to perform the specified operation' = 5,
        /// 'No records were found' = 100
        /// </remarks>
        public int ei() {
            // Holds the RCODE that c7 takes from the low four bits of header byte 3, or 100 when a
            // successful reply carries no records. p does not clear it before a new query.
            int code = status;
            return code;
        }

        /// <summary>A message of explanation of the status.</summary>
        /// <returns>ipw61s</returns>
        public ipw61s d8() {
            // p clears it before each query; c7 sets it to "OK", an RCODE text or the no-records
            // text.
            ipw61s description = statusDescription;
            return description;
        }

        /// <summary>Returns the field index used when reading record fields.</summary>
        /// <returns>integer</returns>
        public int ef() {
            int index = fieldIndex;
            return index;
        }

        /// <summary>Sets the field index used when reading record fields.</summary>
        /// <returns>void</returns>
        public void c4(int index) {
            // Not range-checked here. c3 gives an empty name for indexes outside the type's field
            // count, and hk rejects values above each type's field count with error 221.
            fieldIndex = index;
        }

        /// <summary>Returns the currently selected record source.</summary>
        /// <returns>integer</returns>
        /// <remarks>0 for answer records, 1 for authority records, 2 for additional records.</remarks>
        public int ed() {
            int source = recordSource;
            return source;
        }

        /// <summary>Sets the source where records are retrieved from.</summary>
        /// <returns>void</returns>
        public void cv(int source) {
            // Values other than 0, 1 and 2 raise error 222 and leave the current source unchanged.
            if (source < 0 || source > 2) {
                ipw61s message = ipw61s.e("Invalid record source.");
                throw new ipw61bn(222, message);
            }
            recordSource = source;
        }

        /// <summary>Returns the domain name of the specified record (from current Source).</summary>
        /// <returns>ipw61s</returns>
        public ipw61s c1(int record) {
            c5(record);
            int offset = nameOffsets[RecordOffset(record)];
            ipw61s name;
            // An offset is zero only for a slot c7 has not filled, because parsed record names
            // start at byte 12 or later.
            if (offset == 0) {
                name = ipw61s.e("");
            } else {
                // These two calls do what ReadName does, here on the shared nameBuffer.
                nameBuffer.y();
                ParseName(response, offset, nameBuffer);
                name = nameBuffer.z();
            }
            return name;
        }

        /// <summary>Returns the type of the specified record (from current Source).</summary>
        /// <returns>integer</returns>
        public int c2(int record) {
            // This overload takes a record number; the parameterless c2() used in p and o is a
            // different member.
            c5(record);
            int type = recordTypeCodes[RecordOffset(record)];
            return type;
        }

        /// <summary>Returns the time to live of the specified record (from current Source).</summary>
        /// <returns>integer</returns>
        public int cw(int record) {
            c5(record);
            int ttl = recordTtls[RecordOffset(record)];
            return ttl;
        }

        /// <summary>Returns the number of fields of the specified record's type.</summary>
        /// <returns>integer</returns>
        public int cx(int record) {
            // c2(record) also performs the range check. Type 0, or a code absent from recordTypes,
            // gives 0; an MX record gives 2.
            int type = c2(record);
            int count = 0;
            if (type != 0) {
                for (int index = 0; index < recordTypes.Length; index++) {
                    if (this.recordTypes[index].Type == type) {
                        count = this.recordTypes[index].FieldCount;
                        break;
                    }
                }
            }
            return count;
        }

        /// <summary>Returns the type name of the specified record, in string form.</summary>
        /// <returns>ipw61s</returns>
        public ipw61s c0(int record) {
            // Unknown or zero type codes give an empty name rather than an error, unlike hk.
            int type = c2(record);
            ipw61s typeName = ipw61s.e("");
            if (type != 0) {
                for (int index = 0; index < recordTypes.Length; index++) {
                    if (this.recordTypes[index].Type == type) {
                        typeName = this.recordTypes[index].Name;
                        break;
                    }
                }
            }
            return typeName;
        }

        /// <summary>Returns the name of the current field of the specified record, if the record type is known to have this field.</summary>
        /// <returns>ipw61s</returns>
        public ipw61s c3(int record) {
            // The field is chosen by the current fieldIndex, not by a parameter. For an MX record,
            // fieldIndex 2 gives EXCHANGE and fieldIndex 3 gives an empty name.
            int type = c2(record);
            ipw61s fieldName = ipw61s.e("");
            if (type != 0) {
                for (int index = 0; index < recordTypes.Length; index++) {
                    if (this.recordTypes[index].Type == type) {
                        if (fieldIndex >= 1 && fieldIndex <= this.recordTypes[index].FieldCount) {
                            fieldName = this.recordTypes[index].FieldNames[fieldIndex - 1];
                        }
                        break;
                    }
                }
            }
            return fieldName;
        }

        /// <summary>Returns the current field value of the specified record.</summary>
        /// <returns>byte[]</returns>
        public byte[] cu(int record) {
            // The field decoded is whatever c4 last set; an index of 0 returns the raw data just
            // as cz does.
            byte[] value = hk(record, ef());
            return value;
        }

        /// <summary>Returns the processed field data from the specified DNS record, based on what type the record is.</summary>
        /// <returns>byte[]</returns>
        /// <remarks>Field 0 returns the raw record data.</remarks>
        public byte[] hk(int record, int field) {
            // Decodes one field (1-based, 0 for raw data) of a record in the current source,
            // starting from the position c7 stored. For multi-field types, nested checks parse
            // each earlier field in turn to move offset forward and stop at the requested field.
            // Numbers and addresses are built as decimal text in the shared fieldBuffer, and its
            // bytes are returned.
            byte[] data = response.ab();
            c5(record);
            int recordIndex = RecordOffset(record);             // This is the index of the record.
            int offset = dataOffsets[recordIndex];              // This is the offset of the response data for the corresponding record.
            // RDLENGTH is the big-endian pair at the stored position, so 0x00 0x04 gives 4 for an
            // A record. After these two reads, offset points at the RDATA.
            int dataLength = (data[offset++] & 0xFF) * 256 + (data[offset++] & 0xFF);
            byte[] separator;
            byte[] doubleSeparator;
            int end;
            byte mask;
            int port;
            int bit;
            ipw61s message;
            // Field 0 returns before the type dispatch, so it also works for NULL and for codes
            // the switch does not handle.
            if (field == 0) {
                return response.o(offset);
            }
            fieldBuffer.y();
            switch (recordTypeCodes[recordIndex]) {
                // Each of the four RDATA bytes is rendered as a decimal number, with dots between
                // them; a byte 0xFF becomes 255.
                case 1: // "A"
                    if (field > 1) {
                        ThrowInvalidField();
                    }
                    fieldBuffer.y();
                    fieldBuffer.v(ipw61b2.t(ipw61s.e(string.Concat("", (object)((int)(data[offset++] & 0xFF))))));
                    fieldBuffer.a((byte)'.');
                    fieldBuffer.v(ipw61b2.t(ipw61s.e(string.Concat("", (object)((int)(data[offset++] & 0xFF))))));
                    fieldBuffer.a((byte)'.');
                    fieldBuffer.v(ipw61b2.t(ipw61s.e(string.Concat("", (object)((int)(data[offset++] & 0xFF))))));
                    fieldBuffer.a((byte)'.');
                    fieldBuffer.v(ipw61b2.t(ipw61s.e(string.Concat("", (object)((int)(data[offset++] & 0xFF))))));
                    break;
                // Each of these types is decoded as a single domain name through ReadName,
                // following compression pointers.
                case 2: // "NS"
                case 3: // "MD"
                case 4: // "MF"
                case 5: // "CNAME"
                case 7: // "MB"
                case 8: // "MG"
                case 9: // "MR"
                case 12: // "PTR"
                case 19: // "X25"
                case 20: // "ISDN"
                    if (field > 1) {
                        ThrowInvalidField();
                    }
                    offset = ReadName(response, offset, fieldBuffer);
                    break;
                // The 16 RDATA bytes are taken two at a time as eight groups. A non-zero group
                // goes through ipw61b2.a(8, ...), followed by the separator unless it is the last
                // group. Zero groups go through the branch that compares fieldBuffer.s results
                // with the buffer end, so a run of zero groups produces the doubled separator
                // instead of repeated zeros.
                case 28: // "AAAA"
                    if (field > 1) {
                        ThrowInvalidField();
                    }
                    separator = ipw61b2.t(ipw61bp.h);
                    doubleSeparator = ipw61b2.t(ipw61s.l(ipw61bp.h, ipw61bp.h));
                    fieldBuffer.y();
                    end = offset + 16;
                    while (offset < end) {
                        // When only the last four bytes remain and fieldBuffer.x() is 2, they are
                        // written as dotted decimal. This happens, for example, when all six
                        // leading groups are zero and only the doubled separator precedes them.
                        if (offset == (end - 4) && fieldBuffer.x() == 2) {
                            fieldBuffer.v(ipw61b2.t(ipw61s.e(string.Concat("", (object)((int)(data[offset++] & 0xFF))))));
                            fieldBuffer.a((byte)'.');
                            fieldBuffer.v(ipw61b2.t(ipw61s.e(string.Concat("", (object)((int)(data[offset++] & 0xFF))))));
                            fieldBuffer.a((byte)'.');
                            fieldBuffer.v(ipw61b2.t(ipw61s.e(string.Concat("", (object)((int)(data[offset++] & 0xFF))))));
                            fieldBuffer.a((byte)'.');
                            fieldBuffer.v(ipw61b2.t(ipw61s.e(string.Concat("", (object)((int)(data[offset++] & 0xFF))))));
                        } else if (ipw61b2.az(data, offset, 2) == 0) {
                            if (fieldBuffer.x() == 0) {
                                fieldBuffer.v(doubleSeparator);
                            } else if (fieldBuffer.s(doubleSeparator) != (fieldBuffer.x() - 2)) {
                                if (fieldBuffer.s(separator) == (fieldBuffer.x() - 1)) {
                                    fieldBuffer.v(separator);
                                } else {
                                    fieldBuffer.v(doubleSeparator);
                                }
                            }
                        } else {
                            fieldBuffer.v(ipw61b2.a(8, data, offset, 2));
                            if (offset < end - 2) {
                                fieldBuffer.v(separator);
                            }
                        }
                        offset += 2;
                    }
                    break;
                // Fields 1 and 2 are the MNAME and RNAME names, read in order because RNAME starts
                // where MNAME ends. Fields 3 to 7 are 32-bit values at 4-byte steps. For field 5
                // the chain parses both names and then three numbers, stopping at RETRY.
                case 6: // "SOA"
                    if (field > 7) {
                        ThrowInvalidField();
                    }
                    offset = ReadName(response, offset, fieldBuffer);
                    if (field != 1) {
                        offset = ReadName(response, offset, fieldBuffer);
                        if (field != 2) {
                            fieldBuffer.y();
                            fieldBuffer.v(ipw61b2.t(ipw61s.e(string.Concat("", (object)ipw61b2.az(data, offset, 4)))));
                            offset += 4;
                            if (field != 3) {
                                fieldBuffer.y();
                                fieldBuffer.v(ipw61b2.t(ipw61s.e(string.Concat("", (object)ipw61b2.az(data, offset, 4)))));
                                offset += 4;
                                if (field != 4) {
                                    fieldBuffer.y();
                                    fieldBuffer.v(ipw61b2.t(ipw61s.e(string.Concat("", (object)ipw61b2.az(data, offset, 4)))));
                                    offset += 4;
                                    if (field != 5) {
                                        fieldBuffer.y();
                                        fieldBuffer.v(ipw61b2.t(ipw61s.e(string.Concat("", (object)ipw61b2.az(data, offset, 4)))));
                                        offset += 4;
                                        if (field != 6) {
                                            fieldBuffer.y();
                                            fieldBuffer.v(ipw61b2.t(ipw61s.e(string.Concat("", (object)ipw61b2.az(data, offset, 4)))));
                                            offset += 4;
                                        }
                                    }
                                }
                            }
                        }
                    }
                    break;
                // The bounds passed to response.d come from the length byte at offset; for a
                // length of 5 they are offset+1 and offset+6.
                case 16: // "TXT"
                    if (field > 1) {
                        ThrowInvalidField();
                    }
                    fieldBuffer.y();
                    fieldBuffer.v(response.d(offset + 1, offset + (data[offset] & 0xFF) + 1));
                    offset += data[offset] + 1;
                    break;
                // CPU and OS are consecutive length-prefixed strings, so the OS bounds start after
                // the CPU length byte and its bytes.
                case 13: // "HINFO"
                    if (field > 2) {
                        ThrowInvalidField();
                    }
                    fieldBuffer.y();
                    fieldBuffer.v(response.d(offset + 1, offset + (data[offset] & 0xFF) + 1));
                    offset += data[offset] + 1;
                    if (field != 1) {
                        fieldBuffer.y();
                        fieldBuffer.v(response.d(offset + 1, offset + (data[offset] & 0xFF) + 1));
                        offset += (data[offset] & 0xFF) + 1;
                    }
                    break;
                // Both fields are domain names back to back, so reading the second needs the
                // position ReadName returned for the first.
                case 14: // "MINFO"
                case 17: // "RP"
                    if (field > 2) {
                        ThrowInvalidField();
                    }
                    offset = ReadName(response, offset, fieldBuffer);
                    if (field != 1) {
                        offset = ReadName(response, offset, fieldBuffer);
                    }
                    break;
                // The 16-bit preference or subtype is written as decimal text, and the domain name
                // starts two bytes later. For MX data beginning 0x00 0x0A, field 1 is 10.
                case 15: // "MX"
                case 18: // "AFSDB"
                case 21: // "RT"
                    if (field > 2) {
                        ThrowInvalidField();
                    }
                    fieldBuffer.v(ipw61b2.t(ipw61s.e(string.Concat(
                        "", (object)ipw61b2.az(data, offset, 2)))));
                    offset += 2;
                    if (field != 1) {
                        offset = ReadName(response, offset, fieldBuffer);
                    }
                    break;
                // Field 1 is the 4-byte address in dotted decimal and field 2 is the protocol byte
                // as a number. In field 3, bit i, counted from the most significant bit of the
                // first bitmap byte, stands for port i, and each set bit adds its port number with
                // spaces between them. A first bitmap byte of 0x60 lists ports 1 and 2.
                case 11: // "WKS"
                    if (field > 3) {
                        ThrowInvalidField();
                    }
                    fieldBuffer.y();
                    fieldBuffer.v(ipw61b2.t(ipw61s.e(string.Concat(
                        "", (object)((int)(data[offset++] & 0xFF))))));
                    fieldBuffer.a((byte)'.');
                    fieldBuffer.v(ipw61b2.t(ipw61s.e(string.Concat(
                        "", (object)((int)(data[offset++] & 0xFF))))));
                    fieldBuffer.a((byte)'.');
                    fieldBuffer.v(ipw61b2.t(ipw61s.e(string.Concat(
                        "", (object)((int)(data[offset++] & 0xFF))))));
                    fieldBuffer.a((byte)'.');
                    fieldBuffer.v(ipw61b2.t(ipw61s.e(string.Concat(
                        "", (object)((int)(data[offset++] & 0xFF))))));
                    if (field != 1) {
                        fieldBuffer.y();
                        fieldBuffer.v(ipw61b2.t(ipw61s.e(string.Concat(
                            "", (object)((int)(data[offset++] & 0xFF))))));
                        if (field != 2) {
                            fieldBuffer.y();
                            mask = 128;
                            port = 0;
                            for (; offset < data.Length; offset++) {
                                for (bit = 0; bit < 8; bit++) {
                                    if ((data[offset] & mask >> bit) != 0) {
                                        if (fieldBuffer.x() > 0) {
                                            fieldBuffer.a((byte)' ');
                                        }
                                        fieldBuffer.v(ipw61b2.t(ipw61s.e(string.Concat("", (object)port))));
                                    }
                                    port++;
                                }
                            }
                        }
                    }
                    break;
                // NULL data has no defined fields, so any non-zero field raises 221 and only the
                // raw form from cz reaches its bytes.
                case 10: // "NULL"
                    ThrowInvalidField();
                    break;
                // PRIORITY, WEIGHT and PORT are consecutive 16-bit values written as decimal text,
                // and the TARGET name starts six bytes into the RDATA.
                case 33: // "SRV"
                    if (field > 4) {
                        ThrowInvalidField();
                    }
                    fieldBuffer.y();
                    fieldBuffer.v(ipw61b2.t(ipw61s.e(string.Concat(
                        "", (object)ipw61b2.az(data, offset, 2)))));
                    offset += 2;
                    if (field != 1) {
                        fieldBuffer.y();
                        fieldBuffer.v(ipw61b2.t(ipw61s.e(string.Concat(
                            "", (object)ipw61b2.az(data, offset, 2)))));
                        offset += 2;
                        if (field != 2) {
                            fieldBuffer.y();
                            fieldBuffer.v(ipw61b2.t(ipw61s.e(string.Concat(
                                "", (object)ipw61b2.az(data, offset, 2)))));
                            offset += 2;
                            if (field != 3) {
                                offset = ReadName(response, offset, fieldBuffer);
                            }
                        }
                    }
                    break;

                // Only codes absent from recordTypes reach this branch, because every code in the
                // table has a case above.
                default:
                    message = ipw61s.e("Unknown record type (can't parse fields).");
                    throw new ipw61bn(223, message);
            }
            return fieldBuffer.ab();
        }

        /// <summary>
        /// Each type case calls this when field exceeds that type's FieldCount in recordTypes.
        /// </summary>
        private void ThrowInvalidField() {
            ipw61s message = ipw61s.e("Invalid field index for record type.");
            throw new ipw61bn(221, message);
        }

        /// <summary>Resets the component.</summary>
        /// <returns>void</returns>
        public void d9() {
            // Calls the inherited parameterless cy(), not this class's cy(int) that sets the query
            // type, and does not call Reset.
            cy();
        }

        /// <summary>Performs a DNS Query.</summary>
        /// <returns>void</returns>
        public void q(ipw61s name) {
            // Delegates to p, so behaviour and errors are identical.
            p(name);
        }

        /// <summary>The function called after data is absorbed from socket to set response data and header.</summary>
        /// <returns>void</returns>
        public override void c7(byte[] packet, ipw61s remoteHost, int remotePort) {
            // Parses a reply. The 12-byte header gives the ID, RCODE, AA flag and section counts.
            // The questions are walked past. Each record's name offset, type, TTL and data offset
            // go into consecutive slots until 256 records, the packet end or a truncated record
            // stops the loop. The section counts are then clamped to what was parsed, and i7
            // reports the result. The finally block's cg(false) runs whenever
            // statusDescription.s() is positive.
            try {
                statusDescription = ipw61s.e("OK");
                int index;
                ipw61j questionName = new ipw61j();

                // A packet shorter than the header returns with statusDescription already set to
                // "OK", so p's wait loop ends while counts and slots from any earlier reply stay
                // in place.
                if (packet.Length < 12) {
                    return;
                }

                //  read packet header values
                int messageId = (packet[0] & 0xFF) * 256 + (packet[1] & 0xFF);
                // The ID is in bytes 0 and 1, RCODE is the low four bits of byte 3, and the bit of
                // value 4 in byte 2 is the AA flag.
                status = packet[3] & 0x0F;
                int authoritative = packet[2] & 4;
                int questionCount = (packet[4] & 0xFF) * 256 + (packet[5] & 0xFF);
                // The header counts go into recordCounts right away and are replaced by the
                // clamped numbers after parsing.
                int answerCount = recordCounts[0] = (packet[6] & 0xFF) * 256 + (packet[7] & 0xFF);
                int authorityCount = recordCounts[1] = (packet[8] & 0xFF) * 256 + (packet[9] & 0xFF);
                int additionalCount = recordCounts[2] = (packet[10] & 0xFF) * 256 + (packet[11] & 0xFF);
                int position = 12;

                // response.f receives the whole packet before any name is parsed, because ReadName
                // works on response rather than on packet.
                this.response.f(packet, packet.Length);

                // Questions are walked only to move position past them; questionName ends with the
                // last question's name, which i7 passes on as the domain.
                for (index = 0; index < questionCount; index++) {
                    position = ReadName(this.response, position, questionName);
                    // Each question needs four bytes after its name for QTYPE and QCLASS. If they
                    // do not fit, the loop stops and records are parsed from the current position.
                    if (position + 4 > packet.Length) {
                        break;
                    }
                    int questionType = (packet[position] & 0xFF) * 256 + (packet[position + 1] & 0xFF);
                    position += 2;
                    int questionClass = (packet[position] & 0xFF) * 256 + (packet[position + 1] & 0xFF);
                    position += 2;
                }

                // RCODEs 1 to 5 get the standard texts; any other non-zero code, such as 9, gives
                // "Unknown Error", and 0 keeps "OK".
                if (status != 0) {
                    switch (status) {
                        case 1:
                            statusDescription = ipw61s.e("Format error");
                            break;
                        case 2:
                            statusDescription = ipw61s.e("Server failure");
                            break;
                        case 3:
                            statusDescription = ipw61s.e("Name error");
                            break;
                        case 4:
                            statusDescription = ipw61s.e("Not implemented");
                            break;
                        case 5:
                            statusDescription = ipw61s.e("Refused");
                            break;

                        default:
                            statusDescription = ipw61s.e("Unknown Error");
                            break;
                    }
                }

                // Status 100 replaces only a success code whose three record counts are all zero;
                // error RCODEs stay as they are even with no records.
                if (status == 0 && answerCount + authorityCount + additionalCount == 0) {
                    this.status = 100;
                    this.statusDescription = ipw61s.e("No records were found.");
                }

                // Each record is a name followed by type (2 bytes), class (2), TTL (4) and
                // RDLENGTH (2), which is why 10 bytes must follow the name. index is the next free
                // slot, so the sections fill slots in order, and its value on exit is the number
                // of fully parsed records.
                for (index = 0; index < answerCount + authorityCount + additionalCount; index++) {        // fill record positions and types
                    // At most 256 records are kept, matching the length of the slot arrays.
                    if (index >= 256) {
                        break;
                    }
                    // The offset is taken before the name is read, so it points at the name's
                    // first length byte or compression pointer.
                    nameOffsets[index] = position;
                    ipw61j recordName = new ipw61j();
                    position = ReadName(this.response, position, recordName);
                    // A record whose fixed fields run past the packet end stops the loop and is
                    // not counted.
                    if (position + 10 > packet.Length) {
                        break;
                    }
                    recordTypeCodes[index] = (packet[position] & 0xFF) * 256 + ((int)(packet[position + 1] & 0xFF));
                    position += 2;
                    long recordClass = (packet[position] & 0xFF) * 256 + ((int)(packet[position + 1] & 0xFF));
                    position += 2;
                    recordTtls[index] = (packet[position] & 0xFF) * 256 * 256 * 256 +
                        (packet[position + 1] & 0xFF) * 256 * 256 +
                        (packet[position + 2] & 0xFF) * 256 +
                        (packet[position + 3] & 0xFF);
                    position += 4;
                    // The stored offset points at RDLENGTH, not at RDATA; hk reads the two length
                    // bytes itself before decoding.
                    dataOffsets[index] = position; // response data array index
                    int dataLength = (packet[position] & 0xFF) * 256 + (packet[position + 1] & 0xFF);
                    position += 2;
                    // A record whose RDATA runs past the packet end stops the loop uncounted,
                    // although its slot values have already been written.
                    if (position + dataLength > packet.Length) {
                        break;
                    }
                    position += dataLength;
                }
                // Clamping spreads the parsed count over the sections in order. With header counts
                // 3, 2 and 4 and 4 parsed records, answers get 3, authority 1 and additional 0.
                int parsedRecords = index;
                recordCounts[0] = System.Math.Min(answerCount, parsedRecords);
                recordCounts[1] = System.Math.Min(authorityCount, parsedRecords - recordCounts[0]);
                recordCounts[2] = System.Math.Min(additionalCount, parsedRecords - recordCounts[0] - recordCounts[1]);
                // i7 receives the ID, the last question's name, the status (possibly 100), its
                // text, and the AA flag as a bool.
                i7(messageId, questionName.z(), status, statusDescription, authoritative != 0);
            }
            finally {
                // This runs even when the try block throws. An ipw61bn from cg(false) is swallowed
                // so it does not replace the outcome of the try block.
                if (statusDescription.s() > 0) {
                    try {
                        this.cg(false);
                    }
                    catch (ipw61bn) {
                    }
                }
            }
        }

        /// <summary>
        /// Runs name.y() and then ParseName from position, returning the position just past the
        /// name as ParseName computes it.
        /// </summary>
        private int ReadName(ipw61j buffer, int position, ipw61j name) {
            name.y();
            int next = ParseName(buffer, position, name);
            return next;
        }

        /// <summary>
        /// Decodes a possibly compressed name starting at position and returns where the name ends
        /// in the original stream: one past the terminating zero, or two past the first pointer
        /// met. Each pointer must be strictly below limit, the lowest target reached so far, so a
        /// chain of pointers always ends. Running off the end of the data ends the name and returns
        /// the data length.
        /// </summary>
        private int ParseName(ipw61j buffer, int position, ipw61j name) {
            int length = buffer.x();
            byte[] data = buffer.ab();
            int next = -1;
            int limit = position;
            while (true) {
                if (position >= length) {
                    if (next < 0) {
                        next = length;
                    }
                    break;
                }
                // A zero byte ends the name; its position decides the return value only if no
                // pointer came first.
                if (data[position] == 0) {
                    // end of name
                    if (next < 0) {
                        next = position + 1;
                    }
                    break;
                } else if ((data[position] & 192) != 0) {
                    // compressed name: follow the pointer to an earlier part of the message
                    if (position + 1 >= length) {
                        // A pointer needs two bytes, so a lone first byte at the end stops
                        // decoding.
                        if (next < 0) {
                            next = length;
                        }
                        break;
                    }
                    // The target is the low 14 bits, so 0xC0 0x0C gives 12, the first byte after
                    // the header. A byte with either of its top two bits set takes this branch.
                    int pointer = 256 * (data[position] & 63) + (data[position + 1] & 255);
                    // Only the first pointer fixes the return position; later jumps move position
                    // without changing next.
                    if (next < 0) {
                        next = position + 2;
                    }
                    // A pointer that is not strictly below limit ends the name with the labels
                    // gathered so far.
                    if (pointer >= limit) {
                        break;
                    }
                    limit = pointer;
                    position = pointer;
                } else {
                    // A dot is passed before every label except the first, judged by name.x().
                    if (name.x() > 0) {
                        name.a((byte)'.');
                    }

                    // The length byte here is below 64, because higher values take the pointer
                    // branch; a label that runs past the data is cut at length.
                    int labelEnd = position + 1 + (data[position] & 255);
                    if (labelEnd > length) {
                        labelEnd = length;
                    }
                    name.e(data, position + 1, labelEnd);
                    position = labelEnd;
                }
            }
            return next;
        }


        /// <summary>Fires when a response is received from the DNS server.</summary>
        public void i7(int messageId, ipw61s domain, int statusCode, ipw61s description, bool authoritative) {
            // Forwarded only when an ipw61do owner exists; otherwise the response event is
            // dropped.
            if (owner != null) {
                owner.cp(messageId, domain, statusCode, description, authoritative);
            }
        }

        /// <summary>Fires upon conditions which may result in unreliable operation.</summary>
        public override void c8(int code, ipw61s description) {
            // Follows the same owner rule as i7, using the two-argument cp overload.
            if (owner != null) {
                owner.cp(code, description);
            }
        }
    }
}
