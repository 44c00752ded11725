/*
 * Sends ICMP echo requests and Wake-on-LAN magic packets, and turns incoming echo replies and
 * destination-unreachable messages into events and errors. b0 builds a payload that starts with a
 * sequence id and the send time, hands it to dy, and, when ab() is non-zero, loops on hc() until
 * a1 accepts the matching reply and calls cg(false). a1 is the receive callback: it filters by
 * type, length and id, times the reply, stores the responder and raises an event through the
 * optional sink. The fields sequenceId, roundTrip, unreachableCode and responder are shared
 * between b0 and a1, so b0 sets them before sending.
 */
using System;
using System.Net.Sockets;
using nsoftware.core.j2cs;
namespace nsoftware.core
{
    internal class ipw61b : ipw61e0
    {
        /// <summary>
        /// Sizes the payload, which is packetSize - 4 bytes; the default 64 gives 60 bytes.
        /// </summary>
        private int packetSize;
        /// <summary>
        /// Code from the last accepted type 3 message, or -1 when none has arrived since b0 reset
        /// it; b0 turns any other value into an error after its wait loop.
        /// </summary>
        private int unreachableCode;
        /// <summary>
        /// Written into payload bytes 0–3; in wait mode a1 drops incoming messages whose id
        /// differs.
        /// </summary>
        private int sequenceId;
        /// <summary>
        /// Holds the send tick count between b0 and a1, then a1 replaces it with the elapsed
        /// milliseconds; b0 sets it to 0 when it throws.
        /// </summary>
        private long roundTrip;
        private long unusedTime;
        private string responder;
        /// <summary>
        /// Stays null when the constructor's sink is not an ipw61ex, and then c8 and i raise
        /// nothing.
        /// </summary>
        private ipw61ex eventSink;

        internal ipw61b(object sink, object owner) : base(null, owner)
        {
            if (sink is ipw61ex)
            {
                this.eventSink = (ipw61ex) sink;
            }

            this.packetSize = 64;
            this.sequenceId = 0;
            this.responder = "";
            this.unreachableCode = -1;
            this.cv(8);
            this.cj(true);
            this.unusedTime = 0L;
        }

        /// <summary>
        /// Returns TickCount, which counts milliseconds, so elapsed values derived from this are
        /// in milliseconds.
        /// </summary>
        private long CurrentTicks()
        {
            long ticks = Environment.TickCount;
            return ticks;
        }

        public void ed()
        {
        }

        protected internal override ipw61s c9(ipw61en value)
        {
            ipw61s result = base.c9(value);
            return result;
        }

        /// <summary>
        /// Returns the size as adjusted by cu, not the payload length, which is 4 less.
        /// </summary>
        internal int ea()
        {
            int result = this.packetSize;
            return result;
        }

        /// <summary>
        /// Sizes below 16 are raised to 16 because the payload, packetSize minus 4 bytes, must hold
        /// the 4-byte id and the 8-byte send time that follows it; e.g. 3 becomes 16.
        /// </summary>
        internal void cu(int value)
        {
            this.packetSize = value < 16 ? 16 : value;
        }

        internal void cv(int value)
        {
            this.c1(value);
        }

        internal int ec()
        {
            int result = this.eh();
            return result;
        }

        /// <summary>
        /// The id of the last request b0 built, which is the only id a1 accepts in wait mode.
        /// </summary>
        internal int eb()
        {
            int result = this.sequenceId;
            return result;
        }

        internal string d9()
        {
            string result = this.responder;
            return result;
        }

        /// <summary>
        /// Elapsed milliseconds only after a1 has handled a reply; between sending and a reply it
        /// is still the send tick count, and after b0 fails it is 0.
        /// </summary>
        internal int ee()
        {
            int result = (int) this.roundTrip;
            return result;
        }

        /// <summary>
        /// Builds a Wake-on-LAN magic packet, 6 bytes of 0xFF followed by the MAC repeated 16 times
        /// (6 + 16 × 6 = 102), and sends it through a new ipw61r built on this object's s.
        /// </summary>
        internal void dx(string host, string macAddress)
        {
            j2cs.ipw61r socket = new j2cs.ipw61r(null, this.s);
            byte[] packet = new byte[102];
            byte[] mac = ipw61b2.t(ipw61b2.au(8, ipw61s.e(macAddress)));
            for (int i = 0; i < 6; i++)
            {
                packet[i] = 255;
            }

            for (int i = 0; i < 16; i++)
            {
                // Copy i lands at 6 + i × mac.Length, so a 6-byte mac ends at byte 101 when i =
                // 15; a longer array makes CopyTo throw ArgumentException.
                mac.CopyTo(packet, 6 + (i * mac.Length));
            }

            socket.t(ipw61s.e(host));
            socket.dn(9);
            socket.cg(true);
            socket.d5(packet);
        }

        /// <summary>
        /// Sends one echo request. In wait mode it blocks in the hc() loop until a1 clears c2();
        /// otherwise it returns right after dy and a1 handles the reply later.
        /// </summary>
        internal void b0(string host)
        {
            try
            {
                ipw61j buffer = new ipw61j();
                // Reset first so that an empty host or a failure does not leave the previous
                // responder visible through d9.
                this.responder = ipw61s.c(ipw61bp.d);
                // A null or empty host sends nothing, but the finally block still runs and can
                // throw a stored error.
                if (host == null || host.Length == 0)
                {
                    this.cg(false);
                    return;
                }

                if (this.ab() != 0)
                {
                    this.cg(false);
                    this.cj(true);
                }

                int i = 0;
                // With the default 64 this writes 60 filler bytes; cu's minimum of 16 keeps at
                // least the 12 bytes that are overwritten below.
                for (i = 0; i < (this.packetSize - 4); i++)
                {
                    buffer.a(42);
                }

                this.t(ipw61s.e(host));
                if (this.ab() == 0 && !this.c2())
                {
                    this.cj(false);
                }

                this.unreachableCode = -1;
                byte[] payload = buffer.ab();
                this.roundTrip = this.CurrentTicks();
                // Adds the send time to the previous id and keeps the low 31 bits, so the id is
                // never negative: ticks 1000 and id 5 give 1005, ticks -1 and id 0 give
                // 2147483647.
                this.sequenceId = (int) ((this.roundTrip + this.sequenceId) & 2147483647L);
                // Bytes 0–3 hold the id and bytes 4–11 the send time, both in machine byte order;
                // a1 reads them back from the same offsets.
                byte[] bytes = System.BitConverter.GetBytes(this.sequenceId);
                System.Array.Copy(bytes, 0, payload, 0, bytes.Length);
                bytes = System.BitConverter.GetBytes(this.roundTrip);
                System.Array.Copy(bytes, 0, payload, 4, bytes.Length);
                if (!this.c2())
                {
                    this.cg(true);
                }

                this.az();
                this.dy(payload);
                // In non-wait mode the call ends here; the finally block then skips cg(false)
                // because ab() is 0.
                if (this.ab() == 0)
                {
                    return;
                }

                // n gets null before the wait and the unreachable error after it, and the finally
                // block throws the inherited field a when it is set.
                this.n(null);
                // The inner finally pairs ipw61g.d with ipw61g.c on s even when hc throws.
                ipw61g.d(this.s);
                try
                {
                    // Each hc call can deliver messages to a1, which ends the loop with cg(false)
                    // once the matching reply arrives.
                    while (this.c2())
                    {
                        this.hc();
                    }
                }
                finally
                {
                    ipw61g.c(this.s);
                }

                // A type 3 message for this request is reported as code 127 with its text; code 1,
                // for example, gives Host unreachable.
                if (this.unreachableCode != -1)
                {
                    string message = this.UnreachableMessage(this.unreachableCode);
                    this.n(new ipw61ds(127, ipw61s.e(message)));
                }
            }
            catch (System.Exception ex)
            {
                this.roundTrip = 0L;
                throw ex;
            }
            finally
            {
                // Keeps wait mode from leaving c2() true after an exception or an early return.
                if (this.ab() != 0 && this.c2())
                {
                    this.cg(false);
                }

                if (((ipw61b6) this).a != null)
                {
                    throw ((ipw61b6) this).a;
                }
            }
        }

        /// <summary>
        /// Gives fixed text for codes 0 to 12 and a numbered message for any other code; 13, for
        /// example, gives Destination unreachable: 13.
        /// </summary>
        private string UnreachableMessage(int code)
        {
            string message;
            switch (code)
            {
                case 0: 
                    message = "Network unreachable.";
                    break;
                case 1: 
                    message = "Host unreachable.";
                    break;
                case 2: 
                    message = "Protocol unreachable.";
                    break;
                case 3: 
                    message = "Port unreachable.";
                    break;
                case 4: 
                    message = "Fragmentation needed and DF is set.";
                    break;
                case 5: 
                    message = "Source route failed.";
                    break;
                case 6: 
                    message = "Destination network down.";
                    break;
                case 7: 
                    message = "Destination host unknown.";
                    break;
                case 8: 
                    message = "Source host isolated.";
                    break;
                case 9: 
                    message = "Communication with destination network administratively prohibited.";
                    break;
                case 10: 
                    message = "Communication with destination host administratively prohibited.";
                    break;
                case 11: 
                    message = "Network unreachable for this type of service.";
                    break;
                case 12: 
                    message = "Host unreachable for this type of service.";
                    break;
                default: 
                    message = "Destination unreachable: " + code + ".";
                    break;
            }

            return message;
        }

        /// <summary>
        /// Receive callback. Type 0 (echo reply) and type 8 (echo request) share one branch, type 3
        /// (destination unreachable) has its own, and every other type is ignored. An accepted
        /// message raises i, updates roundTrip and responder, and in wait mode ends b0's loop.
        /// </summary>
        public override void a1(int type, int code, byte[] data, bool flag, string source)
        {
            int id = 0;
            int sentTime = 0;
            ipw61s status = ipw61s.e("");
            switch (type)
            {
                case 8: 
                case 0: 
                    // Echo requests count only when the inherited nl flag is true.
                    if (type == 8 && !this.nl)
                    {
                        return;
                    }

                    // Fewer than 8 bytes cannot hold the id and the 4 send-time bytes read below.
                    if (data.Length < 8)
                    {
                        return;
                    }

                    id = System.BitConverter.ToInt32(data, 0);
                    if (this.ab() != 0 && id != this.sequenceId)
                    {
                        return;
                    }

                    // Reads the first 4 of the 8 send-time bytes. On a little-endian host these
                    // are the low 32 bits, which hold the whole value because it came from an int
                    // tick count.
                    sentTime = System.BitConverter.ToInt32(data, 4);
                    status = ipw61s.e("OK");
                    break;
                case 3: 
                    // 32 bytes are needed to read 4 bytes at offset 28.
                    if (data.Length < 32)
                    {
                        return;
                    }

                    // With a 20-byte IP header and the 8-byte ICMP header in front of the original
                    // payload (20 + 8 = 28), this reads the id that b0 wrote.
                    id = System.BitConverter.ToInt32(data, 28);
                    if (this.ab() != 0 && id != this.sequenceId)
                    {
                        return;
                    }

                    this.unreachableCode = code;
                    status = ipw61s.e(this.UnreachableMessage(this.unreachableCode));
                    break;
                default: 
                    return;
            }

            // At this point roundTrip holds the send time set in b0, so this turns it into an
            // elapsed value in milliseconds, e.g. sent at 100 and received at 103 gives
            // 3.
            this.roundTrip = (int) (this.CurrentTicks() - this.roundTrip);
            // The event time uses the send time carried in the packet rather than roundTrip, so
            // each reply is timed against the request it answers.
            this.i(id, ipw61s.e(source), status, (int) (this.CurrentTicks() - sentTime));
            this.responder = source;
            // In wait mode this ends the hc loop in b0.
            if (this.ab() != 0)
            {
                this.cg(false);
            }
        }

        public override void c8(int code, ipw61s text)
        {
            if (this.eventSink != null)
            {
                this.eventSink.cd(code, text);
            }
        }

        /// <summary>
        /// Passes the id, source, status text and elapsed milliseconds to the sink; nothing happens
        /// without a sink.
        /// </summary>
        public void i(int id, ipw61s source, ipw61s status, int time)
        {
            if (this.eventSink != null)
            {
                this.eventSink.cd(id, source, status, time);
            }
        }
    }
}
